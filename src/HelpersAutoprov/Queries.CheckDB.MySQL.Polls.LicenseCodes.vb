' Declares the expected MySQL column layouts for the poll, scheme, database-log and license-key
' tables. Each method builds a local ArrayList of TableField entries and hands it, with the table
' name from DB.GetTableName, to SQL2.CheckDBTable in one call. The methods share no state of their
' own, so they do not depend on each other's order. The order that matters is inside each list,
' where the third TableField argument names the column that the new one follows. MySQL.CheckDB in
' Queries.CheckDB.vb calls these methods, and calls the license-key ones only when licensing is
' enabled.
Imports HelpersObnorelPublic

Namespace HelpersAutoprov
Partial Public Class Queries

  Partial Public Class CheckDB

    Partial Private Class MySQL

      Inherits SQL2.MySQL.CheckDB

      ''' <summary>
      ''' Poll-reload layout. The first entry has an empty third argument and every later entry
      ''' names the entry before it. That chains the columns as GUID, SchemeGUID, PollActionID,
      ''' GroupGUID, AccountGUID, PollDateLimit, CreatedDate, Deleted, RoboTimeStamp. To add a
      ''' column, name its predecessor and point the next entry at the new name.
      ''' </summary>
      Private Shared Sub poll_reload()
        Dim fields As New ArrayList

        ' GUID is the only entry with a True sixth argument, and every table in this file gives
        ' that flag to its GUID column alone.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",              FieldType.cGUID,           "",                  False, "", True,  False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID",        FieldType.cGUID,           "GUID",              False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("PollActionID",      FieldType.cGUID,           "SchemeGUID",        False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("GroupGUID",         FieldType.cGUID,           "PollActionID",      False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("AccountGUID",       FieldType.cGUID,           "GroupGUID",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("PollDateLimit",     FieldType.cDateClassic,    "AccountGUID",       False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate",       FieldType.cDateClassic,    "PollDateLimit",     False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted",           FieldType.cBoolean,        "CreatedDate",       False, "", False, False, ""))
        ' RoboTimeStamp passes False as its fourth argument, as the other poll tables do. The
        ' schemes, db_logs, license-code and license-params layouts pass True there instead.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",     FieldType.cRoboTimeStamp,  "Deleted",           False, "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), fields)

      End Sub

      ''' <summary>
      ''' Same chained pattern as poll_reload, but keyed to a message editor entry. It carries a
      ''' PollMessageID, a tiny-integer MessageLevel and a MessageDateLimit date in place of the
      ''' reload action.
      ''' </summary>
      Private Shared Sub poll_messages()
        Dim fields As New ArrayList

        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",              FieldType.cGUID,           "",                  False, "", True,  False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("MessageEditorGUID", FieldType.cGUID,           "GUID",              False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID",        FieldType.cGUID,           "MessageEditorGUID", False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("GroupGUID",         FieldType.cGUID,           "SchemeGUID",        False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("AccountGUID",       FieldType.cGUID,           "GroupGUID",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("PollMessageID",     FieldType.cGUID,           "AccountGUID",       False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("MessageLevel",      FieldType.cTinyInteger,    "PollMessageID",     False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("MessageDateLimit",  FieldType.cDateClassic,    "MessageLevel",      False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate",       FieldType.cDateClassic,    "MessageDateLimit",  False, "", False, False, ""))
        ' This is the only Deleted column in this file that passes "0" as its fifth argument;
        ' poll_reload and schemes pass an empty string there.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted",           FieldType.cBoolean,        "CreatedDate",       False, "0", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",     FieldType.cRoboTimeStamp,  "Deleted",           False, "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), fields)

      End Sub

      ''' <summary>
      ''' Per-scheme counter table with a big-integer PollCount. Unlike poll_reload and
      ''' poll_messages, it has no Deleted column.
      ''' </summary>
      Private Shared Sub poll_counter()
        Dim fields As New ArrayList

        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",              FieldType.cGUID,           "",                  False, "", True,  False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID",        FieldType.cGUID,           "GUID",              False, "", False, False, ""))
        ' PollCount passes "0" as its fifth argument, the same value the Deleted column of
        ' poll_messages uses.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("PollCount",         FieldType.cBigInteger,     "SchemeGUID",        False, "0", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate",       FieldType.cDateClassic,    "PollCount",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",     FieldType.cRoboTimeStamp,  "CreatedDate",       False, "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), fields)

      End Sub

      ''' <summary>
      ''' Per-scheme table of incoming polls with a LICID text column. Like poll_counter, it has
      ''' neither a Deleted column nor a GroupGUID or AccountGUID link.
      ''' </summary>
      Private Shared Sub poll_incoming()
        Dim fields As New ArrayList

        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",              FieldType.cGUID,           "",                  False, "", True,  False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID",        FieldType.cGUID,           "GUID",              False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("LICID",             FieldType.cText,           "SchemeGUID",        False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate",       FieldType.cDateClassic,    "LICID",             False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",     FieldType.cRoboTimeStamp,  "CreatedDate",       False, "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_incoming), fields)

      End Sub

      ''' <summary>
      ''' Widest layout here. It holds polling settings per scheme (disablePoll, priorPoll, a float
      ''' pollTimer, pollIndex), brand and setup template, an ACS switch and server text, license
      ''' limits (maxLicences, validUntil) and four force flags for login fields. Its table,
      ''' ninja_schemes, is one of the three whose row counts CheckBasicConfiguration sums to decide
      ''' whether a base configuration import is offered.
      ''' </summary>
      Private Shared Sub schemes()
        Dim fields As New ArrayList

        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",              FieldType.cGUID,           "",                  False, "", True,  False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Description",       FieldType.cText,           "GUID",              False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("active",            FieldType.cBoolean,        "Description",       False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("isBrand",           FieldType.cBoolean,        "active",            False, "", False, False, ""))
        ' fetchUrlSequence and pollIndex are both tiny integers, while brandId and maxLicences are
        ' full integers.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("fetchUrlSequence",  FieldType.cTinyInteger,    "isBrand",           False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("phoneId",           FieldType.cText,           "fetchUrlSequence",  False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("disablePoll",       FieldType.cBoolean,        "phoneId",           False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("priorPoll",         FieldType.cBoolean,        "disablePoll",       False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("pollTimer",         FieldType.cFloat,          "priorPoll",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("pollIndex",         FieldType.cTinyInteger,    "pollTimer",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("brandId",           FieldType.cInteger,        "pollIndex",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("setupTemplate",     FieldType.cVarChar,        "brandId",           False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("ACSActive",         FieldType.cBoolean,        "setupTemplate",     False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("ACSServer",         FieldType.cNText,          "ACSActive",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("maxLicences",       FieldType.cInteger,        "ACSServer",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("validUntil",        FieldType.cDateClassic,    "maxLicences",       False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("forceDisplayName",  FieldType.cBoolean,        "validUntil",        False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("forceUsername",     FieldType.cBoolean,        "forceDisplayName",  False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("forceAuthUsername", FieldType.cBoolean,        "forceUsername",     False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("forcePassword",     FieldType.cBoolean,        "forceAuthUsername", False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted",           FieldType.cBoolean,        "forcePassword",     False, "", False, False, ""))
        ' RoboTimeStamp passes True as the fourth argument here, unlike the False used by the four
        ' poll tables above.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",     FieldType.cRoboTimeStamp,  "Deleted",           True,  "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), fields)

      End Sub

      ''' <summary>
      ''' Every entry in this list passes an empty third argument, so no column names the one it
      ''' follows. In the other layouts, only the first column does that.
      ''' </summary>
      Private Shared Sub db_logs()
        Dim fields As New ArrayList

        ' As elsewhere, only GUID sets the sixth argument to True.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",                FieldType.cGUID,            "", False, "", True,  False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("agentGUID",           FieldType.cGUID,            "", False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("callerFunction",      FieldType.cText,            "", False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("dbTable",             FieldType.cGUID,            "", False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("sqlQuery",            FieldType.cNText,           "", False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate",         FieldType.cDateClassic,     "", False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",       FieldType.cRoboTimeStamp,   "", True,  "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), fields)
      End Sub

      ''' <summary>
      ''' MySQL.CheckDB passes licensingUseInternRequest as useInternRequest. The flag only inserts
      ''' the four shop and customer GUID columns, and every entry from CustomerNumber onward is
      ''' declared identically either way. For example, the layout has 1 + 19 = 20 entries with
      ''' False and 1 + 4 + 19 = 24 with True.
      ''' </summary>
      Private Shared Sub ninja_keys_license_codes(ByVal useInternRequest As Boolean)
        Dim fields As New ArrayList

        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",                    FieldType.cGUID, "", False, "", True, False, ""))
        ' These four entries chain from GUID. CustomerNumber below must then follow
        ' ShopArticleGUID, which is why its predecessor is chosen with If.
        If useInternRequest Then
          fields.Add(New SQL2.MySQL.CheckDB.TableField("CustomerGUID",                FieldType.cGUID,  "GUID",             False, "", False, False, ""))
          fields.Add(New SQL2.MySQL.CheckDB.TableField("ShopCustomerGUID",            FieldType.cGUID,  "CustomerGUID",     False, "", False, False, ""))
          fields.Add(New SQL2.MySQL.CheckDB.TableField("ShopInvoiceGUID",             FieldType.cGUID,  "ShopCustomerGUID", False, "", False, False, ""))
          fields.Add(New SQL2.MySQL.CheckDB.TableField("ShopArticleGUID",             FieldType.cGUID,  "ShopInvoiceGUID",  False, "", False, False, ""))
        End If

        ' With the flag set, the order is GUID, CustomerGUID, ShopCustomerGUID, ShopInvoiceGUID,
        ' ShopArticleGUID, CustomerNumber. Without it, the order is GUID, CustomerNumber.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CustomerNumber",          FieldType.cGUID, If(useInternRequest, "ShopArticleGUID", "GUID"), False, "", False, False, ""))

        fields.Add(New SQL2.MySQL.CheckDB.TableField("InvoiceNumber",           FieldType.cGUID,          "CustomerNumber",  False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID",              FieldType.cGUID,          "InvoiceNumber",   False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("BrandID",                 FieldType.cGUID,          "SchemeGUID",      False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RequestedOn",             FieldType.cDateClassic,   "BrandID",         False, "", False, False, ""))
        ' LicenseKey is a cVarChar, matching the LicenseKey columns of the phoneids and logs
        ' layouts. The params layout links by LicenseCodeGUID instead.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("LicenseKey",              FieldType.cVarChar,       "RequestedOn",     False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("LicenseCounter",          FieldType.cInteger,       "LicenseKey",      False, "", False, False, ""))
        ' Factor is the only cCurrency column in this file.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Factor",                  FieldType.cCurrency,      "LicenseCounter",  False, "", False, False, ""))
        ' IsActive and IsTestKey are separate boolean flags, so one key can be both active and a
        ' test key.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("IsActive",                FieldType.cBoolean,       "Factor",          False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("IsTestKey",               FieldType.cBoolean,       "IsActive",        False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("LicenseDate",             FieldType.cDateClassic,   "IsTestKey",       False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("ValidUntil",              FieldType.cDateClassic,   "LicenseDate",     False, "", False, False, ""))
        ' Firstname, Lastname and Company are NText, like ReasonString in the logs layout and
        ' Params in the params layout.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Firstname",               FieldType.cNText,         "ValidUntil",      False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Lastname",                FieldType.cNText,         "Firstname",       False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Company",                 FieldType.cNText,         "Lastname",        False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CustomerNumber2",         FieldType.cGUID,          "Company",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate",             FieldType.cDateClassic,   "Company",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("ChangedDate",             FieldType.cDateClassic,   "CreatedDate",     False, "", False, False, ""))
        ' RoboTimeStamp passes True as its fourth argument, as schemes and db_logs do.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",           FieldType.cRoboTimeStamp, "ChangedDate",     True,  "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes), fields)
      End Sub

      ''' <summary>
      ''' One row per phone tied to a license key. It stores the PhoneId text, an MD5 held in a
      ''' GUID-typed column, a small-integer PhoneStatus, the software version, local IP, Windows
      ''' user and the date of the last version update.
      ''' </summary>
      Private Shared Sub ninja_keys_license_codes_phoneids()
        Dim fields As New ArrayList

        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",                FieldType.cGUID,              "",                False, "", True,  False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("LicenseKey",          FieldType.cVarChar,           "GUID",            False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("PhoneId",             FieldType.cText,              "LicenseKey",      False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("MD5",                 FieldType.cGUID,              "PhoneId",         False, "", False, False, ""))
        ' PhoneStatus is a cSmallInteger here and in the logs layout, so both tables hold status
        ' values of the same type.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("PhoneStatus",         FieldType.cSmallInteger,      "MD5",             False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("SoftwareVersion",     FieldType.cVarChar,           "PhoneStatus",     False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("LocalIP",             FieldType.cVarChar,           "SoftwareVersion", False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("WinUser",             FieldType.cText,              "LocalIP",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("LastVersionUpdate",   FieldType.cDateClassic,       "WinUser",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate",         FieldType.cDateClassic,       "",                False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",       FieldType.cRoboTimeStamp,     "",                False, "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids), fields)
      End Sub

      ''' <summary>
      ''' Holds one NText Params value per license code. It links through LicenseCodeGUID rather
      ''' than LicenseKey, unlike the phoneids and logs layouts.
      ''' </summary>
      Private Shared Sub ninja_keys_license_codes_params()
        Dim fields As New ArrayList

        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",                FieldType.cGUID,              "",            False, "", True,  False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("LicenseCodeGUID",     FieldType.cGUID,              "GUID",        False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Params",              FieldType.cNText,             "IsActive",    False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate",         FieldType.cDateClassic,       "Params",      False, "", False, False, ""))
        ' RoboTimeStamp passes True as its fourth argument, the same as in
        ' ninja_keys_license_codes.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",       FieldType.cRoboTimeStamp,     "CreatedDate", True,  "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_params), fields)
      End Sub

      ''' <summary>
      ''' Event log per license key and phone. It records the software version and phone status at
      ''' the time, with an integer Reason and its NText ReasonString.
      ''' </summary>
      Private Shared Sub ninja_keys_license_codes_logs()
        Dim fields As New ArrayList

        fields.Add(New SQL2.MySQL.CheckDB.TableField("GUID",                FieldType.cGUID,              "",                False, "", True,  False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("LicenseKey",          FieldType.cVarChar,           "GUID",            False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("PhoneId",             FieldType.cText,              "LicenseKey",      False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("SoftwareVersion",     FieldType.cVarChar,           "PhoneId",         False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("PhoneStatus",         FieldType.cSmallInteger,      "SoftwareVersion", False, "", False, False, ""))
        ' Reason is a cInteger while PhoneStatus above is a cSmallInteger, so the two are not
        ' interchangeable when copying values.
        fields.Add(New SQL2.MySQL.CheckDB.TableField("Reason",              FieldType.cInteger,           "PhoneStatus",     False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("ReasonString",        FieldType.cNText,             "Reason",          False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate",         FieldType.cDateClassic,       "",                False, "", False, False, ""))
        fields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp",       FieldType.cRoboTimeStamp,     "",                False, "", False, False, ""))

        SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_logs), fields)
      End Sub


    End Class

  End Class

End Class
End Namespace
