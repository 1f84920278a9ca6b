' Declares the column layouts of three SQLite tables for a schema checker, caches resolved table
' names in shared fields, and gathers the read queries used for polling, brand salts, profiles,
' files and license-code sync. Each query's WHERE text is assembled with String.Format, with dates
' from the shared date formatters and GUID lists joined by ArrayToString. GetPollData chains its
' queries: active schemes restrict groups, groups restrict accounts, schemes also restrict reloads
' and messages, and the messages pick the editor rows, all returned together in one DataSet. The
' Sync readers fetch license-code rows whose RoboTimeStamp is later than a given time, and three
' of them also have an overload that takes a GUID list.
Imports System.Text
Imports HelpersObnorelPublic.SQL2

Namespace HelpersAutoprov
Partial Public Class Queries

#Region "Nested"
    Partial Public Class CheckDB
        Partial Private Class SQLite
            Inherits HelpersObnorelPublic.SQL2.SQLite.CheckDB

            ''' <summary>
            ''' GUID is the only field here with the fourth TableField argument set to True;
            ''' CreatedDate gets its default text from OleDbDate of DateTime.MinValue, while
            ''' RoboTimeStamp has an empty default.
            ''' </summary>
            Private Shared Sub poll_counter()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("PollCount", FieldType.Int, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, HelpersObnorelPublic.Common.OleDbDate(DateTime.MinValue, True), False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.DateTime, "", False, False))
                CheckDBTable(Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), fields)
            End Sub

            ''' <summary>
            ''' The Int flags default to "0", so a scheme row created with defaults has active=0 and
            ''' is left out of GetPollData, which only takes active=1 AND Deleted=0. pollTimer is
            ''' the only numeric column with a non-zero default ("10"). GetPollData reads GUID,
            ''' pollIndex, priorPoll, pollTimer, maxLicences and validUntil, and GetBrandsParamSalts
            ''' filters on isBrand.
            ''' </summary>
            Private Shared Sub schemes()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                fields.Add(New TableField("Description", FieldType.Text, "", False, False))
                fields.Add(New TableField("active", FieldType.Int, "0", False, False))
                fields.Add(New TableField("isBrand", FieldType.Int, "0", False, False))
                fields.Add(New TableField("fetchUrlSequence", FieldType.Int, "0", False, False))
                fields.Add(New TableField("phoneId", FieldType.Text, "", False, False))
                fields.Add(New TableField("disablePoll", FieldType.Int, "0", False, False))
                fields.Add(New TableField("pollTimer", FieldType.Int, "10", False, False))
                fields.Add(New TableField("priorPoll", FieldType.Int, "0", False, False))
                fields.Add(New TableField("pollIndex", FieldType.Int, "0", False, False))
                fields.Add(New TableField("brandId", FieldType.Int, "0", False, False))
                fields.Add(New TableField("ACSActive", FieldType.Int, "0", False, False))
                fields.Add(New TableField("ACSServer", FieldType.Text, "", False, False))
                fields.Add(New TableField("maxLicences", FieldType.Int, "0", False, False))
                fields.Add(New TableField("validUntil", FieldType.DateTime, HelpersObnorelPublic.Common.OleDbDate(DateTime.MinValue, True), False, False))
                fields.Add(New TableField("forceDisplayName", FieldType.Int, "0", False, False))
                fields.Add(New TableField("forceUsername", FieldType.Int, "0", False, False))
                fields.Add(New TableField("forceAuthUsername", FieldType.Int, "0", False, False))
                fields.Add(New TableField("forcePassword", FieldType.Int, "0", False, False))
                fields.Add(New TableField("Deleted", FieldType.Int, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.DateTime, "", False, False))
                CheckDBTable(Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), fields)
            End Sub

            ''' <summary>
            ''' Unlike the poll counter table, CreatedDate here has an empty default.
            ''' </summary>
            Private Shared Sub db_logs()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                fields.Add(New TableField("agentGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("callerFunction", FieldType.Text, "", False, False))
                fields.Add(New TableField("dbTable", FieldType.Text, "", False, False))
                fields.Add(New TableField("sqlQuery", FieldType.Text, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.DateTime, "", False, False))
                CheckDBTable(Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), fields)
            End Sub
        End Class
    End Class

    Private Class Common
        Inherits HelpersObnorelPublic.Common
        ''' <summary>
        ''' Builds a "field later than now" condition in the literal syntax of the current database:
        ''' quoted for MySQL, wrapped in # for OleDb, and bare for SQLite. Now is read at call time,
        ''' so each call compares against a fresh moment. Any other database type leaves the result
        ''' as an empty string.
        ''' </summary>
        Friend Shared Function FieldDateLimit(fieldName As String) As String
            Dim result As String = ""
            Select Case GetDbType()
                Case dbTypes.MySQL
                    result = String.Format("{0}>'{1}'", fieldName, HelpersObnorelPublic.Common.MySqlDate(Now, True))
                Case dbTypes.OleDb
                    result = String.Format("{0}>#{1}#", fieldName, HelpersObnorelPublic.Common.OleDbDate(Now, True))
                Case dbTypes.SQLite
                    result = String.Format("{0}>{1}", fieldName, HelpersObnorelPublic.Common.SQLiteDate(Now))
            End Select
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Each name is resolved once, during the type's shared initialization, and then reused by
    ''' every query in this class. A later change in what GetTableName returns is not picked up.
    ''' </summary>
    Private Class dbTables
        Friend Shared Agents As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_agents)
        Friend Shared Schemes As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes)
        Friend Shared Files As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_files)
        Friend Shared Groups As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_groups)
        Friend Shared Accounts As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
        Friend Shared Params As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_params)

        Friend Shared PollReload As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload)
        Friend Shared PollMessages As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages)
        Friend Shared MessageEditor As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor)

        Friend Shared LicenseCodes As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes)
        Friend Shared LicenseCodesParams As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_params)
        Friend Shared LicenseCodesPhoneIDs As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids)
        Friend Shared LicenseCodesLogs As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_logs)
        Friend Shared LicenseCodesPhoneIDsDeletes As String = Global.HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids_deletes)
    End Class
#End Region

    Public Class GlobalQueries
        ''' <summary>
        ''' The result is converted with CStr. Which row supplies the GUID is decided by
        ''' SELECT_SCALAR_FROM_TABLE, called here with an empty third argument.
        ''' </summary>
        Public Shared Function GetFirstAgentGUID() As String
            Return CStr(SELECT_SCALAR_FROM_TABLE(Queries.dbTables.Agents, "GUID", "", GetType(String)))
        End Function

        ''' <summary>
        ''' The queries must run in this order, because each one's IN list is built from the rows
        ''' returned by an earlier query.
        ''' </summary>
        Public Shared Function GetPollData() As DataSet
            Dim pollData As New DataSet("PollData")

            Dim schemeFields As String = "GUID, pollIndex, priorPoll, pollTimer, maxLicences, ValidUntil"
            Dim schemeWhere As String = "active=1 AND Deleted=0"
            Dim schemesTable As DataTable = SELECT_FROM_TABLE(Queries.dbTables.Schemes, schemeFields, "", OrderBY.ASC, schemeWhere, 0)
            Dim schemeGUIDs As New ArrayList
            For Each row As DataRow In schemesTable.Rows
                schemeGUIDs.Add(row("GUID"))
            Next
            ' With no active schemes, a single empty GUID keeps every later IN list from being
            ' written as "()". The list then becomes "('')" and matches only rows whose key is an
            ' empty string. With GUIDs a and b, the list is "'a','b'".
            If schemeGUIDs.Count = 0 Then schemeGUIDs.Add("")
            Dim schemeGUIDsList As String = HelpersObnorelPublic.Common.ArrayToString(schemeGUIDs, ",", "'", "'")

            Dim groupFields As String = "GUID, SchemeGUID, pollIndex, priorPoll"
            ' Only groups belonging to an active, undeleted scheme are kept.
            Dim groupWhere As String = String.Format("active=1 AND Deleted=0 AND SchemeGUID IN ({0})", schemeGUIDsList)
            Dim groupsTable As DataTable = SELECT_FROM_TABLE(Queries.dbTables.Groups, groupFields, "", OrderBY.ASC, groupWhere, 0)
            Dim groupGUIDs As New ArrayList
            For Each row As DataRow In groupsTable.Rows
                groupGUIDs.Add(row("GUID"))
            Next
            If groupGUIDs.Count = 0 Then groupGUIDs.Add("")
            Dim groupGUIDsList As String = HelpersObnorelPublic.Common.ArrayToString(groupGUIDs, ",", "'", "'")

            Dim accountFields As String = "GUID, SchemeGUID, GroupGUID, pollIndex"
            ' Accounts are filtered by the group list, not by the scheme list. An account
            ' therefore appears only when its group and that group's scheme are both active and
            ' undeleted.
            Dim accountWhere As String = String.Format("active=1 AND Deleted=0 AND GroupGUID IN ({0})", groupGUIDsList)
            Dim accountsTable As DataTable = SELECT_FROM_TABLE(Queries.dbTables.Accounts, accountFields, "", OrderBY.ASC, accountWhere, 0)

            Dim reloadFields As String = "GUID, SchemeGUID, AccountGUID, PollActionID, PollDateLimit"
            ' Reloads are matched on the scheme list only. PollActionID>'' keeps non-empty action
            ' IDs; NULL fails the comparison. FieldDateLimit keeps only rows whose PollDateLimit
            ' is still later than now.
            Dim reloadWhere As String = String.Format("SchemeGUID IN ({0}) AND PollActionID>'' AND {1}", schemeGUIDsList, Queries.Common.FieldDateLimit("PollDateLimit"))
            Dim reloadsTable As DataTable = SELECT_FROM_TABLE(Queries.dbTables.PollReload, reloadFields, "", OrderBY.ASC, reloadWhere, 0)

            Dim messageFields As String = "GUID, MessageEditorGUID, SchemeGUID, GroupGUID, AccountGUID, PollMessageID, MessageDateLimit, CreatedDate"
            ' Messages use the same scheme and future-date rules as reloads, on PollMessageID and
            ' MessageDateLimit.
            Dim messageWhere As String = String.Format("SchemeGUID IN ({0}) AND PollMessageID>'' AND {1}", schemeGUIDsList, Queries.Common.FieldDateLimit("MessageDateLimit"))
            Dim messagesTable As DataTable = SELECT_FROM_TABLE(Queries.dbTables.PollMessages, messageFields, "", OrderBY.ASC, messageWhere, 0)
            ' Editor GUIDs are collected from every remaining message, so repeats are possible. In
            ' an IN list a repeat matches nothing extra.
            Dim editorGUIDs As New ArrayList
            For Each row As DataRow In messagesTable.Rows
                editorGUIDs.Add(row("MessageEditorGUID"))
            Next
            If editorGUIDs.Count = 0 Then editorGUIDs.Add("")

            ' All editor columns are fetched.
            Dim editorFields As String = "*"
            Dim editorWhere As String = String.Format("GUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(editorGUIDs, ",", "'", "'"))
            Dim editorsTable As DataTable = SELECT_FROM_TABLE(Queries.dbTables.MessageEditor, editorFields, "", OrderBY.ASC, editorWhere, 0)

            ' Each table is renamed right after Add, so Tables(Count - 1) is always the table just
            ' added. The six names, in this order, are how the tables can be found by name in the
            ' returned DataSet.
            pollData.Tables.Add(schemesTable)
            pollData.Tables(pollData.Tables.Count - 1).TableName = "PollSchemes"
            pollData.Tables.Add(groupsTable)
            pollData.Tables(pollData.Tables.Count - 1).TableName = "PollGroups"
            pollData.Tables.Add(accountsTable)
            pollData.Tables(pollData.Tables.Count - 1).TableName = "PollAccounts"
            pollData.Tables.Add(reloadsTable)
            pollData.Tables(pollData.Tables.Count - 1).TableName = "PollReloads"
            pollData.Tables.Add(messagesTable)
            pollData.Tables(pollData.Tables.Count - 1).TableName = "PollMessages"
            pollData.Tables.Add(editorsTable)
            pollData.Tables(pollData.Tables.Count - 1).TableName = "PollMessageEditor"
            Return pollData
        End Function

        ''' <summary>
        ''' Returns one salt per brand scheme (IsBrand=1) whose editor custom params contain a
        ''' ParamSalt entry.
        ''' </summary>
        Public Shared Function GetBrandsParamSalts() As List(Of AutoprovLibs.v2.Structures.BrandParamSalt)
            ' The FROM list with the GUID = SchemeGUID condition works as an inner join, so a
            ' scheme with no params row gives nothing. A scheme with several matching params rows
            ' gives one entry per row.
            Dim sql As New StringBuilder
            Dim salts As New List(Of AutoprovLibs.v2.Structures.BrandParamSalt)
            sql.AppendFormat("SELECT SCH.GUID, PAR.params FROM {0} AS SCH, {1} AS PAR", Queries.dbTables.Schemes, Queries.dbTables.Params)
            sql.Append(" WHERE SCH.GUID=PAR.SchemeGUID")
            sql.Append(" AND SCH.IsBrand=1")
            sql.AppendFormat(" AND PAR.paramsType={0}", CInt(Enums.ParamsTypes.EditorCustomParams))
            ' Each backslash in the key is turned into four. MySQL removes one level when reading
            ' the string literal and LIKE removes another, so each group of four ends up matching
            ' one literal backslash. This LIKE is only a coarse pre-filter; the value itself is
            ' extracted from the cleaned params below.
            sql.AppendFormat(" AND PAR.params LIKE '%{0}%'", Replace("\WebApp\ParamSalt", "\", "\\\\"))
            Dim table As DataTable = GetDataTable(sql)
            For Each row As DataRow In table.Rows
                Dim cleanParams As String = Params.GetCleanParams(row("params"), False)
                Dim salt As String = Params.GetParamValue(cleanParams, "\WebApp\ParamSalt", Params.paramsListDelimiter.ParamsSeparator)
                ' VB string comparison treats Nothing as "", so both a missing salt and an empty
                ' salt are skipped.
                If salt > "" Then salts.Add(New AutoprovLibs.v2.Structures.BrandParamSalt(CStr(row("GUID")), salt))
            Next
            Return salts
        End Function

        ''' <summary>
        ''' Schemes are filtered only on Deleted=0, so inactive schemes are included here, unlike in
        ''' GetPollData. In this three-argument overload the condition is the second argument, while
        ''' in the six-argument calls that position holds the field list.
        ''' </summary>
        Public Shared Function GetAllProfiles() As List(Of AutoprovLibs.v2.Structures.AutoprovProfile)
            Dim schemesTable As DataTable = SELECT_FROM_TABLE(Queries.dbTables.Schemes, "Deleted=0", "")
            Dim paramsTable As DataTable = SELECT_FROM_TABLE(Queries.dbTables.Params, "Deleted=0", "")
            Return Profiles.GetAllProfiles(schemesTable, paramsTable)
        End Function
    End Class

    ''' <summary>
    ''' Inside Queries the bare name DB refers to this nested class, so the namespace-level DB has
    ''' to be reached with the Global path, as dbTables does.
    ''' </summary>
    Public Class DB
        Inherits Global.HelpersAutoprov.DB
        Public Class Files
            ''' <summary>
            ''' FileBytes is added to the field list only when asked for. The WHERE clause still
            ''' tests LENGTH(FileBytes)&gt;0 either way, so files with empty content are never
            ''' returned. Single quotes in schemeGUID are doubled to keep the string literal intact.
            ''' </summary>
            Public Shared Function GetFiles(schemeGUID As String, withFilesBytes As Boolean) As List(Of AutoprovLibs.v2.Structures.DB.File)
                Dim fields As New ArrayList
                fields.Add("GUID")
                fields.Add("SchemeGUID")
                fields.Add("FileName")
                fields.Add("FileSize")
                fields.Add("CreatedDate")
                If withFilesBytes Then fields.Add("FileBytes")
                Dim fieldList As String = HelpersObnorelPublic.Common.ArrayToString(fields, ",")
                Dim dc_Where As String = String.Format("SchemeGUID='{0}' AND LENGTH(FileName)>0 AND LENGTH(FileBytes)>0", Replace(schemeGUID, "'", "''"))
                Dim table As DataTable = SELECT_FROM_TABLE(Queries.dbTables.Files, fieldList, "", OrderBY.ASC, dc_Where, 0)
                Return HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.File)(table)
            End Function
        End Class

        Public Class Params
        End Class
    End Class

#Region "Custom Queries Here"
    Partial Public Class Sync
        ''' <summary>
        ''' The RoboTimeStamp literal is always formatted with MySqlDate, whatever GetDbType
        ''' reports, unlike FieldDateLimit. The comparison is strict, so a row stamped exactly at
        ''' timeStamp is not returned; passing the last stamp already seen does not fetch that row
        ''' again.
        ''' </summary>
        Public Shared Function GetLicenseCodes(timeStamp As DateTime) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes)
            Dim dc_Where As String = String.Format("RoboTimeStamp>'{0}'", HelpersObnorelPublic.Common.MySqlDate(timeStamp, True))
            Dim table As DataTable = SELECT_FROM_TABLE(Queries.dbTables.LicenseCodes, dc_Where, "")
            Return HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes)(table)
        End Function

        ''' <summary>
        ''' An empty list returns an empty result without querying, rather than padding the list
        ''' with "" as GetPollData does. The GUIDs are joined as quoted values without escaping.
        ''' </summary>
        Public Shared Function GetLicenseCodes(arrGUIDs As ArrayList) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes)
            If arrGUIDs.Count = 0 Then Return New List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes)

            Dim dc_Where As String = String.Format("GUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(arrGUIDs, ",", "'", "'"))
            Dim table As DataTable = SELECT_FROM_TABLE(Queries.dbTables.LicenseCodes, dc_Where, "")
            Return HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes)(table)
        End Function

        ''' <summary>
        ''' Same timestamp rule as GetLicenseCodes, applied to the license-code params table.
        ''' </summary>
        Public Shared Function GetLicenseCodesParams(timeStamp As DateTime) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_params)
            Dim dc_Where As String = String.Format("RoboTimeStamp>'{0}'", HelpersObnorelPublic.Common.MySqlDate(timeStamp, True))
            Dim table As DataTable = SELECT_FROM_TABLE(Queries.dbTables.LicenseCodesParams, dc_Where, "")
            Return HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_params)(table)
        End Function

        ''' <summary>
        ''' Same empty-list shortcut and quoted GUID list as the license-code overload, on the
        ''' params table.
        ''' </summary>
        Public Shared Function GetLicenseCodesParams(arrGUIDs As ArrayList) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_params)
            If arrGUIDs.Count = 0 Then Return New List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_params)

            Dim dc_Where As String = String.Format("GUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(arrGUIDs, ",", "'", "'"))
            Dim table As DataTable = SELECT_FROM_TABLE(Queries.dbTables.LicenseCodesParams, dc_Where, "")
            Return HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_params)(table)
        End Function

        ''' <summary>
        ''' Same strict RoboTimeStamp filter, on the phone-ID table.
        ''' </summary>
        Public Shared Function GetLicenseCodesPhoneIDs(timeStamp As DateTime) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids)
            Dim dc_Where As String = String.Format("RoboTimeStamp>'{0}'", HelpersObnorelPublic.Common.MySqlDate(timeStamp, True))
            Dim table As DataTable = SELECT_FROM_TABLE(Queries.dbTables.LicenseCodesPhoneIDs, dc_Where, "")
            Return HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids)(table)
        End Function

        ''' <summary>
        ''' Same GUID-list lookup, on the phone-ID table; an empty list skips the query.
        ''' </summary>
        Public Shared Function GetLicenseCodesPhoneIDs(arrGUIDs As ArrayList) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids)
            If arrGUIDs.Count = 0 Then Return New List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids)

            Dim dc_Where As String = String.Format("GUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(arrGUIDs, ",", "'", "'"))
            Dim table As DataTable = SELECT_FROM_TABLE(Queries.dbTables.LicenseCodesPhoneIDs, dc_Where, "")
            Return HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids)(table)
        End Function

        ''' <summary>
        ''' Only a timestamp reader exists for the logs table; there is no GUID-list overload.
        ''' </summary>
        Public Shared Function GetLicenseCodesLogs(timeStamp As DateTime) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_logs)
            Dim dc_Where As String = String.Format("RoboTimeStamp>'{0}'", HelpersObnorelPublic.Common.MySqlDate(timeStamp, True))
            Dim table As DataTable = SELECT_FROM_TABLE(Queries.dbTables.LicenseCodesLogs, dc_Where, "")
            Return HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_logs)(table)
        End Function

        ''' <summary>
        ''' Same strict, MySqlDate-formatted timestamp filter, on the phone-ID deletes table, which
        ''' also has only this timestamp reader.
        ''' </summary>
        Public Shared Function GetLicenseCodesPhoneIDsDeletes(timeStamp As DateTime) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids_deletes)
            Dim dc_Where As String = String.Format("RoboTimeStamp>'{0}'", HelpersObnorelPublic.Common.MySqlDate(timeStamp, True))
            Dim table As DataTable = SELECT_FROM_TABLE(Queries.dbTables.LicenseCodesPhoneIDsDeletes, dc_Where, "")
            Return HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids_deletes)(table)
        End Function
    End Class

#End Region

End Class
End Namespace
