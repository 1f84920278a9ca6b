' Describes the columns of a set of SQLite tables, one private shared sub per table, and passes
' each description to TPSQL.CheckDBTable, where TPSQL aliases HelpersObnorelPublic.SQL2. Every sub
' follows the same path. It fills a new ArrayList with TableField entries in column order, then
' passes that list along with the result of DB.GetTableName for one AutoprovConsts.dbTables value.
' The subs share no fields and keep nothing between calls, so each table's layout stands alone and
' can be edited without touching the others. Each TableField gets a column name, a FieldType, a
' string argument and two Boolean flags; in every list the first flag is True only on the first
' entry, and the second flag is False throughout.
Imports TPSQL = HelpersObnorelPublic.SQL2

Namespace HelpersAutoprov
Partial Public Class Queries
    Partial Public Class CheckDB

        Partial Private Class SQLite
            Inherits TPSQL.SQLite.CheckDB

            ''' <summary>
            ''' Nine entries, with GUID first and the only one carrying the True flag. Persistent,
            ''' ReadOnly and Expanded are NUMERIC with an empty string argument, unlike most NUMERIC
            ''' columns in the later tables, which pass "0".
            ''' </summary>
            Private Shared Sub contact_groups()
                ' A fresh ArrayList is built on every call. ArrayList keeps insertion order, so
                ' the sequence of Add calls below is exactly the column order CheckDBTable
                ' receives, and moving a line changes that order.
                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("ExternGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("SchemeGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Persistent", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("ReadOnly", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Expanded", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Designation", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' Both DATE columns here pass an empty string. In the files, logs and poll tables,
                ' the date columns other than RoboTimeStamp instead pass an OleDbDate value built
                ' from Date.MinValue.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("CreatedDate", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("RoboTimeStamp", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))

                ' The enum value chosen here and the field list above must describe the same
                ' table, since the pairing exists only in this call.
                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), orderedFields)
            End Sub

            ''' <summary>
            ''' The widest layout, with 27 entries from GUID to RoboTimeStamp. GroupGUID is TEXT,
            ''' the same FieldType as the GUID column of contact_groups.
            ''' </summary>
            Private Shared Sub contacts()

                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("ExternGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("SchemeGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GroupGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Persistent", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("ReadOnly", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Firstname", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Lastname", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Company", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Position", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Email", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("WebSite", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Street", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Zip", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("City", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Country", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' Five columns are NUMERIC: Persistent, ReadOnly, SDI, AccountSlot and
                ' IsPresenceRelevant. All of them pass an empty string argument, so none matches
                ' the "0" pattern used in forms or groups.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("SDI", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "", False, False))
                ' Phone1 through Phone4 are four separate TEXT columns; supporting a fifth number
                ' means adding another entry here.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Phone1", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Phone2", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Phone3", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Phone4", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Entity", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("AccountSlot", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("IsPresenceRelevant", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Remark", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' CreatedDate and RoboTimeStamp close the list as the only DATE columns, both with
                ' an empty string argument, the same as in contact_groups.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("CreatedDate", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("RoboTimeStamp", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), orderedFields)
            End Sub

            ''' <summary>
            ''' Seven entries. FileBytes is the only BLOB column anywhere in these layouts, so this
            ''' is the one table holding raw binary content.
            ''' </summary>
            Private Shared Sub files()

                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("SchemeGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("FileName", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' FileSize passes "0" as its string argument, whereas the NUMERIC columns of
                ' contact_groups and contacts pass "".
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("FileSize", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("FileBytes", TPSQL.SQLite.CheckDB.FieldType.BLOB, "", False, False))
                ' The string argument is evaluated each time this sub runs, by calling
                ' HelpersObnorelPublic.Common.OleDbDate with Date.MinValue and True. The same
                ' expression recurs in logs, poll_requests, poll_reload and poll_messages, so
                ' changing how OleDbDate formats its result affects every one of those columns at
                ' once.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("CreatedDate", TPSQL.SQLite.CheckDB.FieldType.DATE, HelpersObnorelPublic.Common.OleDbDate(Date.MinValue, True), False, False))
                ' RoboTimeStamp keeps an empty string argument even though CreatedDate just above
                ' carries the OleDbDate value.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("RoboTimeStamp", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), orderedFields)
            End Sub

            ''' <summary>
            ''' Ten entries, and every NUMERIC one passes "0". There is no CreatedDate, so
            ''' RoboTimeStamp is the only DATE column.
            ''' </summary>
            Private Shared Sub forms()

                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                ' isActive, formType, description, content, width, height and positioning start in
                ' lowercase, while GUID, Deleted and RoboTimeStamp do not. The names are passed
                ' exactly as written.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("isActive", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("formType", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("description", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("content", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("width", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("height", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("positioning", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                ' Deleted as a NUMERIC column with "0" recurs in groups, logs, messages and
                ' params, giving five tables with the same shape for that column.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Deleted", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("RoboTimeStamp", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))


                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), orderedFields)
            End Sub

            ''' <summary>
            ''' Nine entries. priorPoll and pollIndex are NUMERIC with "0", next to the active flag,
            ''' which is likewise NUMERIC with "0".
            ''' </summary>
            Private Shared Sub groups()
                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("SchemeGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("active", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("description", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("priorPoll", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("pollIndex", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                ' params is a TEXT column; the params table further down has a TEXT column of the
                ' same name.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("params", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Deleted", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("RoboTimeStamp", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), orderedFields)
            End Sub

            ''' <summary>
            ''' 21 entries. Nine of them carry the req prefix (reqID through reqIntPassword), and
            ''' all nine are TEXT with an empty string argument.
            ''' </summary>
            Private Shared Sub logs()
                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                ' schemeGUID and accountGUID start in lowercase here, while the other tables spell
                ' SchemeGUID and AccountGUID. Each string is handed to CheckDBTable unchanged.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("schemeGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("accountGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("reqID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("reqLIC", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("reqLCID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("LicenseKey", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("VersionID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("windowsUser", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("LocalIP", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("reqDisplayName", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("reqUsername", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("reqAuthUsername", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("reqPassword", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("reqIntUsername", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("reqIntPassword", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' errorIndex and Deleted are the only NUMERIC columns in this layout, and both
                ' pass "0".
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("errorIndex", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("responseParams", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' CreatedDate uses the OleDbDate(Date.MinValue, True) argument, while
                ' RoboTimeStamp at the end keeps an empty string, the same split as in files.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("CreatedDate", TPSQL.SQLite.CheckDB.FieldType.DATE, HelpersObnorelPublic.Common.OleDbDate(Date.MinValue, True), False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Deleted", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("RoboTimeStamp", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_logs), orderedFields)
            End Sub

            ''' <summary>
            ''' Nine entries with no DATE column at all: neither CreatedDate nor RoboTimeStamp
            ''' appears.
            ''' </summary>
            Private Shared Sub message_editor()
                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Message", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' Width and Height are the only columns in this file whose string argument is a
                ' number other than "0": "300" and "200" respectively. The remaining NUMERIC
                ' columns here pass "0".
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Width", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "300", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Height", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "200", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Modal", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("FadeInMS", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("FormBorder", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Position", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("TopMost", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), orderedFields)
            End Sub

            ''' <summary>
            ''' Eight entries. LCID is TEXT here, as lcid is in params, while poll_requests declares
            ''' its LCID column NUMERIC. Values compared across those tables therefore meet
            ''' different column types.
            ''' </summary>
            Private Shared Sub messages()
                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("active", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("messageType", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("LCID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("messageId", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                ' messageXML is TEXT, so XML content is stored as a string column rather than as a
                ' BLOB like files.FileBytes.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("messageXML", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Deleted", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("RoboTimeStamp", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), orderedFields)
            End Sub

            ''' <summary>
            ''' Nine entries. messageType is NUMERIC with "0", the same type and argument as in
            ''' messages, and params is TEXT, as in groups.
            ''' </summary>
            Private Shared Sub params()
                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("SchemeGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("active", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("paramsType", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                ' lcid is spelled in lowercase here and LCID in messages and poll_requests; the
                ' names go through as written.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("lcid", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("messageType", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("params", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("Deleted", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("RoboTimeStamp", TPSQL.SQLite.CheckDB.FieldType.DATE, "", False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), orderedFields)
            End Sub

            ''' <summary>
            ''' Five entries, and the only layout whose first, flagged entry is LICID rather than
            ''' GUID. LCID is NUMERIC with an empty string argument, unlike the TEXT LCID columns of
            ''' messages and params.
            ''' </summary>
            Private Shared Sub poll_requests()

                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("LICID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("LCID", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("SchemeGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("AccountGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' PollDate is the table's only DATE column and carries the
                ' OleDbDate(Date.MinValue, True) argument. This layout has no RoboTimeStamp
                ' column.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("PollDate", TPSQL.SQLite.CheckDB.FieldType.DATE, HelpersObnorelPublic.Common.OleDbDate(Date.MinValue, True), False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), orderedFields)
            End Sub

            ''' <summary>
            ''' Five entries, with GUID first and flagged. PollActionID and AccountGUID are TEXT,
            ''' and there is no RoboTimeStamp column.
            ''' </summary>
            Private Shared Sub poll_reload()

                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("SchemeGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("PollActionID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("AccountGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' PollDateLimit is the single DATE column and is built with the same OleDbDate
                ' expression as PollDate in poll_requests.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("PollDateLimit", TPSQL.SQLite.CheckDB.FieldType.DATE, HelpersObnorelPublic.Common.OleDbDate(Date.MinValue, True), False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), orderedFields)
            End Sub

            ''' <summary>
            ''' Nine entries. After GUID come four further GUID-named TEXT columns
            ''' (MessageEditorGUID, SchemeGUID, GroupGUID and AccountGUID), followed by
            ''' PollMessageID, also TEXT.
            ''' </summary>
            Private Shared Sub poll_messages()

                Dim orderedFields As New ArrayList
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", True, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("MessageEditorGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("SchemeGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("GroupGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("AccountGUID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("PollMessageID", TPSQL.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                ' MessageLevel is the only NUMERIC column in this layout and passes "0".
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("MessageLevel", TPSQL.SQLite.CheckDB.FieldType.NUMERIC, "0", False, False))
                ' Both DATE columns, MessageDateLimit and CreatedDate, take the
                ' OleDbDate(Date.MinValue, True) argument. As in poll_requests and poll_reload,
                ' every DATE column in this layout uses it.
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("MessageDateLimit", TPSQL.SQLite.CheckDB.FieldType.DATE, HelpersObnorelPublic.Common.OleDbDate(Date.MinValue, True), False, False))
                orderedFields.Add(New TPSQL.SQLite.CheckDB.TableField("CreatedDate", TPSQL.SQLite.CheckDB.FieldType.DATE, HelpersObnorelPublic.Common.OleDbDate(Date.MinValue, True), False, False))

                TPSQL.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), orderedFields)
            End Sub
        End Class

    End Class
End Class
End Namespace
