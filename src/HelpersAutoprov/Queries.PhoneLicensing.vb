Imports System.Text
Imports AutoprovLibs.v2.Structures
Imports HelpersObnorelPublic

Namespace HelpersAutoprov
Partial Public Class Queries
    ''' <summary>
    ''' Holds the license lookups and phone saves for the phone licensing tables. Every read goes
    ''' through GetLicenseCodes, which fills each license with its phone rows and params, and every
    ''' write goes through SavePhone.
    ''' </summary>
    Public Class PhoneLicensing

        ''' <summary>
        ''' The scheme's license codes that hold the phone, each with all its phone ids and its
        ''' params. A failure goes into ex and gives Nothing.
        ''' </summary>
        Public Shared Function GetPhoneLicenses(schemeGUID As String, machineID As String, prevMachineID As String, brandID As Integer, ByRef ex As System.Exception) As List(Of LicenseCode)
            Try
                Dim sql As New StringBuilder
                sql.AppendFormat("SELECT * FROM {0} WHERE SchemeGUID=@p0", dbTables.LicenseCodes)
                ' The IN subquery returns each license once, even when the phone appears in
                ' several of that license's phone-id rows, where a join would repeat it.
                sql.AppendFormat(" AND LicenseKey IN (SELECT LicenseKey FROM {0} WHERE PhoneId=@p1)", dbTables.LicenseCodesPhoneIDs)
                ' The arguments follow the order of @p0 and @p1, so schemeGUID goes first and
                ' machineID second.
                Return GetLicenseCodes(sql, schemeGUID, machineID)
            Catch e As System.Exception
                ' ex is assigned only on failure, so callers must test the result for Nothing
                ' before reading ex.
                ex = e
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The scheme's license code with that key, or one whose LicenseKey is "" when there is none.
        ''' </summary>
        Public Shared Function GetPhoneLicense(schemeGUID As String, machineID As String, prevMachineID As String, brandID As Integer, licenseKey As String) As LicenseCode
            Dim sql As New StringBuilder
            sql.AppendFormat("SELECT * FROM {0} WHERE SchemeGUID=@p0 AND LicenseKey=@p1", dbTables.LicenseCodes)
            ' If several rows share the key, only the first is used.
            Dim license As LicenseCode = GetLicenseCodes(sql, schemeGUID, licenseKey).FirstOrDefault
            ' Callers never get Nothing back, so they have to check the returned license's fields
            ' to tell that no license was found.
            If license Is Nothing Then license = New LicenseCode
            Return license
        End Function

        ''' <summary>
        ''' Stores the phone as registered: guid "" adds a new phone row, else that row changes.
        ''' </summary>
        Public Shared Function RegisterPhone(guid As String, licenseKey As String, machineID As String) As Boolean
            Return SavePhone(guid, licenseKey, machineID, LicenseCodePhoneId.Enum_PhoneStatus.Registered)
        End Function

        ''' <summary>
        ''' Stores the phone as unregistered: guid "" adds a new phone row, else that row changes.
        ''' </summary>
        Public Shared Function UnregisterPhone(guid As String, licenseKey As String, machineID As String) As Boolean
            Return SavePhone(guid, licenseKey, machineID, LicenseCodePhoneId.Enum_PhoneStatus.Unregistered)
        End Function

        ''' <summary>
        ''' An empty guid gets a new 32-character GUID and a CreatedDate, so that stamp is written
        ''' only when the guid is new. A non-empty guid leaves CreatedDate as it is. SaveRow keys
        ''' the row on the GUID column.
        ''' </summary>
        Private Shared Function SavePhone(guid As String, licenseKey As String, machineID As String, status As LicenseCodePhoneId.Enum_PhoneStatus) As Boolean
            Dim fields As New List(Of SQL2.FieldValue)
            fields.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
            fields.Add(New SQL2.FieldValue("PhoneId", machineID))
            fields.Add(New SQL2.FieldValue("PhoneStatus", CInt(status)))
            ' RoboTimeStamp is refreshed on every save, whether registering or unregistering.
            fields.Add(New SQL2.FieldValue("RoboTimeStamp", Now))
            If guid = "" Then
                guid = Common.NewGUID(32)
                fields.Add(New SQL2.FieldValue("CreatedDate", Now))
            End If
            Return SQL2.SaveRow(dbTables.LicenseCodesPhoneIDs, fields, "GUID", guid)
        End Function

        ''' <summary>
        ''' Each license costs two more queries after the first: one for its phone rows by
        ''' LicenseKey and one for its params rows by the license's GUID. So n licenses make 1 + 2n
        ''' queries.
        ''' </summary>
        Private Shared Function GetLicenseCodes(sql As StringBuilder, ParamArray values() As Object) As List(Of LicenseCode)
            Dim table As DataTable = SQL2.GetDataTable(sql, values)
            Dim licenses As List(Of LicenseCode) = HelpersObnorelPublic.Data.DataTableToList(Of LicenseCode)(table)
            Dim phonesSql As New StringBuilder
            phonesSql.AppendFormat("SELECT * FROM {0} WHERE LicenseKey=@p0", dbTables.LicenseCodesPhoneIDs)
            Dim paramsSql As New StringBuilder
            paramsSql.AppendFormat("SELECT Params FROM {0} WHERE LicenseCodeGUID=@p0", dbTables.LicenseCodesParams)
            For n As Integer = 0 To licenses.Count - 1
                licenses(n).LicenseCodePhoneIds = HelpersObnorelPublic.Data.DataTableToList(Of LicenseCodePhoneId)(SQL2.GetDataTable(phonesSql, licenses(n).LicenseKey))
                ' The GUID is read from table.Rows(n), which relies on licenses(n) having been
                ' built from that same row in the same order.
                For Each row As DataRow In SQL2.GetDataTable(paramsSql, table.Rows(n)("GUID")).Rows
                    ' Each params row is parsed into name/value pairs and all of them are
                    ' appended. A license with two params rows gets the pairs of both, in row
                    ' order.
                    For Each param In New AutoprovLibs.v2.libParams(row("Params").ToString).AprParams
                        ' Add expects LicenseCode to supply its LicenseCodeParams list, because it
                        ' is not created here.
                        licenses(n).LicenseCodeParams.Add(New LicenseCodeParam With {.Name = param.Name, .Value = param.Value})
                    Next
                Next
            Next
            Return licenses
        End Function

    End Class
End Class
End Namespace
