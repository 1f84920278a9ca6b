' Defines, for a MySQL database, the expected column layout of the ninja tables. Each private
' shared method builds an ArrayList of TableField entries in column order and passes it to
' SQL2.CheckDBTable, together with a table name looked up through DB.GetTableName from an
' AutoprovConsts.dbTables value. Two methods do more than that: logs runs two ALTER TABLE
' statements before its check, and poll_requests reads the primary key after its check and
' rebuilds it when LICID or SchemeGUID is missing. The methods share no fields, and none uses
' another's result.
Namespace HelpersAutoprov
Partial Public Class Queries
    Partial Public Class CheckDB
        Partial Private Class MySQL
            Inherits HelpersObnorelPublic.SQL2.MySQL.CheckDB

#Region "contacts"
            ''' <summary>
            ''' Lists the contacts columns in order. In this list the third argument of every entry
            ''' after the first names the entry just before it, and the first entry passes an empty
            ''' string. Adding a column in the middle therefore means giving it the previous
            ''' column's name and changing the following entry's third argument to the new name.
            ''' </summary>
            Private Shared Sub contacts()
                Dim aList As New ArrayList
                ' GUID is the only entry in this list whose sixth argument is True. The same
                ' pattern holds for the first entry of every other list in this class except
                ' poll_requests.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("GUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "", False, "", True, False, ""))
                ' ExternGUID uses the NameOfGuid field type, not Guid. It is the only column in
                ' this class with that type.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("ExternGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfGuid, "GUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "ExternGUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("GroupGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "SchemeGUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Persistent", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "GroupGUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("ReadOnly", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "Persistent", False, "", False, False, ""))
                ' Firstname, Lastname and Position share the NameOfPerson type with Street, Zip,
                ' City, Country, Entity and the four Phone columns below. The field type does not
                ' follow the column's name here.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Firstname", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "ReadOnly", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Lastname", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "Firstname", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Company", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "Lastname", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Position", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "Company", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Email", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "Position", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("WebSite", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "Email", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Street", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "WebSite", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Zip", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "Street", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("City", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "Zip", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Country", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "City", False, "", False, False, ""))
                ' SDI and AccountSlot use SortKeyIndex, the same type the other tables use for
                ' formType, pollIndex, errorIndex and Position.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("SDI", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.SortKeyIndex, "Country", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Phone1", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "SDI", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Phone2", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "Phone1", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Phone3", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "Phone2", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Phone4", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "Phone3", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Entity", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "Phone4", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("AccountSlot", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.SortKeyIndex, "Entity", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("IsPresenceRelevant", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "AccountSlot", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Remark", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "IsPresenceRelevant", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("CreatedDate", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.DateTime, "Remark", False, "", False, False, ""))
                ' RoboTimeStamp is the only entry whose fourth argument is True. That holds in
                ' every list that has a RoboTimeStamp column.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.TimeStamp, "CreatedDate", True, "", False, False, ""))
                ' The table name is resolved at call time from the ninja_contacts constant, so the
                ' check runs against whatever name DB.GetTableName returns.
                HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), aList)
            End Sub
#End Region

#Region "files"
            ''' <summary>
            ''' Lists the columns of the files table. It has no Deleted column, unlike forms,
            ''' groups, logs, messages and params.
            ''' </summary>
            Private Shared Sub files()
                Dim aList As New ArrayList
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("GUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "", False, "", True, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "GUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("FileName", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "SchemeGUID", False, "", False, False, ""))
                ' FileSize is declared as Long, and the file content sits next to it as a Blob.
                ' Both values are separate columns, so the code shown here does not tie them
                ' together.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("FileSize", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Long, "FileName", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("FileBytes", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Blob, "FileSize", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("CreatedDate", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.DateTime, "FileBytes", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.TimeStamp, "CreatedDate", True, "", False, False, ""))
                ' Same pattern as contacts: the list, in column order, and the resolved
                ' ninja_files name go to CheckDBTable.
                HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), aList)
            End Sub

#End Region

