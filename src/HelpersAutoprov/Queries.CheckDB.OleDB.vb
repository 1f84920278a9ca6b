Imports HelpersObnorelPublic

Namespace HelpersAutoprov
Partial Public Class Queries

  Partial Public Class CheckDB

    Partial Private Class OleDB
      Inherits SQL2.OleDB.CheckDB

      ''' <summary>
      ''' Declares, for each application table in the OleDB database, the columns it is expected to
      ''' have and hands that list to SQL2.CheckDBTable. Each routine builds its own local ArrayList
      ''' of TableField entries, each with a column name, a FieldType and sometimes a default given
      ''' as a string, so the routines share no state. The SQLite class checks a different set of
      ''' tables, and some columns get different types there. For example, ExternGUID is
      ''' FieldType.Guid here but TEXT there, and Bool and Long become NUMERIC.
      ''' </summary>
      Private Shared Sub agents()
        ' The entries are passed on in the order they are added, so their order in the list is the
        ' column order CheckDBTable receives.
        Dim lst As New ArrayList
        ' In every table GUID comes first, with an empty default and the trailing True. No other
        ' column passes that flag, so a new table should follow the same shape.
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        ' Bool defaults are given as the string "0", not as a Boolean, so they follow the same
        ' string rule as every other default here.
        lst.Add(New TableField("Active", FieldType.Bool, "0"))
        lst.Add(New TableField("IsSuperAdmin", FieldType.Bool, "0"))
        ' Rights and Schemes use Memo, the type this file also gives to free-length content such
        ' as Email, pcInfo, content and params.
        lst.Add(New TableField("Rights", FieldType.Memo))
        lst.Add(New TableField("Schemes", FieldType.Memo))
        ' LoginName and LoginPsw are Text with no default, so a row inserted without them gets no
        ' value from this definition.
        lst.Add(New TableField("LoginName", FieldType.Text))
        lst.Add(New TableField("LoginPsw", FieldType.Text))
        ' Salutation is a Bool with default "0", so this definition gives it only a two-valued
        ' column.
        lst.Add(New TableField("Salutation", FieldType.Bool, "0"))
        lst.Add(New TableField("Firstname", FieldType.Varchar))
        lst.Add(New TableField("Lastname", FieldType.Varchar))
        lst.Add(New TableField("Email", FieldType.Memo))
        ' CreatedDate defaults to a value built from New DateTime, which is DateTime.MinValue, so
        ' a row inserted without CreatedDate gets that minimum date, not the time of insertion.
        lst.Add(New TableField("CreatedDate", FieldType.DateTime, Common.OleDbDate(New DateTime, True)))
        lst.Add(New TableField("Deleted", FieldType.Bool, "0"))
        ' RoboTimeStamp is the last column in most tables here and never has a default, unlike
        ' CreatedDate above.
        lst.Add(New TableField("RoboTimeStamp", FieldType.DateTime))
        ' The expected columns are checked against the name DB.GetTableName returns for the
        ' dbTables entry, not a literal table name. Changing that mapping moves the check to a
        ' different table.
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), lst)
      End Sub

      ''' <summary>
      ''' The SchemeGUID and GroupGUID columns hold other rows' GUIDs as Text. Nothing in this list
      ''' ties them to the schemes or groups tables.
      ''' </summary>
      Private Shared Sub accounts()
        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        lst.Add(New TableField("SchemeGUID", FieldType.Text))
        lst.Add(New TableField("GroupGUID", FieldType.Text))
        ' active and description are lower-case here but capitalized in other tables. The names
        ' are passed exactly as written, so changing their case changes the name CheckDBTable is
        ' given.
        lst.Add(New TableField("active", FieldType.Bool, "0"))
        lst.Add(New TableField("description", FieldType.Varchar))
        ' pollIndex is a Long with default "0", defined the same way as pollIndex in groups.
        lst.Add(New TableField("pollIndex", FieldType.Long, "0"))
        ' intUsername and intPassword are Varchar. logs stores reqIntUsername and reqIntPassword
        ' with the same type.
        lst.Add(New TableField("intUsername", FieldType.Varchar))
        lst.Add(New TableField("intPassword", FieldType.Varchar))
        lst.Add(New TableField("pcInfo", FieldType.Memo))
        lst.Add(New TableField("CostUnit", FieldType.Memo))
        lst.Add(New TableField("Deleted", FieldType.Bool, "0"))
        lst.Add(New TableField("RoboTimeStamp", FieldType.DateTime))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), lst)
      End Sub

      ''' <summary>
      ''' Each credentials row refers to an account through the AccountGUID text. This table has no
      ''' Deleted column, unlike accounts.
      ''' </summary>
      Private Shared Sub account_credentials()
        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        lst.Add(New TableField("AccountGUID", FieldType.Text))
        ' CredentialsIndex defaults to "0", so a row added without an index starts at zero.
        lst.Add(New TableField("CredentialsIndex", FieldType.Long, "0"))
        lst.Add(New TableField("DisplayName", FieldType.Varchar))
        lst.Add(New TableField("Username", FieldType.Varchar))
        lst.Add(New TableField("AuthUsername", FieldType.Varchar))
        lst.Add(New TableField("Password", FieldType.Varchar))
        lst.Add(New TableField("RoboTimeStamp", FieldType.DateTime))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), lst)
      End Sub

      ''' <summary>
      ''' Unlike most tables, autobackup has no RoboTimeStamp and no Deleted column. Code that
      ''' relies on either cannot be used on this table unchanged.
      ''' </summary>
      Private Shared Sub autobackup()
        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        ' The four count columns are Long with no default, so a row written without them gets no
        ' value from this definition.
        lst.Add(New TableField("DataLength", FieldType.Long))
        lst.Add(New TableField("CntTables", FieldType.Long))
        lst.Add(New TableField("CntRows", FieldType.Long))
        lst.Add(New TableField("CntErrors", FieldType.Long))
        lst.Add(New TableField("CreatedDate", FieldType.DateTime, Common.OleDbDate(New DateTime, True)))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), lst)
      End Sub

      ''' <summary>
      ''' The column names and their order match the SQLite contact_groups routine. Only the types
      ''' differ.
      ''' </summary>
      Private Shared Sub contact_groups()

        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        ' ExternGUID is typed Guid, while GUID itself is Text, so the two identifiers are not
        ' stored alike.
        lst.Add(New TableField("ExternGUID", FieldType.Guid))
        lst.Add(New TableField("SchemeGUID", FieldType.Text))
        ' No default is passed for these Bool columns, while most other tables pass "0". A row
        ' inserted without them gets no value from this definition.
        lst.Add(New TableField("Persistent", FieldType.Bool))
        lst.Add(New TableField("ReadOnly", FieldType.Bool))
        lst.Add(New TableField("Expanded", FieldType.Bool))
        lst.Add(New TableField("Designation", FieldType.Varchar))
        ' CreatedDate has no default here. agents, autobackup, files and logs all pass the
        ' DateTime.MinValue-based default instead.
        lst.Add(New TableField("CreatedDate", FieldType.DateTime))
        lst.Add(New TableField("RoboTimeStamp", FieldType.DateTime))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), lst)
      End Sub

      ''' <summary>
      ''' With 27 columns, this is the widest table in this class. Persistent and ReadOnly are
      ''' defined the same way as in contact_groups.
      ''' </summary>
      Private Shared Sub contacts()

        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        lst.Add(New TableField("ExternGUID", FieldType.Guid))
        lst.Add(New TableField("SchemeGUID", FieldType.Text))
        lst.Add(New TableField("GroupGUID", FieldType.Text))
        lst.Add(New TableField("Persistent", FieldType.Bool))
        lst.Add(New TableField("ReadOnly", FieldType.Bool))
        lst.Add(New TableField("Firstname", FieldType.Varchar))
        lst.Add(New TableField("Lastname", FieldType.Varchar))
        lst.Add(New TableField("Company", FieldType.Memo))
        lst.Add(New TableField("Position", FieldType.Varchar))
        lst.Add(New TableField("Email", FieldType.Memo))
        lst.Add(New TableField("WebSite", FieldType.Memo))
        lst.Add(New TableField("Street", FieldType.Varchar))
        ' Zip is text, so a code keeps its leading zeros and letters.
        lst.Add(New TableField("Zip", FieldType.Varchar))
        lst.Add(New TableField("City", FieldType.Varchar))
        lst.Add(New TableField("Country", FieldType.Varchar))
        ' SDI is a Single with no default. The SQLite version declares it NUMERIC.
        lst.Add(New TableField("SDI", FieldType.Single))
        lst.Add(New TableField("Phone1", FieldType.Varchar))
        lst.Add(New TableField("Phone2", FieldType.Varchar))
        lst.Add(New TableField("Phone3", FieldType.Varchar))
        lst.Add(New TableField("Phone4", FieldType.Varchar))
        lst.Add(New TableField("Entity", FieldType.Varchar))
        ' AccountSlot is a Long without the "0" default that pollIndex and formType get, so a
        ' contact inserted without it has no slot value from this definition.
        lst.Add(New TableField("AccountSlot", FieldType.Long))
        lst.Add(New TableField("IsPresenceRelevant", FieldType.Bool))
        lst.Add(New TableField("Remark", FieldType.Memo))
        lst.Add(New TableField("CreatedDate", FieldType.DateTime))
        lst.Add(New TableField("RoboTimeStamp", FieldType.DateTime))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), lst)
      End Sub

      ''' <summary>
      ''' files has no Deleted column, unlike forms and groups. The SQLite files routine uses the
      ''' same column names in the same order.
      ''' </summary>
      Private Shared Sub files()
        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))

        lst.Add(New TableField("SchemeGUID", FieldType.Text))
        lst.Add(New TableField("FileName", FieldType.Varchar))
        ' FileSize is a Double with default "0", and FileBytes uses the Image type to hold the
        ' file content itself.
        lst.Add(New TableField("FileSize", FieldType.Double, "0"))
        lst.Add(New TableField("FileBytes", FieldType.Image))
        lst.Add(New TableField("CreatedDate", FieldType.DateTime, Common.OleDbDate(New DateTime, True)))
        lst.Add(New TableField("RoboTimeStamp", FieldType.DateTime))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), lst)
      End Sub

      ''' <summary>
      ''' In forms, every Bool and Long column carries "0" as its default. Only description, content
      ''' and RoboTimeStamp are left without one.
      ''' </summary>
      Private Shared Sub forms()

        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        lst.Add(New TableField("isActive", FieldType.Bool, "0"))
        lst.Add(New TableField("formType", FieldType.Long, "0"))
        lst.Add(New TableField("description", FieldType.Varchar))
        lst.Add(New TableField("content", FieldType.Memo))
        lst.Add(New TableField("width", FieldType.Long, "0"))
        lst.Add(New TableField("height", FieldType.Long, "0"))
        lst.Add(New TableField("positioning", FieldType.Long, "0"))
        lst.Add(New TableField("Deleted", FieldType.Bool, "0"))
        lst.Add(New TableField("RoboTimeStamp", FieldType.DateTime))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), lst)
      End Sub


      ''' <summary>
      ''' groups uses the same active, description and pollIndex definitions as accounts, and adds
      ''' priorPoll and params.
      ''' </summary>
      Private Shared Sub groups()

        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        lst.Add(New TableField("SchemeGUID", FieldType.Text))
        lst.Add(New TableField("active", FieldType.Bool, "0"))
        lst.Add(New TableField("description", FieldType.Varchar))
        ' priorPoll is a Bool with default "0", like the other flags in this table.
        lst.Add(New TableField("priorPoll", FieldType.Bool, "0"))
        lst.Add(New TableField("pollIndex", FieldType.Long, "0"))
        lst.Add(New TableField("params", FieldType.Memo))

        lst.Add(New TableField("Deleted", FieldType.Bool, "0"))
        lst.Add(New TableField("RoboTimeStamp", FieldType.DateTime))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), lst)
      End Sub

      ''' <summary>
      ''' logs has 21 columns, and every one is written out separately. The request values are
      ''' spread over Text and Varchar columns.
      ''' </summary>
      Private Shared Sub logs()

        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        lst.Add(New TableField("schemeGUID", FieldType.Text))
        lst.Add(New TableField("accountGUID", FieldType.Text))
        ' reqID through LocalIP are Text, while the reqDisplayName through reqIntPassword columns
        ' are Varchar. The SQLite version makes all of them TEXT.
        lst.Add(New TableField("reqID", FieldType.Text))
        lst.Add(New TableField("reqLIC", FieldType.Text))
        lst.Add(New TableField("reqLCID", FieldType.Text))
        lst.Add(New TableField("LicenseKey", FieldType.Text))
        lst.Add(New TableField("VersionID", FieldType.Text))
        lst.Add(New TableField("windowsUser", FieldType.Text))
        lst.Add(New TableField("LocalIP", FieldType.Text))
        lst.Add(New TableField("reqDisplayName", FieldType.Varchar))
        lst.Add(New TableField("reqUsername", FieldType.Varchar))
        lst.Add(New TableField("reqAuthUsername", FieldType.Varchar))
        lst.Add(New TableField("reqPassword", FieldType.Varchar))
        lst.Add(New TableField("reqIntUsername", FieldType.Varchar))
        lst.Add(New TableField("reqIntPassword", FieldType.Varchar))
        ' errorIndex is the only numeric column in logs, and its default is "0".
        lst.Add(New TableField("errorIndex", FieldType.Long, "0"))
        lst.Add(New TableField("responseParams", FieldType.Memo))
        lst.Add(New TableField("CreatedDate", FieldType.DateTime, Common.OleDbDate(New DateTime, True)))
        lst.Add(New TableField("Deleted", FieldType.Bool, "0"))
        lst.Add(New TableField("RoboTimeStamp", FieldType.DateTime))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_logs), lst)
      End Sub

      ''' <summary>
      ''' message_editor has the same column names and order as the SQLite version, which stores
      ''' Single and Bool as NUMERIC.
      ''' </summary>
      Private Shared Sub message_editor()

        ' message_editor also has no RoboTimeStamp and no Deleted column. Its remaining Single and
        ' Bool columns all carry explicit defaults.
        Dim lst As New ArrayList
        lst.Add(New TableField("GUID", FieldType.Text, "", True))
        lst.Add(New TableField("Message", FieldType.Memo))
        ' Every default in this file is passed as a string, so it must be a literal the column
        ' type accepts. Here "300" and "200" are given for Single columns.
        lst.Add(New TableField("Width", FieldType.Single, "300"))
        lst.Add(New TableField("Height", FieldType.Single, "200"))
        lst.Add(New TableField("Modal", FieldType.Bool, "0"))
        lst.Add(New TableField("FadeInMS", FieldType.Single, "0"))
        lst.Add(New TableField("FormBorder", FieldType.Bool, "0"))
        ' Position is a Single here, while contacts defines a Varchar column with the same name.
        ' The type depends on the table.
        lst.Add(New TableField("Position", FieldType.Single, "0"))
        lst.Add(New TableField("TopMost", FieldType.Bool, "0"))
        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), lst)
      End Sub

    End Class

  End Class
End Class
End Namespace
