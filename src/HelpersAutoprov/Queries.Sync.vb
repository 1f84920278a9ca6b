' Copies licensing records (license codes, their parameter rows, phone IDs and logs) from incoming
' lists into the local license tables, and deletes phone IDs on request. The ___OBSOLETE methods
' write one row at a time through SaveRow, keyed on the GUID column. The _BIS methods work in
' three steps: they load the stored rows for all incoming GUIDs at once, skip each incoming row
' whose GUID and RoboTimeStamp both match a stored row, and send the rest to UpdateMultiRows in
' one batch. Callers pass running counters ByRef, and the save methods add to them rather than
' reset them. Every save and delete method returns True once its loop ends, so callers learn the
' outcome only through the counters.
Imports SharedLibraries.Enumerations
Imports System.Text
Imports AutoprovLibs.v2.Enumerations
Imports AutoprovLibs.v2.Structures.DB
Imports HelpersObnorelPublic.SQL2
Imports HelpersObnorelPublic.Common
Imports SharedLibraries

Namespace HelpersAutoprov
Partial Public Class Queries
    Partial Public Class Sync

#Region "Licensing - Sync"

        ''' <summary>
        ''' Saves each license code on its own. A row counts as an update whenever SaveRow returns
        ''' True and as an error otherwise, so cntUpdates plus cntErrors grows by exactly
        ''' licenseCodes.Count.
        ''' </summary>
        Public Shared Function SaveLicenseCodes___OBSOLETE(ByVal licensingUseInternRequest As Boolean, ByVal licenseCodes As List(Of ninja_keys_license_codes), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            For Each licenseCode In licenseCodes
                Dim fieldValues As New List(Of FieldValue)

                ' The four shop and customer GUID columns are added only for intern requests;
                ' otherwise they are left out of the field list handed to SaveRow.
                If licensingUseInternRequest Then
                    fieldValues.Add(New FieldValue("CustomerGUID", licenseCode.CustomerGUID))
                    fieldValues.Add(New FieldValue("ShopCustomerGUID", licenseCode.ShopCustomerGUID))
                    fieldValues.Add(New FieldValue("ShopInvoiceGUID", licenseCode.ShopInvoiceGUID))
                    fieldValues.Add(New FieldValue("ShopArticleGUID", licenseCode.ShopArticleGUID))
                End If

                fieldValues.Add(New FieldValue("CustomerNumber", licenseCode.CustomerNumber))
                fieldValues.Add(New FieldValue("InvoiceNumber", licenseCode.InvoiceNumber))
                fieldValues.Add(New FieldValue("SchemeGUID", licenseCode.SchemeGUID))
                fieldValues.Add(New FieldValue("BrandID", licenseCode.BrandID))
                fieldValues.Add(New FieldValue("RequestedOn", licenseCode.RequestedOn))
                fieldValues.Add(New FieldValue("LicenseKey", licenseCode.LicenseKey))
                fieldValues.Add(New FieldValue("LicenseCounter", licenseCode.LicenseCounter))
                fieldValues.Add(New FieldValue("Factor", licenseCode.Factor))
                ' IIf returns Object, and the booleans are stored as 1 or 0 rather than as True or
                ' False.
                fieldValues.Add(New FieldValue("IsActive", IIf(licenseCode.IsActive, 1, 0)))
                fieldValues.Add(New FieldValue("IsTestKey", IIf(licenseCode.IsTestKey, 1, 0)))
                fieldValues.Add(New FieldValue("LicenseDate", licenseCode.LicenseDate))
                fieldValues.Add(New FieldValue("ValidUntil", licenseCode.ValidUntil))
                fieldValues.Add(New FieldValue("Firstname", licenseCode.Firstname))
                fieldValues.Add(New FieldValue("Lastname", licenseCode.Lastname))
                fieldValues.Add(New FieldValue("Company", licenseCode.Company))
                fieldValues.Add(New FieldValue("CustomerNumber2", licenseCode.CustomerNumber2))
                fieldValues.Add(New FieldValue("CreatedDate", licenseCode.CreatedDate))
                fieldValues.Add(New FieldValue("ChangedDate", licenseCode.ChangedDate))
                fieldValues.Add(New FieldValue("RoboTimeStamp", licenseCode.RoboTimeStamp))

                ' The GUID goes in as the key argument and not as a field value, so the row is
                ' identified by its GUID column.
                If SaveRow(dbTables.LicenseCodes, fieldValues, "GUID", licenseCode.GUID, False) Then
                    cntUpdates = cntUpdates + 1
                Else
                    cntErrors = cntErrors + 1
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Same row-by-row pattern as SaveLicenseCodes___OBSOLETE, for the parameter rows that
        ''' belong to a license code through LicenseCodeGUID.
        ''' </summary>
        Public Shared Function SaveLicenseCodesParams___OBSOLETE(ByVal licenseCodeParams As List(Of ninja_keys_license_codes_params), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            For Each licenseCodeParam In licenseCodeParams
                Dim fieldValues As New List(Of FieldValue)

                fieldValues.Add(New FieldValue("LicenseCodeGUID", licenseCodeParam.LicenseCodeGUID))
                fieldValues.Add(New FieldValue("Params", licenseCodeParam.Params))
                fieldValues.Add(New FieldValue("CreatedDate", licenseCodeParam.CreatedDate))
                fieldValues.Add(New FieldValue("RoboTimeStamp", licenseCodeParam.RoboTimeStamp))

                If SaveRow(dbTables.LicenseCodesParams, fieldValues, "GUID", licenseCodeParam.GUID, False) Then
                    cntUpdates = cntUpdates + 1
                Else
                    cntErrors = cntErrors + 1
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Row-by-row save of phone ID rows keyed on GUID; each SaveRow result adds one to either
        ''' cntUpdates or cntErrors.
        ''' </summary>
        Public Shared Function SaveLicenseCodesPhoneIDs___OBSOLETE(ByVal phoneIDs As List(Of ninja_keys_license_codes_phoneids), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            For Each phoneID In phoneIDs
                Dim fieldValues As New List(Of FieldValue)

                fieldValues.Add(New FieldValue("LicenseKey", phoneID.LicenseKey))
                fieldValues.Add(New FieldValue("PhoneId", phoneID.PhoneId))
                fieldValues.Add(New FieldValue("MD5", phoneID.MD5))
                fieldValues.Add(New FieldValue("PhoneStatus", phoneID.PhoneStatus))
                fieldValues.Add(New FieldValue("SoftwareVersion", phoneID.SoftwareVersion))
                fieldValues.Add(New FieldValue("LocalIP", phoneID.LocalIP))
                fieldValues.Add(New FieldValue("WinUser", phoneID.WinUser))
                fieldValues.Add(New FieldValue("LastVersionUpdate", phoneID.LastVersionUpdate))
                fieldValues.Add(New FieldValue("CreatedDate", phoneID.CreatedDate))
                fieldValues.Add(New FieldValue("RoboTimeStamp", phoneID.RoboTimeStamp))

                If SaveRow(dbTables.LicenseCodesPhoneIDs, fieldValues, "GUID", phoneID.GUID, False) Then
                    cntUpdates = cntUpdates + 1
                Else
                    cntErrors = cntErrors + 1
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Works in two passes. Per entry, it deletes the log rows for that license key and phone
        ''' ID pair. After the loop, one statement deletes all the listed phone ID rows by GUID.
        ''' </summary>
        Public Shared Function DeletePhoneIDs___OBSOLETE(ByVal phoneIDsDeletes As List(Of ninja_keys_license_codes_phoneids_deletes), ByRef cntErrors As Integer, ByRef cntDeletes As Integer) As Boolean
            Dim delRows As New ArrayList
            For Each phoneIDsDelete In phoneIDsDeletes
                ' Each value is placed inside a SQL string literal, so any single quote is doubled
                ' first; for example ab'c becomes ab''c and the literal reads 'ab''c'.
                delRows.Add(Replace(phoneIDsDelete.PhoneIdGUID, "'", "''"))
                Dim sqlWhere As New StringBuilder
                sqlWhere.AppendFormat("LicenseKey='{0}' AND PhoneID='{1}'", Replace(phoneIDsDelete.LicenseKey, "'", "''"), Replace(phoneIDsDelete.PhoneId, "'", "''"))
                ' Runs one DELETE per entry, so n entries give n log deletes plus at most one
                ' phone ID delete.
                DELETE_FROM_TABLE(dbTables.LicenseCodesLogs, sqlWhere)
            Next

            ' The check keeps an empty list from producing the invalid clause GUID IN ().
            If delRows.Count > 0 Then
                Dim sqlWhere As New StringBuilder
                ' ArrayToString is called with a comma separator and a single quote on each side
                ' of the items, so it builds the literal list for the IN clause.
                sqlWhere.AppendFormat("GUID IN ({0})", ArrayToString(delRows, ",", "'", "'"))
                DELETE_FROM_TABLE(dbTables.LicenseCodesPhoneIDs, sqlWhere)
            End If

            ' Assigned, not added to: this is the number of GUIDs requested for deletion, not the
            ' number of rows the DELETE removed. Log rows deleted above are not counted.
            cntDeletes = delRows.Count

            Return True
        End Function

        ''' <summary>
        ''' Batch form of the license code save. An empty list returns before any query runs.
        ''' </summary>
        Public Shared Function SaveLicenseCodes_BIS(ByVal licensingUseInternRequest As Boolean, ByVal licenseCodes As List(Of ninja_keys_license_codes), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            If licenseCodes.Count = 0 Then
                Return True
            End If

            Dim LicenseCodeGUIDs As New ArrayList(licenseCodes.Select(Function(x) x.GUID).ToArray())
            ' One lookup for all incoming GUIDs, so the loop below searches in memory instead of
            ' querying once per row.
            Dim existingLicenseCodes = GetLicenseCodes(LicenseCodeGUIDs)

            Dim fieldValuesUp As New List(Of List(Of FieldValue))
            For Each licenseCode In licenseCodes
                ' A row is skipped only when both its GUID and its RoboTimeStamp match a stored
                ' row. A stored row with the same GUID but a different timestamp is sent again, so
                ' the timestamp acts as the change marker. The And here is not short-circuit, so
                ' both comparisons are evaluated.
                Dim existingLicenseCode = existingLicenseCodes.Find(Function(x) x.GUID = licenseCode.GUID And x.RoboTimeStamp = licenseCode.RoboTimeStamp)
                If existingLicenseCode Is Nothing Then
                    Dim fieldValues As New List(Of FieldValue)

                    ' The GUID goes into the field list because UpdateMultiRows receives only the
                    ' key column name and its type, not a separate key value.
                    fieldValues.Add(New FieldValue("GUID", licenseCode.GUID))
                    ' As in the single-row save, the shop and customer GUIDs are written only for
                    ' intern requests.
                    If licensingUseInternRequest Then
                        fieldValues.Add(New FieldValue("CustomerGUID", licenseCode.CustomerGUID))
                        fieldValues.Add(New FieldValue("ShopCustomerGUID", licenseCode.ShopCustomerGUID))
                        fieldValues.Add(New FieldValue("ShopInvoiceGUID", licenseCode.ShopInvoiceGUID))
                        fieldValues.Add(New FieldValue("ShopArticleGUID", licenseCode.ShopArticleGUID))
                    End If
                    fieldValues.Add(New FieldValue("CustomerNumber", licenseCode.CustomerNumber))
                    fieldValues.Add(New FieldValue("InvoiceNumber", licenseCode.InvoiceNumber))
                    fieldValues.Add(New FieldValue("SchemeGUID", licenseCode.SchemeGUID))
                    fieldValues.Add(New FieldValue("BrandID", licenseCode.BrandID))
                    fieldValues.Add(New FieldValue("RequestedOn", licenseCode.RequestedOn))
                    fieldValues.Add(New FieldValue("LicenseKey", licenseCode.LicenseKey))
                    fieldValues.Add(New FieldValue("LicenseCounter", licenseCode.LicenseCounter))
                    fieldValues.Add(New FieldValue("Factor", licenseCode.Factor))
                    fieldValues.Add(New FieldValue("IsActive", IIf(licenseCode.IsActive, 1, 0)))
                    fieldValues.Add(New FieldValue("IsTestKey", IIf(licenseCode.IsTestKey, 1, 0)))
                    fieldValues.Add(New FieldValue("LicenseDate", licenseCode.LicenseDate))
                    fieldValues.Add(New FieldValue("ValidUntil", licenseCode.ValidUntil))
                    fieldValues.Add(New FieldValue("Firstname", licenseCode.Firstname))
                    fieldValues.Add(New FieldValue("Lastname", licenseCode.Lastname))
                    fieldValues.Add(New FieldValue("Company", licenseCode.Company))
                    fieldValues.Add(New FieldValue("CustomerNumber2", licenseCode.CustomerNumber2))
                    fieldValues.Add(New FieldValue("CreatedDate", licenseCode.CreatedDate))
                    fieldValues.Add(New FieldValue("ChangedDate", licenseCode.ChangedDate))
                    fieldValues.Add(New FieldValue("RoboTimeStamp", licenseCode.RoboTimeStamp))

                    fieldValuesUp.Add(fieldValues)
                Else
                    'is the same record...nothing to do
                End If
            Next
            ' All changed rows go in one call, and cntUpdates is passed ByRef for UpdateMultiRows
            ' to fill. If every row matched, no write happens and the counters stay as they were.
            If fieldValuesUp.Count > 0 Then UpdateMultiRows(dbTables.LicenseCodes, fieldValuesUp, "GUID", GetType(String), cntUpdates)

            Return True
        End Function

        ''' <summary>
        ''' Batch save of parameter rows using the same skip rule: an unchanged GUID plus
        ''' RoboTimeStamp means the row is not resent.
        ''' </summary>
        Public Shared Function SaveLicenseCodesParams_BIS(ByVal licenseCodeParams As List(Of ninja_keys_license_codes_params), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            If licenseCodeParams.Count = 0 Then
                Return True
            End If

            Dim LicenseCodeParamGUIDs As New ArrayList(licenseCodeParams.Select(Function(x) x.GUID).ToArray())
            ' Existing rows are fetched once by GUID; for example, 3 incoming rows of which 1
            ' matches stored data on both GUID and timestamp give a batch of 2.
            Dim existingLicenseCodeParams = GetLicenseCodesParams(LicenseCodeParamGUIDs)

            Dim fieldValuesUp As New List(Of List(Of FieldValue))
            For Each licenseCodeParam In licenseCodeParams
                Dim existingLicenseCodeParam = existingLicenseCodeParams.Find(Function(x) x.GUID = licenseCodeParam.GUID And x.RoboTimeStamp = licenseCodeParam.RoboTimeStamp)
                If existingLicenseCodeParam Is Nothing Then
                    Dim fieldValues As New List(Of FieldValue)

                    fieldValues.Add(New FieldValue("GUID", licenseCodeParam.GUID))
                    fieldValues.Add(New FieldValue("LicenseCodeGUID", licenseCodeParam.LicenseCodeGUID))
                    fieldValues.Add(New FieldValue("Params", licenseCodeParam.Params))
                    fieldValues.Add(New FieldValue("CreatedDate", licenseCodeParam.CreatedDate))
                    fieldValues.Add(New FieldValue("RoboTimeStamp", licenseCodeParam.RoboTimeStamp))

                    fieldValuesUp.Add(fieldValues)
                Else
                    'is the same record...nothing to do
                End If
            Next
            If fieldValuesUp.Count > 0 Then UpdateMultiRows(dbTables.LicenseCodesParams, fieldValuesUp, "GUID", GetType(String), cntUpdates)

            Return True
        End Function

        ''' <summary>
        ''' Batch save of phone ID rows. Rows whose GUID and RoboTimeStamp already match are left
        ''' out of the batch.
        ''' </summary>
        Public Shared Function SaveLicenseCodesPhoneIDs_BIS(ByVal phoneIDs As List(Of ninja_keys_license_codes_phoneids), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            If phoneIDs.Count = 0 Then
                Return True
            End If

            Dim PhoneIDGUIDs As New ArrayList(phoneIDs.Select(Function(x) x.GUID).ToArray())
            Dim existingTerminals = GetLicenseCodesPhoneIDs(PhoneIDGUIDs)

            Dim fieldValuesUp As New List(Of List(Of FieldValue))
            For Each phoneID In phoneIDs
                ' A phone ID with a new GUID, or with a known GUID and a changed RoboTimeStamp, is
                ' not found here and is queued for the batch.
                Dim existingTerminal = existingTerminals.Find(Function(x) x.GUID = phoneID.GUID And x.RoboTimeStamp = phoneID.RoboTimeStamp)
                If existingTerminal Is Nothing Then
                    Dim fieldValues As New List(Of FieldValue)

                    fieldValues.Add(New FieldValue("GUID", phoneID.GUID))
                    fieldValues.Add(New FieldValue("LicenseKey", phoneID.LicenseKey))
                    fieldValues.Add(New FieldValue("PhoneId", phoneID.PhoneId))
                    fieldValues.Add(New FieldValue("MD5", phoneID.MD5))
                    fieldValues.Add(New FieldValue("PhoneStatus", phoneID.PhoneStatus))
                    fieldValues.Add(New FieldValue("SoftwareVersion", phoneID.SoftwareVersion))
                    fieldValues.Add(New FieldValue("LocalIP", phoneID.LocalIP))
                    fieldValues.Add(New FieldValue("WinUser", phoneID.WinUser))
                    fieldValues.Add(New FieldValue("LastVersionUpdate", phoneID.LastVersionUpdate))
                    fieldValues.Add(New FieldValue("CreatedDate", phoneID.CreatedDate))
                    fieldValues.Add(New FieldValue("RoboTimeStamp", phoneID.RoboTimeStamp))

                    fieldValuesUp.Add(fieldValues)
                Else
                    'is the same record...nothing to do
                End If
            Next
            ' Only the queued rows are written, keyed on the string GUID column.
            If fieldValuesUp.Count > 0 Then UpdateMultiRows(dbTables.LicenseCodesPhoneIDs, fieldValuesUp, "GUID", GetType(String), cntUpdates)

            Return True
        End Function

        ''' <summary>
        ''' Deletes only phone ID rows, in one statement built from every PhoneIdGUID with its
        ''' single quotes doubled. Unlike DeletePhoneIDs___OBSOLETE, it leaves LicenseCodesLogs
        ''' untouched.
        ''' </summary>
        Public Shared Function DeletePhoneIDs_BIS(ByVal phoneIDsDeletes As List(Of ninja_keys_license_codes_phoneids_deletes), ByRef cntErrors As Integer, ByRef cntDeletes As Integer) As Boolean
            Dim delRows As New ArrayList(phoneIDsDeletes.Select(Function(x) Replace(x.PhoneIdGUID, "'", "''")).ToArray())
            ' An empty input skips the DELETE, so no empty IN list is sent.
            If delRows.Count > 0 Then
                Dim sqlWhere As New StringBuilder
                sqlWhere.AppendFormat("GUID IN ({0})", ArrayToString(delRows, ",", "'", "'"))
                DELETE_FROM_TABLE(dbTables.LicenseCodesPhoneIDs, sqlWhere)
            End If

            ' Again the count of GUIDs requested, assigned over any earlier value, whether or not
            ' those rows existed.
            cntDeletes = delRows.Count

            Return True
        End Function

        ''' <summary>
        ''' Row-by-row save of log rows keyed on GUID, counted the same way as the other ___OBSOLETE
        ''' saves.
        ''' </summary>
        Public Shared Function SaveLicenseCodesLogs___OBSOLETE(ByVal logs As List(Of ninja_keys_license_codes_logs), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            For Each log In logs
                Dim fieldValues As New List(Of FieldValue)

                fieldValues.Add(New FieldValue("LicenseKey", log.LicenseKey))
                fieldValues.Add(New FieldValue("PhoneId", log.PhoneId))
                fieldValues.Add(New FieldValue("PhoneStatus", log.PhoneStatus))
                fieldValues.Add(New FieldValue("SoftwareVersion", log.SoftwareVersion))
                fieldValues.Add(New FieldValue("Reason", log.Reason))
                fieldValues.Add(New FieldValue("ReasonString", log.ReasonString))
                fieldValues.Add(New FieldValue("CreatedDate", log.CreatedDate))
                fieldValues.Add(New FieldValue("RoboTimeStamp", log.RoboTimeStamp))

                If SaveRow(dbTables.LicenseCodesLogs, fieldValues, "GUID", log.GUID, False) Then
                    cntUpdates = cntUpdates + 1
                Else
                    cntErrors = cntErrors + 1
                End If
            Next

            Return True
        End Function


        ''' <summary>
        ''' For each LicenseKey and PhoneId pair that has more than one row, deletes every row older
        ''' than the newest RoboTimeStamp of that pair. For example, timestamps 5, 7 and 9 leave
        ''' only 9. If two rows share the maximum, both survive because the comparison is strict.
        ''' </summary>
        Public Shared Function RemoveDulpicatePhonesIds___() As Boolean
            Dim str As New StringBuilder
            ' The fragments are joined without line breaks, so each one begins with spaces that
            ' keep the SQL words apart.
            str.AppendFormat("DELETE {0}", dbTables.LicenseCodesPhoneIDs)
            str.AppendFormat("    FROM {0}", dbTables.LicenseCodesPhoneIDs)
            str.Append("          INNER JOIN (")
            str.Append("              SELECT MAX(RoboTimeStamp) As RoboTimeStamp, LicenseKey, PhoneId")
            str.AppendFormat("        FROM {0}", dbTables.LicenseCodesPhoneIDs)
            str.Append("              GROUP BY LicenseKey, PhoneId")
            ' Limits the derived table to pairs that occur more than once, so pairs with a single
            ' row are never joined and never deleted.
            str.Append("              HAVING COUNT(*) > 1 ")
            ' The join matches on both key columns, so a row is compared only with the newest
            ' timestamp of its own pair.
            str.AppendFormat("    ) temp_table ON (temp_table.LicenseKey = {0}.LicenseKey AND temp_table.PhoneId = {0}.PhoneId)", dbTables.LicenseCodesPhoneIDs)
            str.AppendFormat("  WHERE {0}.RoboTimeStamp < temp_table.RoboTimeStamp", dbTables.LicenseCodesPhoneIDs)

            ' Unlike the other methods, this one returns the result of ExecuteCommand instead of a
            ' fixed True.
            Return ExecuteCommand(str)
        End Function

#End Region

    End Class
End Class
End Namespace
