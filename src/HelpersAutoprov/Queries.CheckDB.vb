' Checks the database tables and seeds default data. CheckDbTables chooses the backend from
' SQL2.GetDbType and runs that backend's table checks. On a Primary server it then looks for an
' empty base setup and copies login fields from accounts that lack a credentials row.
' CheckBasicConfiguration leaves its result in the shared pImportBaseConfiguration and
' pBaseConfigurationData fields, read through the two read-only properties. Those properties
' therefore reflect a file only after CheckDbTables has run on a Primary server while the three
' base tables were empty. CheckDefaultConfig and CheckDefaultAgent are separate public entry
' points that each insert one default row when no live row exists. The nested MySQL class holds
' the core column layouts and runs every table check in a fixed sequence.
Imports System.Data
Imports System.Web
Imports HelpersObnorelPublic

Namespace HelpersAutoprov
Partial Public Class Queries

    Partial Public Class CheckDB

        ''' <summary>
        ''' Set to True by CheckBasicConfiguration when base_configuration.bin was read with data.
        ''' That method only ever sets it, never clears it, so it stays True for later calls in the
        ''' same process.
        ''' </summary>
        Private Shared pImportBaseConfiguration As Boolean
        ''' <summary>
        ''' Raw bytes of base_configuration.bin, assigned together with pImportBaseConfiguration. It
        ''' stays Nothing until then.
        ''' </summary>
        Private Shared pBaseConfigurationData() As Byte
        Public Shared ReadOnly Property ImportBaseConfiguration As Boolean
            Get
                Return pImportBaseConfiguration
            End Get
        End Property

        Public Shared ReadOnly Property BaseConfigurationData() As Byte()
            Get
                Return pBaseConfigurationData
            End Get
        End Property

        ''' <summary>
        ''' Always returns True, whatever the table checks or UpdateAccountCredentials do. The
        ''' return value of UpdateAccountCredentials is not used. The two licensing flags reach only
        ''' the MySQL branch.
        ''' </summary>
        Shared Function CheckDbTables(serverType As XLicense.Enums.ServerType, licensingEnabled As Boolean, licensingUseInternRequest As Boolean) As Boolean
            ' Only the MySQL backend receives the licensing flags, so the license tables are
            ' checked only there. A db type that matches no case skips all table checks but still
            ' runs the Primary steps below.
            Select Case HelpersObnorelPublic.SQL2.GetDbType
                Case HelpersObnorelPublic.SQL2.dbTypes.mySql
                    MySQL.CheckDB(licensingEnabled, licensingUseInternRequest)
                Case HelpersObnorelPublic.SQL2.dbTypes.oleDB
                    OleDB.CheckDB()
                Case HelpersObnorelPublic.SQL2.dbTypes.SQLite
                    SQLite.CheckDB()
            End Select

            ' Seeding and credential copying run only on a Primary server, and only after the
            ' table checks above. On MySQL, those checks cover the accounts, credentials and
            ' schemes tables that these steps read.
            If serverType = XLicense.Enums.ServerType.Primary Then
                Call CheckBasicConfiguration()
                Call UpdateAccountCredentials()
            End If

            Return True
        End Function

        ''' <summary>
        ''' Offers a base configuration import only when the schemes, params and messages tables are
        ''' all empty, judged by their summed row counts. For example, counts 0, 0, 0 give cnt 0 and
        ''' the file is read; counts 4, 0, 0 give 4 and nothing changes.
        ''' </summary>
        Private Shared Sub CheckBasicConfiguration()

            Dim dbTablesArr = {AutoprovConsts.dbTables.ninja_schemes, AutoprovConsts.dbTables.ninja_params, AutoprovConsts.dbTables.ninja_messages}
            Dim cnt As Integer = 0

            For Each dbTable In dbTablesArr
                ' No filter is passed here, unlike the Deleted=0 filter in CheckDefaultConfig and
                ' CheckDefaultAgent.
                cnt += SQL2.SELECT_COUNT_FROM_TABLE(DB.GetTableName(dbTable))
            Next

            If cnt = 0 Then
                ' Needs a current HTTP request, because HttpContext.Current is dereferenced to get
                ' the application's physical folder. The file is read from
                ' App_Data\base_configuration.bin below that folder.
                Dim baseConfigPath As String = String.Format("{0}App_Data\base_configuration.bin", HttpContext.Current.Request.PhysicalApplicationPath)

                Dim baseData() As Byte = InOut.FileToByteArray("", baseConfigPath)
                ' A Nothing result and a zero-length array both leave the shared fields untouched,
                ' so the import flag stays as it was.
                If Not baseData Is Nothing Then
                    If baseData.Length > 0 Then
                        pImportBaseConfiguration = True
                        pBaseConfigurationData = baseData
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Gives each account that has no credentials row a new one, copying its login fields at
        ''' credential index 0. It returns False when no account qualifies; otherwise it returns
        ''' whatever SaveMultiRows returns.
        ''' </summary>
        Private Shared Function UpdateAccountCredentials() As Boolean
            Dim ret As Boolean = False

            Dim accountTable As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
            Dim accountCredentialsTable As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)

            ' Both tables are loaded whole, and the lookup below runs in memory against
            ' accountCredentialsDT.
            Dim accountDT As DataTable = SQL2.SELECT_FROM_TABLE(accountTable)
            Dim accountCredentialsDT As DataTable = SQL2.SELECT_FROM_TABLE(accountCredentialsTable)
            Dim accountCredentials As New List(Of List(Of SQL2.FieldValue))
            For Each dr As DataRow In accountDT.Rows
                ' Matches on the account GUID through a DataTable.Select filter. An account with
                ' any credentials row, at any index, is skipped, so running this again adds
                ' nothing for accounts already handled. For example, accounts A and B with only A
                ' in the credentials table yield one new row, for B.
                Dim isNewAccount As Boolean = accountCredentialsDT.Select(String.Format("AccountGUID='{0}'", dr("GUID"))).Length = 0
                If isNewAccount Then
                    ' All four source columns must exist on the accounts table. The accounts()
                    ' layout below declares none of them, so rows are copied only when the live
                    ' table carries these columns beyond that layout. Otherwise nothing is
                    ' collected and the method returns False.
                    If accountDT.Columns.Contains("DisplayName") And accountDT.Columns.Contains("Username") And accountDT.Columns.Contains("AuthUsername") And accountDT.Columns.Contains("Password") Then
                        Dim credential As New List(Of SQL2.FieldValue)
                        credential.Add(New SQL2.FieldValue("AccountGUID", dr("GUID")))
                        ' Every copied row gets index 0.
                        credential.Add(New SQL2.FieldValue("CredentialsIndex", 0))
                        credential.Add(New SQL2.FieldValue("DisplayName", dr("DisplayName")))
                        credential.Add(New SQL2.FieldValue("Username", dr("Username")))
                        credential.Add(New SQL2.FieldValue("AuthUsername", dr("AuthUsername")))
                        credential.Add(New SQL2.FieldValue("Password", dr("Password")))
                        accountCredentials.Add(credential)
                    End If
                End If
            Next

            If accountCredentials.Count > 0 Then
                ' All collected rows go to the credentials table in a single SaveMultiRows call
                ' keyed on the GUID column. The built rows themselves set no GUID value.
                ret = SQL2.SaveMultiRows(accountCredentialsTable, accountCredentials, "GUID", GetType(String), 0)
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Inserts one default configuration row with a fresh GUID, but only when the configuration
        ''' table has no row with Deleted=0. When one live row exists, the method does nothing. The
        ''' columns written here are those declared in the MySQL configuration() layout.
        ''' </summary>
        Public Shared Sub CheckDefaultConfig()
            Dim t As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration)
            If SQL2.SELECT_COUNT_FROM_TABLE(t, "Deleted=0") = 0 Then
                Dim fields As New ArrayList
                Dim guid As String = Common.NewGUID(32)

                fields.Add(New SQL2.FieldValue("GUID", guid))
                fields.Add(New SQL2.FieldValue("active", 1))
                ' The template path, content type, file name and UseCryptedParams value are fixed
                ' literals, so changing a default means editing them here.
                fields.Add(New SQL2.FieldValue("AprTemplatePath", "c:\xwcg\xwcg_template.apr"))
                fields.Add(New SQL2.FieldValue("DownloadContentType", "application/apr"))
                fields.Add(New SQL2.FieldValue("DownloadFileName", "key.apr"))
                fields.Add(New SQL2.FieldValue("UseCryptedParams", 1))

                ' The same GUID is both stored in the row and passed to SaveRow as the key value.
                SQL2.SaveRow(t, fields, "GUID", guid)
            End If
        End Sub

        ''' <summary>
        ''' An agent with IsSuperAdmin set is seeded only when no agent has Deleted=0. Soft-deleting
        ''' every agent causes a new one to be seeded on the next call. Its login name and password
        ''' are the settings DefaultAgentLoginName and DefaultAgentLoginPsw.
        ''' </summary>
        Public Shared Sub CheckDefaultAgent()
            Dim t As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_agents)

            If SQL2.SELECT_COUNT_FROM_TABLE(t, "Deleted=0") = 0 Then
                Dim fields As New ArrayList
                Dim guid As String = Common.NewGUID(32)

                fields.Add(New SQL2.FieldValue("GUID", guid))
                fields.Add(New SQL2.FieldValue("active", 1))
                fields.Add(New SQL2.FieldValue("isSuperAdmin", 1))
                fields.Add(New SQL2.FieldValue("Rights", ""))
                fields.Add(New SQL2.FieldValue("Schemes", ""))
                ' AppSettings returns Nothing for a missing key, and that Nothing is the value the
                ' FieldValue carries.
                fields.Add(New SQL2.FieldValue("LoginName", System.Configuration.ConfigurationManager.AppSettings("DefaultAgentLoginName")))
                fields.Add(New SQL2.FieldValue("LoginPsw", System.Configuration.ConfigurationManager.AppSettings("DefaultAgentLoginPsw")))
                fields.Add(New SQL2.FieldValue("Salutation", 0))
                fields.Add(New SQL2.FieldValue("Firstname", "Super"))
                fields.Add(New SQL2.FieldValue("Lastname", "Admin"))
                fields.Add(New SQL2.FieldValue("Email", "superadmin@mydomain.com"))
                ' Writing Deleted=0 makes the new agent count in the check above, so later calls
                ' do not seed a second agent.
                fields.Add(New SQL2.FieldValue("Deleted", 0))

                SQL2.SaveRow(t, fields, "GUID", guid)
            End If
        End Sub

        Partial Private Class MySQL
            Inherits SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Checks the core tables unconditionally, then the license tables only when
            ''' licensingEnabled is set. The intern-request tables depend on
            ''' licensingUseInternRequest alone, so that flag adds them even when licensingEnabled
            ''' is False. Its effect on the ninja_keys_license_codes columns, by contrast, also
            ''' needs licensingEnabled.
            ''' </summary>
            Friend Shared Sub CheckDB(licensingEnabled As Boolean, licensingUseInternRequest As Boolean)
                agents()
                accounts()
                account_credentials()
                app_settings()
                autobackup()
                configuration()
                contact_groups()
                contacts()
                files()
                forms()
                groups()
                logs()
                message_editor()
                messages()
                params()
                poll_requests()
                poll_messages()
                poll_reload()
                poll_counter()
                poll_incoming()
                schemes()
                db_logs()

                ' ninja_keys_license_codes receives licensingUseInternRequest and inserts its four
                ' extra shop and customer columns when the flag is set.
                If licensingEnabled Then
                    ninja_keys_license_codes(licensingUseInternRequest)
                    ninja_keys_license_codes_phoneids()
                    ninja_keys_license_codes_phoneids_deletes()
                    ninja_keys_license_codes_params()
                    ninja_keys_license_codes_logs()
                    ninja_keys_license_error_logs()
                End If

                If licensingUseInternRequest Then
                    ninja_keys_request_customers()
                    ninja_keys_request_license()
                    ninja_keys_request_license_history()
                    ninja_keys_request_license_calculation()
                    ninja_keys_request_license_calculation_updates()
                    ninja_keys_request_license_calculation_cancellations()
                    ninja_keys_request_license_calculation_hardcopy()
                    ninja_keys_license_pricing()
                End If

            End Sub

            ''' <summary>
            ''' The columns match what CheckDefaultConfig writes. Like the other layouts in this
            ''' class, it uses the SQL2.MySQL.CheckDB.FieldType names and leaves optional TableField
            ''' arguments out.
            ''' </summary>
            Private Shared Sub configuration()
                Dim tFields As New ArrayList
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "", , , True))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Active", SQL2.MySQL.CheckDB.FieldType.mBoolean, "GUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("AprTemplatePath", SQL2.MySQL.CheckDB.FieldType.mvarChar, "Active", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("DownloadContentType", SQL2.MySQL.CheckDB.FieldType.mvarChar, "AprTemplatePath", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("DownloadFileName", SQL2.MySQL.CheckDB.FieldType.mvarChar, "DownloadContentType", , , False))
                ' UseCryptedParams is declared mvarChar, while CheckDefaultConfig writes the
                ' integer 1 into it.
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("UseCryptedParams", SQL2.MySQL.CheckDB.FieldType.mvarChar, "DownloadFileName", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted", SQL2.MySQL.CheckDB.FieldType.mBoolean, "UseCryptedParams", , , False))
                ' RoboTimeStamp passes True as the fourth argument, the same as in agents,
                ' accounts and contact_groups.
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldType.mTimeStamp, "Deleted", True, , False))
                Call SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), tFields)
            End Sub

            ''' <summary>
            ''' The only layout here without a GUID column. SettingType carries the True sixth
            ''' argument, the role GUID plays in the other tables, and passes 0 as its fifth
            ''' argument.
            ''' </summary>
            Private Shared Sub app_settings()
                Dim tFields As New ArrayList
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingType", SQL2.MySQL.CheckDB.FieldType.mInt32, "", , 0, True))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingName", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "SettingType", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingValue", SQL2.MySQL.CheckDB.FieldType.mvarChar, "SettingName", , , False))
                ' SettingData is an mBlob and passes True as its fourth argument, which only
                ' RoboTimeStamp columns do in the other layouts.
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingData", SQL2.MySQL.CheckDB.FieldType.mBlob, "SettingValue", True, , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldType.mTimeStamp, "SettingData", , , False))
                Call SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), tFields)
            End Sub

            ''' <summary>
            ''' Layout read by CheckDefaultAgent, which counts rows with Deleted=0. It seeds every
            ''' column listed here except CreatedDate and RoboTimeStamp.
            ''' </summary>
            Private Shared Sub agents()
                Dim tFields As New ArrayList
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "", , , True))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Active", SQL2.MySQL.CheckDB.FieldType.mBoolean, "GUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("IsSuperAdmin", SQL2.MySQL.CheckDB.FieldType.mBoolean, "Active", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Rights", SQL2.MySQL.CheckDB.FieldType.mvarChar, "IsSuperAdmin", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Schemes", SQL2.MySQL.CheckDB.FieldType.mvarChar, "Rights", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("LoginName", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "Schemes", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("LoginPsw", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "LoginName", , , False))
                ' Salutation is an mBoolean, and CheckDefaultAgent seeds it with 0.
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Salutation", SQL2.MySQL.CheckDB.FieldType.mBoolean, "LoginPsw", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Firstname", SQL2.MySQL.CheckDB.FieldType.mText, "Salutation", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Lastname", SQL2.MySQL.CheckDB.FieldType.mText, "Firstname", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Email", SQL2.MySQL.CheckDB.FieldType.mvarChar, "Lastname", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate", SQL2.MySQL.CheckDB.FieldType.mDateTime, "Email", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted", SQL2.MySQL.CheckDB.FieldType.mBoolean, "CreatedDate", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldType.mTimeStamp, "Deleted", True, , False))
                Call SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), tFields)
            End Sub

            ''' <summary>
            ''' Each account links to an agent, a scheme and a group, and holds internal login text
            ''' and cost data. The DisplayName, Username, AuthUsername and Password columns that
            ''' UpdateAccountCredentials copies are not in this list.
            ''' </summary>
            Private Shared Sub accounts()
                Dim tFields As New ArrayList
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "", , , True))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CRMAgentGUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "GUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "CRMAgentGUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("GroupGUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "SchemeGUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("active", SQL2.MySQL.CheckDB.FieldType.mBoolean, "GroupGUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("description", SQL2.MySQL.CheckDB.FieldType.mText, "active", , , False))
                ' pollIndex is an mtinyInt, matching the tiny-integer pollIndex in the schemes
                ' layout.
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("pollIndex", SQL2.MySQL.CheckDB.FieldType.mtinyInt, "description", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("intUsername", SQL2.MySQL.CheckDB.FieldType.mText, "AccountCredetialsGUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("intPassword", SQL2.MySQL.CheckDB.FieldType.mText, "intUsername", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("pcInfo", SQL2.MySQL.CheckDB.FieldType.mvarChar, "intPassword", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CostUnit", SQL2.MySQL.CheckDB.FieldType.mvarChar, "intPassword", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CRMSecurityToken", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "CostUnit", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted", SQL2.MySQL.CheckDB.FieldType.mBoolean, "CRMSecurityToken", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldType.mTimeStamp, "Deleted", True, , False))
                Call SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), tFields)
            End Sub

            ''' <summary>
            ''' Target table of UpdateAccountCredentials, which fills AccountGUID, CredentialsIndex
            ''' and the four login columns declared here.
            ''' </summary>
            Private Shared Sub account_credentials()
                Dim tFields As New ArrayList
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "", , , True))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("AccountGUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "GUID", , , False))
                ' CredentialsIndex is an mtinyInt, and UpdateAccountCredentials writes 0 into it.
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CredentialsIndex", SQL2.MySQL.CheckDB.FieldType.mtinyInt, "AccountGUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("DisplayName", SQL2.MySQL.CheckDB.FieldType.mText, "CredentialsIndex", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Username", SQL2.MySQL.CheckDB.FieldType.mText, "DisplayName", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("AuthUsername", SQL2.MySQL.CheckDB.FieldType.mText, "Username", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Password", SQL2.MySQL.CheckDB.FieldType.mText, "AuthUsername", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldType.mTimeStamp, "Deleted", , , False))
                Call SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), tFields)
            End Sub

            ''' <summary>
            ''' One summary row per backup, with its data length, table count, row count and error
            ''' count. The counts are mInt64 except CntTables, which is mInt32. The table has no
            ''' Deleted or RoboTimeStamp column.
            ''' </summary>
            Private Shared Sub autobackup()
                Dim tFields As New ArrayList
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "", , , True))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("DataLength", SQL2.MySQL.CheckDB.FieldType.mInt64, "GUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CntTables", SQL2.MySQL.CheckDB.FieldType.mInt32, "DataLength", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CntRows", SQL2.MySQL.CheckDB.FieldType.mInt64, "CntTables", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CntErrors", SQL2.MySQL.CheckDB.FieldType.mInt64, "CntRows", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate", SQL2.MySQL.CheckDB.FieldType.mDateTime, "CntErrors", , , False))
                Call SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), tFields)
            End Sub

            ''' <summary>
            ''' Contact groups belong to a scheme and carry Persistent, ReadOnly and Expanded flags
            ''' with a Designation text.
            ''' </summary>
            Private Shared Sub contact_groups()
                Dim tFields As New ArrayList
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "", , , True))
                ' ExternGUID uses mvarChar64, where every other GUID-named column in this class
                ' uses mvarChar32.
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("ExternGUID", SQL2.MySQL.CheckDB.FieldType.mvarChar64, "GUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID", SQL2.MySQL.CheckDB.FieldType.mvarChar32, "ExternGUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Persistent", SQL2.MySQL.CheckDB.FieldType.mBoolean, "SchemeGUID", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("ReadOnly", SQL2.MySQL.CheckDB.FieldType.mBoolean, "Persistent", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Expanded", SQL2.MySQL.CheckDB.FieldType.mBoolean, "ReadOnly", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("Designation", SQL2.MySQL.CheckDB.FieldType.mText, "Expanded", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate", SQL2.MySQL.CheckDB.FieldType.mDateTime, "Designation", , , False))
                tFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldType.mTimeStamp, "CreatedDate", True, , False))
                Call SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), tFields)
            End Sub
        End Class
    End Class
End Class
End Namespace
