' Declares the expected column layouts of license-request, licensing, parameter and error-log
' tables for a MySQL backend, and of configuration and settings tables for an OleDB backend. Each
' private shared routine builds an ArrayList of TableField descriptors in column order, looks up
' the physical table name with DB.GetTableName from an AutoprovConsts.dbTables member, and passes
' both to the inherited CheckDBTable. The two nested classes inherit from separate MySQL and OleDB
' CheckDB bases, so one call pattern serves two providers with different column types;
' RoboTimeStamp, for example, is a timestamp in MySQL and text in OleDB. OleDB.CheckDB is the
' Friend entry point that runs its table routines one after another. The MySQL routines are
' Private, so they can be called only from inside the MySQL class.
Imports HelpersObnorelPublic.SQL2

Namespace HelpersAutoprov
Partial Public Class Queries
    Partial Public Class CheckDB

#Region "MySQL"

        Partial Private Class MySQL
            Inherits HelpersObnorelPublic.SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Describes the deletions table for phone-ID license codes. In the three middle
            ''' columns, the third constructor argument names the column added just before it:
            ''' PhoneIdGUID gives GUID, LicenseKey gives PhoneIdGUID, and PhoneId gives LicenseKey.
            ''' Keep that chain consistent if a column is inserted or renamed.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_phoneids_deletes()
                Dim fields As New ArrayList()
                ' Every MySQL table in this class starts with this same GUID descriptor (empty
                ' string, False, empty string, True). Copy it unchanged when adding a table so
                ' each GUID column is checked with identical settings.
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("PhoneIdGUID", FieldType.gt_GUID, "GUID"))
                fields.Add(New TableField("LicenseKey", FieldType.gt_String, "PhoneIdGUID"))
                fields.Add(New TableField("PhoneId", FieldType.gt_NormString, "LicenseKey"))
                fields.Add(New TableField("DeletedDate", FieldType.gt_DateTime))
                ' Unlike every other MySQL table in this class, this RoboTimeStamp omits the
                ' fourth argument True, so it is checked with TableField's default for that
                ' position.
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp))
                ' The name comes from the enum lookup rather than a literal. CheckDBTable receives
                ' the complete field list only after all columns have been added.
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids_deletes), fields)
            End Sub

            ''' <summary>
            ''' Describes the table under the ninja_xwcg_params member. The routine name drops the
            ''' prefix that the enum member carries, so search by the enum name when tracing where
            ''' this table is used.
            ''' </summary>
            Private Shared Sub xwcg_params()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("Sequence", FieldType.gt_MediumString))
                fields.Add(New TableField("CreatedDate", FieldType.gt_DateTime))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_xwcg_params), fields)
            End Sub

            ''' <summary>
            ''' Several columns here pass explicit False flags: paramsGUID and moduleName set the
            ''' sixth argument to False, and LICID sets the fourth to False. Skipped positions
            ''' between commas fall back to TableField's optional-parameter defaults.
            ''' </summary>
            Private Shared Sub xwcg_modules()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("paramsGUID", FieldType.gt_GUID, , , , False))
                fields.Add(New TableField("LICID", FieldType.gt_LongString, , False))
                fields.Add(New TableField("moduleId", FieldType.gt_Number, , False))
                fields.Add(New TableField("moduleName", FieldType.gt_NormString, , , , False))
                fields.Add(New TableField("CreatedDate", FieldType.gt_DateTime))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_xwcg_modules), fields)
            End Sub

            ''' <summary>
            ''' Customer records hold an IsActive Boolean and a medium-string Company. IsActive
            ''' passes no third argument, whereas the OleDB Boolean columns below pass "0".
            ''' </summary>
            Private Shared Sub ninja_keys_request_customers()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("IsActive", FieldType.gt_Boolean))
                fields.Add(New TableField("Company", FieldType.gt_MediumString))
                fields.Add(New TableField("CreatedDate", FieldType.gt_DateTime))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_customers), fields)
            End Sub

            ''' <summary>
            ''' InvoiceNumber, CustomerNumber, LicenseKey and Salt are all declared gt_GUID, the
            ''' same type as the row's own GUID. Values stored in them must therefore fit whatever
            ''' that type maps to in MySQL.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType.gt_GUID))
                fields.Add(New TableField("SchemeGUID", FieldType.gt_GUID))
                fields.Add(New TableField("Salt", FieldType.gt_GUID))
                fields.Add(New TableField("BrandID", FieldType.gt_Number))
                fields.Add(New TableField("InvoiceNumber", FieldType.gt_GUID))
                fields.Add(New TableField("CustomerNumber", FieldType.gt_GUID))
                fields.Add(New TableField("Quantity", FieldType.gt_Number))
                fields.Add(New TableField("LicenseKey", FieldType.gt_GUID))
                fields.Add(New TableField("CreatedDate", FieldType.gt_DateTime))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license), fields)
            End Sub

            ''' <summary>
            ''' Carries the request table's customer, scheme, invoice, customer-number, quantity and
            ''' key columns, but replaces Salt and BrandID with a numeric RequestType.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_history()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType.gt_GUID))
                fields.Add(New TableField("SchemeGUID", FieldType.gt_GUID))
                fields.Add(New TableField("RequestType", FieldType.gt_Number))
                fields.Add(New TableField("InvoiceNumber", FieldType.gt_GUID))
                fields.Add(New TableField("CustomerNumber", FieldType.gt_GUID))
                fields.Add(New TableField("Quantity", FieldType.gt_Number))
                fields.Add(New TableField("LicenseKey", FieldType.gt_GUID))
                fields.Add(New TableField("CreatedDate", FieldType.gt_DateTime))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_history), fields)
            End Sub

            ''' <summary>
            ''' UnitPrice is gt_Money, CalculationDays is gt_SmallNumber and CalculationMonth is
            ''' gt_Date. There is no CreatedDate column, so RoboTimeStamp is the only time column
            ''' apart from the month.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType.gt_GUID))
                fields.Add(New TableField("SchemeGUID", FieldType.gt_GUID))
                fields.Add(New TableField("InvoiceNumber", FieldType.gt_GUID))
                fields.Add(New TableField("CustomerNumber", FieldType.gt_GUID))
                fields.Add(New TableField("LicenseKey", FieldType.gt_GUID))
                fields.Add(New TableField("UnitPrice", FieldType.gt_Money))
                fields.Add(New TableField("Quantity", FieldType.gt_Number))
                fields.Add(New TableField("CalculationDays", FieldType.gt_SmallNumber))
                fields.Add(New TableField("CalculationMonth", FieldType.gt_Date))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation), fields)
            End Sub

            ''' <summary>
            ''' Has the same columns as the calculation table except UnitPrice and CalculationDays.
            ''' The shared columns keep identical names and types.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_updates()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType.gt_GUID))
                fields.Add(New TableField("SchemeGUID", FieldType.gt_GUID))
                fields.Add(New TableField("InvoiceNumber", FieldType.gt_GUID))
                fields.Add(New TableField("CustomerNumber", FieldType.gt_GUID))
                fields.Add(New TableField("LicenseKey", FieldType.gt_GUID))
                fields.Add(New TableField("Quantity", FieldType.gt_Number))
                fields.Add(New TableField("CalculationMonth", FieldType.gt_Date))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_updates), fields)
            End Sub

            ''' <summary>
            ''' Drops Quantity as well, leaving only the identifier columns and CalculationMonth
            ''' before RoboTimeStamp.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_cancellations()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType.gt_GUID))
                fields.Add(New TableField("SchemeGUID", FieldType.gt_GUID))
                fields.Add(New TableField("InvoiceNumber", FieldType.gt_GUID))
                fields.Add(New TableField("CustomerNumber", FieldType.gt_GUID))
                fields.Add(New TableField("LicenseKey", FieldType.gt_GUID))
                fields.Add(New TableField("CalculationMonth", FieldType.gt_Date))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_cancellations), fields)
            End Sub

            ''' <summary>
            ''' Stores CustomerGUID, SchemeGUID and CalculationMonth alongside a PDF column of type
            ''' gt_MediumBlob, the only binary column in this class. Its size limit follows from how
            ''' the inherited MySQL check maps that type.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_hardcopy()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType.gt_GUID))
                fields.Add(New TableField("SchemeGUID", FieldType.gt_GUID))
                fields.Add(New TableField("CalculationMonth", FieldType.gt_Date))
                fields.Add(New TableField("PDF", FieldType.gt_MediumBlob))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_hardcopy), fields)
            End Sub

            ''' <summary>
            ''' Holds a UnitPrice in gt_Money for a customer and scheme, together with a
            ''' CalculationStart date and a SchemeDesc text column.
            ''' </summary>
            Private Shared Sub ninja_keys_license_pricing()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType.gt_GUID))
                fields.Add(New TableField("SchemeGUID", FieldType.gt_GUID))
                fields.Add(New TableField("SchemeDesc", FieldType.gt_NormString))
                fields.Add(New TableField("CalculationStart", FieldType.gt_Date))
                fields.Add(New TableField("UnitPrice", FieldType.gt_Money))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_pricing), fields)
            End Sub

            ''' <summary>
            ''' Besides the scheme, customer-number and key identifiers, this table holds PhoneId,
            ''' an MD5 column typed gt_GUID, BrandID, a numeric ErrorType and a medium-string
            ''' ErrorString.
            ''' </summary>
            Private Shared Sub ninja_keys_license_error_logs()
                Dim fields As New ArrayList()
                fields.Add(New TableField("GUID", FieldType.gt_GUID, "", False, "", True))
                fields.Add(New TableField("SchemeGUID", FieldType.gt_GUID))
                fields.Add(New TableField("CustomerNumber", FieldType.gt_GUID))
                fields.Add(New TableField("LicenseKey", FieldType.gt_GUID))
                fields.Add(New TableField("PhoneId", FieldType.gt_NormString))
                fields.Add(New TableField("MD5", FieldType.gt_GUID))
                fields.Add(New TableField("BrandID", FieldType.gt_Number))
                fields.Add(New TableField("ErrorType", FieldType.gt_Number))
                fields.Add(New TableField("ErrorString", FieldType.gt_MediumString))
                fields.Add(New TableField("CreatedDate", FieldType.gt_DateTime))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_error_logs), fields)
            End Sub
        End Class


#End Region

#Region "OleDB"

        Partial Private Class OleDB
            Inherits HelpersObnorelPublic.SQL2.OleDB.CheckDB

            ''' <summary>
            ''' Runs each table routine in this fixed order. None of the calls is wrapped in a
            ''' handler, so an exception in one routine stops every routine after it. A routine with
            ''' no call here is never run by this entry point.
            ''' </summary>
            Friend Shared Sub CheckDB()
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
                schemes()
            End Sub

            ''' <summary>
            ''' Here GUID is gt_AutoID with the fourth argument True, while the MySQL tables use
            ''' gt_GUID with the sixth argument True. Active and Deleted both pass "0" as their
            ''' third argument.
            ''' </summary>
            Private Shared Sub configuration()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.gt_AutoID, , True))
                fields.Add(New TableField("Active", FieldType.gt_Boolean, "0"))
                fields.Add(New TableField("AprTemplatePath", FieldType.gt_LongString))
                fields.Add(New TableField("DownloadContentType", FieldType.gt_LongString))
                fields.Add(New TableField("DownloadFileName", FieldType.gt_LongString))
                fields.Add(New TableField("UseCryptedParams", FieldType.gt_LongString))
                fields.Add(New TableField("Deleted", FieldType.gt_Boolean, "0"))
                ' RoboTimeStamp is gt_Text here rather than gt_Timestamp, so the OleDB check
                ' expects a text column under that name.
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Text))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), fields)
            End Sub

            ''' <summary>
            ''' The trailing True argument sits on SettingType, the key, and SettingName is text.
            ''' </summary>
            Private Shared Sub app_settings()
                Dim fields As New ArrayList
                ' SettingType passes "0" in the same position the Boolean columns of the
                ' configuration table use. It is the only numeric column in this table given that
                ' argument; SettingData passes none.
                fields.Add(New TableField("SettingType", FieldType.gt_SmallNumber, "0", True))
                fields.Add(New TableField("SettingName", FieldType.gt_Text))
                fields.Add(New TableField("SettingValue", FieldType.gt_LongString))
                fields.Add(New TableField("SettingData", FieldType.gt_Number))
                fields.Add(New TableField("RoboTimeStamp", FieldType.gt_Text))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), fields)
            End Sub

        End Class

#End Region

    End Class
End Class
End Namespace