#Region "forms"
            ''' <summary>
            ''' Lists the columns of the forms table, in the order given by the comment below.
            ''' </summary>
            Private Shared Sub forms()
                Dim aList As New ArrayList
                'GUID, isActive, formType, description, content, width, height, positioning, Deleted 
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("GUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "", False, "", True, False, ""))
                ' The chain of third arguments starts here with GUID. isActive follows GUID,
                ' formType follows isActive, and so on down to RoboTimeStamp following Deleted.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("isActive", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "GUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("formType", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.SortKeyIndex, "isActive", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("description", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "formType", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("content", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "description", False, "", False, False, ""))
                ' width and height are the only Single columns in this table. message_editor
                ' declares its Width and Height the same way.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("width", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Single, "content", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("height", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Single, "width", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("positioning", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.SortKeyIndex, "height", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Deleted", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "positioning", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.TimeStamp, "Deleted", True, "", False, False, ""))
                ' Passes the list and the resolved ninja_forms name to CheckDBTable.
                HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), aList)
            End Sub
#End Region

#Region "groups"
            ''' <summary>
            ''' Lists the columns of the groups table.
            ''' </summary>
            Private Shared Sub groups()
                Dim aList As New ArrayList
                '	GUID, SchemeGUID, active, description, priorPoll, pollIndex, params, Deleted 
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("GUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "", False, "", True, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "GUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("active", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "SchemeGUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("description", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "active", False, "", False, False, ""))
                ' priorPoll is a Boolean and pollIndex a SortKeyIndex. They are declared next to
                ' each other, so pollIndex's third argument points at priorPoll.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("priorPoll", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "description", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("pollIndex", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.SortKeyIndex, "priorPoll", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("params", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "pollIndex", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Deleted", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "params", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.TimeStamp, "Deleted", True, "", False, False, ""))
                ' Passes the list and the resolved ninja_groups name to CheckDBTable.
                HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), aList)
            End Sub
#End Region

#Region "logs"
            ''' <summary>
            ''' Brings the logs table to the listed columns. Before that check runs, it resizes
            ''' reqLIC and retypes reqID with direct SQL, keeping their data.
            ''' </summary>
            Private Shared Sub logs()
                ' The name is looked up once and kept. The two ALTER TABLE statements and the
                ' final check must all hit the same table.
                Dim tblNinjaLogs As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_logs)
                Dim aList As New ArrayList
                '	GUID, schemeGUID, accountGUID, reqID, reqLIC, reqLCID, LicenseKey, VersionID, WindowsUser, LocalIP, 
                '   reqDisplayName, reqUsername, reqAuthUsername, reqPassword, reqIntUsername, reqIntPassword, errorIndex, 
                '   responseParams, CreatedDate, Deleted, RoboTimeStamp 
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("GUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "", False, "", True, False, ""))
                ' The column is spelled schemeGUID here, with a lower-case s, while accountGUID's
                ' third argument below refers to it as SchemeGUID.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("schemeGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "GUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("accountGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "SchemeGUID", False, "", False, False, ""))
                ' reqID is listed with the Guid field type. The ALTER below sets it to VARCHAR(64)
                ' directly before CheckDBTable sees this list.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("reqID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "accountGUID", False, "", False, False, ""))
                ' reqLIC is listed as NameOfPerson. The first ALTER below sets it to VARCHAR(255)
                ' NOT NULL with a default before the check runs.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("reqLIC", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "reqID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("reqLCID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "reqLIC", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("LicenseKey", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "reqLCID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("VersionID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "LicenseKey", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("WindowsUser", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "VersionID", False, "", False, False, ""))
                ' LocalIP is declared with the Guid field type, the same as the GUID columns
                ' around it.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("LocalIP", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "WindowsUser", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("reqDisplayName", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "LocalIP", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("reqUsername", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "reqDisplayName", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("reqAuthUsername", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "reqUsername", False, "", False, False, ""))
                ' reqPassword and reqIntPassword use the NameOfPerson type, the same as the
                ' username columns.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("reqPassword", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "reqAuthUsername", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("reqIntUsername", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "reqPassword", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("reqIntPassword", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "reqIntUsername", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("errorIndex", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.SortKeyIndex, "reqIntPassword", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("responseParams", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "errorIndex", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("CreatedDate", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.DateTime, "responseParams", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Deleted", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "CreatedDate", False, "", False, False, ""))
                ' The list ends with Deleted and then RoboTimeStamp. This matches the column
                ' comment above, which ends with CreatedDate, Deleted and RoboTimeStamp.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.TimeStamp, "Deleted", True, "", False, False, ""))
                ' The empty Catch discards any exception from this statement, whether the column
                ' is missing or existing data blocks the change. In every case the method carries
                ' on to the reqID change and the check.
                Try
                    ' With a table name of, say, T, the statement becomes: ALTER TABLE T MODIFY
                    ' reqLIC VARCHAR(255) NOT NULL DEFAULT ''. Under MySQL rules, MODIFY restates
                    ' the whole column definition, so the NOT NULL and default given here replace
                    ' the old ones.
                    Dim query = String.Format("ALTER TABLE {0} MODIFY {1} {2} NOT NULL DEFAULT '';", tblNinjaLogs, "reqLIC", "VARCHAR(255)")
                    HelpersObnorelPublic.SQL2.ExecuteCommand(query)
                Catch ex As Exception
                End Try
                ' This runs after the reqLIC change and before CheckDBTable, so the check sees
                ' reqID already set to VARCHAR(64).
                Try
                    ' When the table has no reqID column this statement throws. The empty Catch
                    ' lets the method go on to the check, which adds it.
                    Dim query = String.Format("ALTER TABLE {0} MODIFY {1} {2};", tblNinjaLogs, "reqID", "VARCHAR(64)")
                    ' With table T the statement becomes: ALTER TABLE T MODIFY reqID VARCHAR(64).
                    ' It gives no NOT NULL or default. Because MySQL's MODIFY redefines the column
                    ' from scratch, any such attributes reqID had before are dropped.
                    HelpersObnorelPublic.SQL2.ExecuteCommand(query)
                Catch ex As Exception
                End Try
                ' The check runs last, after both direct changes, whether either of them succeeded
                ' or failed.
                HelpersObnorelPublic.SQL2.CheckDBTable(tblNinjaLogs, aList)
            End Sub
#End Region

#Region "message_editor"
            ''' <summary>
            ''' Lists the columns of the message_editor table. Unlike the other lists, it has
            ''' neither a Deleted nor a RoboTimeStamp column and ends with TopMost.
            ''' </summary>
            Private Shared Sub message_editor()
                Dim aList As New ArrayList
                '	GUID, Message, Width, Height, Modal, FadeInMS, FormBorder, Position, TopMost 
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("GUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "", False, "", True, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Message", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "GUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Width", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Single, "Message", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Height", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Single, "Width", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Modal", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "Height", False, "", False, False, ""))
                ' FadeInMS is the only column in this class declared with the Integer field type.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("FadeInMS", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Integer, "Modal", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("FormBorder", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "FadeInMS", False, "", False, False, ""))
                ' Position uses SortKeyIndex, as formType and positioning do in forms.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Position", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.SortKeyIndex, "FormBorder", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("TopMost", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "Position", False, "", False, False, ""))
                ' Passes the list and the resolved ninja_message_editor name to CheckDBTable.
                HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), aList)
            End Sub
