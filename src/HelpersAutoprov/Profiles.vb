Imports System.Text
Imports AutoprovLibs.v2.Structures

Namespace HelpersAutoprov
Public Class Profiles

    ''' <summary>
    ''' The undeleted scheme with its params. An unknown scheme gives a profile whose Scheme.GUID
    ''' is "".
    ''' </summary>
    Public Shared Function GetProfile(schemeGUID As String) As AutoprovProfile
        Dim sql As New StringBuilder
        sql.AppendFormat("SELECT * FROM {0} WHERE GUID=@p0 AND Deleted=0", DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes))
        Dim schemesTable As DataTable = HelpersObnorelPublic.SQL2.GetDataTable(sql, schemeGUID)
        sql.Clear()
        sql.AppendFormat("SELECT * FROM {0} WHERE SchemeGUID=@p0 AND Deleted=0", DB.GetTableName(AutoprovConsts.dbTables.ninja_params))
        Dim paramsTable As DataTable = HelpersObnorelPublic.SQL2.GetDataTable(sql, schemeGUID)
        Dim profile As AutoprovProfile = GetAllProfiles(schemesTable, paramsTable).FirstOrDefault
        If profile Is Nothing Then profile = New AutoprovProfile
        Return profile
    End Function

    ''' <summary>
    ''' One profile per scheme row. Its AprParams are the lines of the scheme's params rows of
    ''' type Params; a "\skiplist" line stays a param.
    ''' </summary>
    Public Shared Function GetAllProfiles(schemesTable As DataTable, paramsTable As DataTable) As List(Of AutoprovProfile)
        Dim profiles As New List(Of AutoprovProfile)
        For Each scheme In HelpersObnorelPublic.Data.DataTableToList(Of Scheme)(schemesTable)
            Dim profile As New AutoprovProfile With {.Scheme = scheme}
            For Each row As DataRow In paramsTable.Rows
                If row("SchemeGUID").ToString = scheme.GUID AndAlso Val(row("paramsType").ToString) = Enums.ParamsTypes.Params Then
                    For Each paramLine As String In Split(row("params").ToString, Environment.NewLine)
                        If paramLine > "" Then profile.AprParams.Add(New libParams.AprParam(paramLine))
                    Next
                End If
            Next
            profiles.Add(profile)
        Next
        Return profiles
    End Function

End Class
End Namespace
