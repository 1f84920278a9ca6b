Imports System.Text
Imports HelpersAutoprov.Enums

Namespace HelpersAutoprov
Partial Public Class Queries
    Public Class Params

        Public Enum paramsListDelimiter
            ParamsSeparator
        End Enum

        ''' <summary>
        ''' The params text of the undeleted params rows of the scheme with that type and message
        ''' type, one line each, joined with Environment.NewLine.
        ''' </summary>
        Public Shared Function GetParams(schemeGUID As String, paramsGroupCode As String, paramsType As ParamsTypes, messageType As MessageTypes) As String
            Dim sql As New StringBuilder
            sql.AppendFormat("SELECT params FROM {0} WHERE SchemeGUID=@p0 AND paramsType=@p1 AND messageType=@p2 AND Deleted=0", DB.GetTableName(AutoprovConsts.dbTables.ninja_params))
            Dim table As DataTable = HelpersObnorelPublic.SQL2.GetDataTable(sql, schemeGUID, CInt(paramsType), CInt(messageType))
            Return String.Join(Environment.NewLine, table.Rows.Cast(Of DataRow).Select(Function(x) x("params").ToString))
        End Function

        ''' <summary>
        ''' The params column of the group, or "" when there is none.
        ''' </summary>
        Public Shared Function GetGroupParams(groupGUID As String) As String
            Dim sql As New StringBuilder
            sql.AppendFormat("SELECT params FROM {0} WHERE GUID=@p0", DB.GetTableName(AutoprovConsts.dbTables.ninja_groups))
            Dim table As DataTable = HelpersObnorelPublic.SQL2.GetDataTable(sql, groupGUID)
            If table.Rows.Count = 0 Then Return ""
            Return table.Rows(0)("params").ToString
        End Function

        ''' <summary>
        ''' The non-empty lines of a params value (DBNull gives ""), joined with Environment.NewLine.
        ''' Lines starting with ";" are kept only when keepComments is set.
        ''' </summary>
        Public Shared Function GetCleanParams(params As Object, keepComments As Boolean) As String
            Dim lines = Split(Replace(If(params, "").ToString, vbCr, ""), vbLf)
            Return String.Join(Environment.NewLine, lines.Where(Function(x) x.Trim > "" AndAlso (keepComments OrElse Not x.StartsWith(";"))))
        End Function

        ''' <summary>
        ''' The value after the first "=" of the first line whose name matches, ignoring case; ""
        ''' when none does.
        ''' </summary>
        Public Shared Function GetParamValue(cleanParams As String, paramName As String, delimiter As paramsListDelimiter) As String
            For Each paramLine As String In Split(cleanParams, Environment.NewLine)
                Dim param As New AutoprovLibs.v2.libParams.AprParam(paramLine)
                If HelpersObnorelPublic.Common.StringsEqual(param.Name, paramName) Then Return param.Value
            Next
            Return ""
        End Function

    End Class
End Class
End Namespace