#End Region

#Region "messages"
            ''' <summary>
            ''' Lists the columns of the messages table, in the order of the comment below.
            ''' </summary>
            Private Shared Sub messages()
                Dim aList As New ArrayList
                '	GUID, active, messageType, LCID, messageId, messageXML, Deleted
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("GUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "", False, "", True, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("active", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "GUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("messageType", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.SortKeyIndex, "active", False, "", False, False, ""))
                ' LCID uses the Number field type here and in params. In poll_requests the LCID
                ' column uses Type instead.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("LCID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Number, "messageType", False, "", False, False, ""))
                ' messageId is the only BigInt column in this class. Long is a separate field
                ' type, used by FileSize in files.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("messageId", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.BigInt, "LCID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("messageXML", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "messageId", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Deleted", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "messageXML", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.TimeStamp, "Deleted", True, "", False, False, ""))
                ' Passes the list and the resolved ninja_messages name to CheckDBTable.
                HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), aList)
            End Sub

#End Region

#Region "ninja_params"
            ''' <summary>
            ''' Checks the table named by the ninja_params constant. The region is titled
            ''' ninja_params while the method is called params.
            ''' </summary>
            Private Shared Sub params()
                Dim aList As New ArrayList
                '	GUID SchemeGUID	active	paramsType	lcid	messageType	params	Deleted 
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("GUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "", False, "", True, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "GUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("active", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "SchemeGUID", False, "", False, False, ""))
                ' paramsType uses the Type field type, which is used elsewhere only by LCID in
                ' poll_requests.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("paramsType", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Type, "active", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("lcid", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Number, "paramsType", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("messageType", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.SortKeyIndex, "lcid", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("params", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.LineOfText, "messageType", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("Deleted", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Boolean, "params", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.TimeStamp, "Deleted", True, "", False, False, ""))
                ' Passes the list and the resolved ninja_params name to CheckDBTable.
                HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), aList)
            End Sub

#End Region

#Region "poll_requests"
            ''' <summary>
            ''' Checks the poll_requests columns first and then makes sure the primary key covers
            ''' both LICID and SchemeGUID. The key step comes after CheckDBTable, because MySQL can
            ''' only key columns that already exist.
            ''' </summary>
            Private Shared Sub poll_requests()
                ' The name is kept so that CheckDBTable, GetPrimaryKeys and AddPrimaryKeys all
                ' work on the same table.
                Dim tblNinjaPollRequests As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests)
                Dim aList As New ArrayList
                ' This table has no GUID column. LICID comes first, with an empty third argument
                ' and a True sixth argument.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("LICID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.NameOfPerson, "", False, "", True, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("LCID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Type, "LICID", False, "", False, False, ""))
                ' SchemeGUID is the second entry with a True sixth argument. LICID and SchemeGUID
                ' are exactly the two columns the code below requires in the primary key.
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "LCID", False, "", True, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("AccountGUID", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.Guid, "SchemeGUID", False, "", False, False, ""))
                aList.Add(New HelpersObnorelPublic.SQL2.MySQL.CheckDB.TableField("PollDate", HelpersObnorelPublic.SQL2.MySQL.CheckDB.FieldType.DateTime, "AccountGUID", False, "", False, False, ""))
                ' The list has five columns and no RoboTimeStamp or CreatedDate.
                HelpersObnorelPublic.SQL2.CheckDBTable(tblNinjaPollRequests, aList)
                ' Reads the table's current primary-key column names into an ArrayList. Contains
                ' below compares them with LICID and SchemeGUID as case-sensitive strings.
                Dim aPrimaryKeyFields As ArrayList = HelpersObnorelPublic.SQL2.MySQL.CheckDB.GetPrimaryKeys(tblNinjaPollRequests)
                ' Or evaluates both Contains calls. For example, if the key is only LICID, the
                ' second test is True and the key is rebuilt. If the key is LICID and SchemeGUID,
                ' or those two plus another column, both tests are False and nothing changes.
                If Not aPrimaryKeyFields.Contains("LICID") Or Not aPrimaryKeyFields.Contains("SchemeGUID") Then
                    ' Clears the returned list so it can be reused. Any other key columns it held
                    ' are discarded, and the new key is exactly LICID then SchemeGUID.
                    aPrimaryKeyFields.Clear()
                    aPrimaryKeyFields.Add("LICID")
                    aPrimaryKeyFields.Add("SchemeGUID")
                    ' Called only when one of the two columns was missing from the key. Then the
                    ' two-column list is handed to AddPrimaryKeys for this table.
                    HelpersObnorelPublic.SQL2.MySQL.CheckDB.AddPrimaryKeys(tblNinjaPollRequests, aPrimaryKeyFields)
                End If
            End Sub

#End Region
        End Class

    End Class

End Class
End Namespace
