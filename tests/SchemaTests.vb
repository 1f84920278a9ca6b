Imports System.Text
Imports System.Web
Imports AutoprovConsts
Imports HelpersObnorelPublic

''' <summary>
''' Queries.CheckDB on empty databases of each kind: the schema check (J7), the primary server's
''' seeding (J8) and the default rows (J9).
''' </summary>
Public Class SchemaTests

    ''' <summary>
    ''' With no condition the whole table is counted. A table that does not exist makes the query
    ''' throw, which the schema tests rely on.
    ''' </summary>
    Private Shared Function Count(table As dbTables, Optional where As String = "") As Integer
        Return SQL2.SELECT_COUNT_FROM_TABLE(DB.GetTableName(table), where)
    End Function

    ''' <summary>
    ''' Reads one field of the row with the given GUID as a string. The GUID is quoted straight into
    ''' the condition.
    ''' </summary>
    Private Shared Function Value(table As dbTables, field As String, guid As String) As String
        Return CStr(SQL2.SELECT_SCALAR_FROM_TABLE(DB.GetTableName(table), field, "GUID='" & guid & "'", GetType(String)))
    End Function

    ''' <summary>
    ''' Returns one line per column ("table column type nullable"), ordered by table and position.
    ''' Comparing two such snapshots detects any change in a column's type, nullability or order.
    ''' </summary>
    Private Shared Function MySqlColumns() As String()
        Dim sql As New StringBuilder("SELECT TABLE_NAME, COLUMN_NAME, COLUMN_TYPE, IS_NULLABLE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA=DATABASE() ORDER BY TABLE_NAME, ORDINAL_POSITION")
        Return SQL2.GetDataTable(sql).Rows.Cast(Of DataRow).Select(Function(x) String.Join(" ", x.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub CheckDbTables_on_empty_MariaDB_makes_the_listed_tables_with_licensing()
        TestDb.InEmptyDb("mySql", AddressOf CheckMySqlTables)
    End Sub

    Private Shared Sub CheckMySqlTables()
        ' The first flag alone creates the license code tables, but without ShopArticleGUID, and
        ' ninja_keys_request_license is not created at all.
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, True, False)

        ' The full column list in its exact order, which shows the layout CheckDbTables uses for
        ' this table.
        Assert.Equal({"GUID", "SchemeGUID", "PollActionID", "GroupGUID", "AccountGUID", "PollDateLimit", "CreatedDate", "Deleted", "RoboTimeStamp"}, TestDb.Columns(dbTables.ninja_poll_reload))
        Assert.Contains("LicenseCounter", TestDb.Columns(dbTables.ninja_keys_license_codes))
        Assert.DoesNotContain("ShopArticleGUID", TestDb.Columns(dbTables.ninja_keys_license_codes))
        Assert.Equal(0, Count(dbTables.ninja_keys_license_codes_phoneids))
        ' The table is absent, so the count query fails on the server.
        Assert.Throws(Of MySqlConnector.MySqlException)(Function() Count(dbTables.ninja_keys_request_license))
        ' ninja_poll_requests gets a composite primary key of LICID and SchemeGUID.
        Assert.Equal(New ArrayList({"LICID", "SchemeGUID"}), SQL2.MySQL.CheckDB.GetPrimaryKeys(DB.GetTableName(dbTables.ninja_poll_requests)))
        ' A leading zero that survives the round trip shows that Zip is stored as text.
        TestDb.Insert(dbTables.ninja_contacts, "GUID", "c1", "Zip", "01234")
        Assert.Equal("01234", Value(dbTables.ninja_contacts, "Zip", "c1"))
    End Sub

    <Fact>
    Public Sub CheckDbTables_on_MariaDB_follows_the_flags_mends_an_existing_schema_and_changes_nothing_twice()
        TestDb.InEmptyDb("mySql", AddressOf CheckMySqlRerun)
    End Sub

    Private Shared Sub CheckMySqlRerun()
        ' With only the second flag set, the pricing table exists but the license code tables do
        ' not.
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, False, True)
        Assert.Equal(0, Count(dbTables.ninja_keys_license_pricing))
        Assert.Throws(Of MySqlConnector.MySqlException)(Function() Count(dbTables.ninja_keys_license_codes))

        Dim pollRequests As String = DB.GetTableName(dbTables.ninja_poll_requests)
        ' The primary key and columns are damaged on purpose, and a logs row is left with an empty
        ' reqLIC, before rerunning the check.
        SQL2.MySQL.CheckDB.AddPrimaryKeys(pollRequests, New ArrayList({"LICID"}))
        SQL2.ExecuteCommand("ALTER TABLE ninja_params DROP lcid, DROP Deleted")
        SQL2.ExecuteCommand("ALTER TABLE ninja_groups DROP params")
        TestDb.Insert(dbTables.ninja_logs, "GUID", "l1", "reqID", "r1", "reqLIC", "")
        ' The rerun must put the two-column key back, re-add the dropped columns in their declared
        ' positions, and keep the existing logs row.
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, True, True)

        Assert.Equal(New ArrayList({"LICID", "SchemeGUID"}), SQL2.MySQL.CheckDB.GetPrimaryKeys(pollRequests))
        Assert.Equal({"GUID", "SchemeGUID", "active", "paramsType", "lcid", "messageType", "params", "Deleted", "RoboTimeStamp"}, TestDb.Columns(dbTables.ninja_params))
        Assert.Equal({"GUID", "SchemeGUID", "active", "description", "priorPoll", "pollIndex", "params", "Deleted", "RoboTimeStamp"}, TestDb.Columns(dbTables.ninja_groups))
        Assert.Equal("r1", Value(dbTables.ninja_logs, "reqID", "l1"))
        Assert.Contains("ShopArticleGUID", TestDb.Columns(dbTables.ninja_keys_license_codes))
        Dim columns As String() = MySqlColumns()
        ' reqLIC ends up varchar(255) NOT NULL. The row with an empty reqLIC, checked just above,
        ' is still present.
        Assert.Contains("ninja_logs reqLIC varchar(255) NO", columns)

        ' A third run over an already mended schema must leave every column's type, nullability
        ' and order unchanged.
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, True, True)
        Assert.Equal(columns, MySqlColumns())
    End Sub

    <Fact>
    Public Sub CheckDbTables_on_SQLite_and_on_the_OleDB_stand_in_makes_their_tables_twice_over()
        TestDb.InEmptyDb("SQLite", AddressOf CheckSqliteTables)
        TestDb.InEmptyDb("oleDB", AddressOf CheckSqliteTables)
    End Sub

    Private Shared Sub CheckSqliteTables()
        ' Running twice shows that repeating the check on an existing schema neither fails nor
        ' changes these columns.
        For run As Integer = 1 To 2
            Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, True, True)
            Assert.Equal({"GUID", "SchemeGUID", "PollCount", "CreatedDate", "RoboTimeStamp"}, TestDb.Columns(dbTables.ninja_poll_counter))
            Assert.Contains("validUntil", TestDb.Columns(dbTables.ninja_schemes))
            Assert.Contains("UseCryptedParams", TestDb.Columns(dbTables.ninja_configuration))
            ' Creating the schema adds no agent; defaults come only from CheckDefaultAgent.
            Assert.Equal(0, Count(dbTables.ninja_agents))
        Next
        TestDb.Insert(dbTables.ninja_contacts, "GUID", "c1", "Zip", "01234")
        Assert.Equal("01234", Value(dbTables.ninja_contacts, "Zip", "c1"))
        ' The declared type string is upper-cased before the check, so any casing of TEXT passes.
        Assert.Contains("TEXT", CStr(SQL2.GetDataTable(New StringBuilder("SELECT type FROM pragma_table_info('ninja_app_settings') WHERE name='SettingName'")).Rows(0)(0)).ToUpper)
    End Sub

    <Fact>
    Public Sub Primary_server_flags_the_base_configuration_import_and_copies_legacy_credentials()
        TestDb.InEmptyDb("mySql", AddressOf CheckPrimarySeeding)
    End Sub

    Private Shared Sub CheckPrimarySeeding()
        ' The schema is created first as a secondary server, so the primary runs below find
        ' existing tables.
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, True, False)
        Dim appFolder As String = IO.Path.Combine(IO.Path.GetTempPath, "autoprov_test_app") & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(appFolder)
        Dim baseConfig As String = appFolder & "App_Data\base_configuration.bin"
        ' The file is deleted so that one left over from an earlier run cannot turn the import
        ' flag on in the first step.
        IO.File.Delete(baseConfig)
        ' Points the domain's application path and HttpContext at the temp folder, so that
        ' App_Data resolves inside it.
        AppDomain.CurrentDomain.SetData(".appPath", appFolder)
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest("/", appFolder, "licensing", "", New IO.StringWriter))

        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Primary, True, False)
        ' There is no base configuration file yet, so no import is flagged.
        Assert.False(Queries.CheckDB.ImportBaseConfiguration)

        IO.File.WriteAllBytes(baseConfig, {1, 2, 3})
        TestDb.Insert(dbTables.ninja_messages, "GUID", "m1", "Deleted", 0)
        ' The file now exists, but an undeleted ninja_messages row keeps the import flag off.
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Primary, True, False)
        Assert.False(Queries.CheckDB.ImportBaseConfiguration)

        SQL2.ExecuteCommand("DELETE FROM ninja_messages")
        SQL2.ExecuteCommand("ALTER TABLE ninja_accounts ADD DisplayName TEXT, ADD Username TEXT, ADD AuthUsername TEXT, ADD Password TEXT")
        TestDb.Insert(dbTables.ninja_accounts, "GUID", "a1", "DisplayName", "Ann", "Username", "ann", "AuthUsername", "ann1", "Password", "pw")
        ' On a secondary server neither the import flag nor the credential copy happens, even
        ' though the legacy account columns are filled.
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, True, False)
        Assert.False(Queries.CheckDB.ImportBaseConfiguration)
        Assert.Equal(0, Count(dbTables.ninja_account_credentials))

        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Primary, True, False)
        ' Running as primary twice must still leave exactly one credential row, so the copy is not
        ' repeated. The flag is set and the file's bytes are exposed.
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Primary, True, False)
        Assert.True(Queries.CheckDB.ImportBaseConfiguration)
        Assert.Equal({1, 2, 3}, Queries.CheckDB.BaseConfigurationData)
        Dim credentials As DataTable = SQL2.SELECT_FROM_TABLE(DB.GetTableName(dbTables.ninja_account_credentials))
        Assert.Equal(1, credentials.Rows.Count)
        ' The legacy fields of account a1 are copied into its credentials with CredentialsIndex 0.
        Assert.Equal({"a1", "0", "Ann", "ann", "ann1", "pw"}, {"AccountGUID", "CredentialsIndex", "DisplayName", "Username", "AuthUsername", "Password"}.Select(Function(x) credentials.Rows(0)(x).ToString))
    End Sub

    <Fact>
    Public Sub Default_configuration_and_agent_are_added_only_while_no_undeleted_row_exists()
        TestDb.InEmptyDb("mySql", AddressOf CheckDefaults)
    End Sub

    Private Shared Sub CheckDefaults()
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, False, False)
        ' Running both default checks twice still leaves a single configuration row and a single
        ' super-admin agent.
        For run As Integer = 1 To 2
            Queries.CheckDB.CheckDefaultConfig()
            Queries.CheckDB.CheckDefaultAgent()
        Next
        Assert.Equal(1, Count(dbTables.ninja_configuration))
        Assert.Equal(1, Count(dbTables.ninja_agents, "IsSuperAdmin=1 AND Deleted=0"))
        Dim agent As DataRow = SQL2.SELECT_FROM_TABLE(DB.GetTableName(dbTables.ninja_agents)).Rows(0)
        ' The default agent has fixed login values.
        Assert.Equal({"superadmin", "agent-secret"}, {CStr(agent("LoginName")), CStr(agent("LoginPsw"))})

        ' Once every row is marked deleted, the checks add a fresh default again. Only undeleted
        ' rows count as existing, so each table ends up with 2 rows.
        SQL2.ExecuteCommand("UPDATE ninja_configuration SET Deleted=1")
        SQL2.ExecuteCommand("UPDATE ninja_agents SET Deleted=1")
        Queries.CheckDB.CheckDefaultConfig()
        Queries.CheckDB.CheckDefaultAgent()
        Assert.Equal(2, Count(dbTables.ninja_configuration))
        Assert.Equal(2, Count(dbTables.ninja_agents))
    End Sub

End Class
