' Declares the expected table layouts for the auto-provisioning data in two database flavours, an
' OleDB one and a SQLite one, and hands each layout to the shared SQL2.CheckDBTable helper to
' create or check that table. Each private routine builds a fresh ArrayList of TableField entries
' (column name, FieldType, default text, a flag and, for SQLite, a fifth argument) and resolves
' the physical table name through DB.GetTableName from an AutoprovConsts.dbTables value. The
' SQLite CheckDB entry point runs its table routines one after another in a fixed order. No state
' is shared between routines beyond the helper classes they call.
Imports HelpersObnorelPublic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.SqlServer
Imports System.Security.Cryptography
Imports System.Web


Namespace HelpersAutoprov
Partial Public Class Queries
	Partial Public Class CheckDB
		Partial Private Class OleDB
			Inherits HelpersObnorelPublic.SQL2.OleDB.CheckDB

			''' <summary>
			''' Describes the messages table for OleDB; true/false columns use dbBoolean with
			''' default "0", whereas the SQLite routines below store such flags as dbInteger.
			''' </summary>
			Private Shared Sub messages()
				Dim table As New ArrayList

				' In every routine here only the first field passes True as the fourth argument,
				' so the first column added carries that flag alone.
				table.Add(New TableField("GUID", FieldType.dbText, "", True))
				table.Add(New TableField("active", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("messageType", FieldType.dbInteger, "0", False))
				' LCID is declared dbDecimal with an empty default here, while poll_requests
				' declares its LCID as dbInteger with default "0", so the same column name has a
				' different type per table.
				table.Add(New TableField("LCID", FieldType.dbDecimal, "", False))
				table.Add(New TableField("messageId", FieldType.dbInteger, "0", False))
				table.Add(New TableField("messageXML", FieldType.dbMemo, "", False))
				table.Add(New TableField("Deleted", FieldType.dbBoolean, "0", False))
				' RoboTimeStamp gets an empty default, unlike the poll date columns, which get a
				' formatted DateTime.MinValue.
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False))

				' create or check table
				HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), table)
			End Sub

			''' <summary>
			''' Same shape as messages but keyed to a scheme through SchemeGUID and holding the
			''' payload in the params memo column.
			''' </summary>
			Private Shared Sub params()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbText, "", True))
				table.Add(New TableField("SchemeGUID", FieldType.dbText, "", False))
				table.Add(New TableField("active", FieldType.dbBoolean, "0", False))
				' paramsType is a boolean column with default "0", not an integer like messageType
				' below it.
				table.Add(New TableField("paramsType", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("lcid", FieldType.dbDecimal, "", False))
				table.Add(New TableField("messageType", FieldType.dbInteger, "0", False))
				table.Add(New TableField("params", FieldType.dbMemo, "", False))
				table.Add(New TableField("Deleted", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False))

				' create or check table
				HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), table)
			End Sub
			''' <summary>
			''' Describes the poll request table; its flagged first column is LICID as dbLongText,
			''' not a GUID as dbText.
			''' </summary>
			Private Shared Sub poll_requests()
				Dim table As New ArrayList

				table.Add(New TableField("LICID", FieldType.dbLongText, "", True))
				table.Add(New TableField("LCID", FieldType.dbInteger, "0", False))
				table.Add(New TableField("SchemeGUID", FieldType.dbText, "", False))
				table.Add(New TableField("AccountGUID", FieldType.dbText, "", False))
				' The default text is produced by Common.OleDbDate from DateTime.MinValue with
				' True, so an unset PollDate falls back to the earliest date rather than an empty
				' value.
				table.Add(New TableField("PollDate", FieldType.dbDate, Common.OleDbDate(System.DateTime.MinValue, True), False))

				' create or check table
				HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), table)
			End Sub
			''' <summary>
			''' Describes the poll reload table, linking a scheme, an account and a PollActionID to
			''' a PollDateLimit.
			''' </summary>
			Private Shared Sub poll_reload()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbText, "", True))
				table.Add(New TableField("SchemeGUID", FieldType.dbText, "", False))
				table.Add(New TableField("PollActionID", FieldType.dbText, "", False))
				table.Add(New TableField("AccountGUID", FieldType.dbText, "", False))
				' PollDateLimit uses the same DateTime.MinValue default as the other poll date
				' columns.
				table.Add(New TableField("PollDateLimit", FieldType.dbDate, Common.OleDbDate(System.DateTime.MinValue, True), False))

				' create or check table
				HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), table)
			End Sub

			''' <summary>
			''' Describes queued poll messages, tying each row to a message editor entry, scheme,
			''' group and account with a level and two dates.
			''' </summary>
			Private Shared Sub poll_messages()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbText, "", True))
				table.Add(New TableField("MessageEditorGUID", FieldType.dbText, "", False))
				table.Add(New TableField("SchemeGUID", FieldType.dbText, "", False))
				table.Add(New TableField("GroupGUID", FieldType.dbText, "", False))
				table.Add(New TableField("AccountGUID", FieldType.dbText, "", False))
				table.Add(New TableField("PollMessageID", FieldType.dbText, "", False))
				table.Add(New TableField("MessageLevel", FieldType.dbInteger, "0", False))
				' Both MessageDateLimit and CreatedDate default to the OleDbDate form of
				' DateTime.MinValue.
				table.Add(New TableField("MessageDateLimit", FieldType.dbDate, Common.OleDbDate(System.DateTime.MinValue, True), False))
				table.Add(New TableField("CreatedDate", FieldType.dbDate, Common.OleDbDate(System.DateTime.MinValue, True), False))

				' create or check table
				HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), table)
			End Sub

			''' <summary>
			''' Describes the poll counter table; like poll_requests its flagged first column is
			''' dbLongText.
			''' </summary>
			Private Shared Sub poll_counter()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbLongText, "", True))
				table.Add(New TableField("SchemeGUID", FieldType.dbText, "", False))
				' PollCount is an integer column passed an empty default, unlike the other integer
				' columns here that pass "0".
				table.Add(New TableField("PollCount", FieldType.dbInteger, "", False))
				table.Add(New TableField("CreatedDate", FieldType.dbDate, Common.OleDbDate(System.DateTime.MinValue, True), False))
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False))

				' create or check table
				HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), table)
			End Sub

			''' <summary>
			''' Describes the schemes table, the widest layout in this class, with polling,
			''' licensing, ACS and "force" flags per scheme.
			''' </summary>
			Private Shared Sub schemes()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbText, "", True))
				table.Add(New TableField("Description", FieldType.dbLongText, "", False))
				table.Add(New TableField("active", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("isBrand", FieldType.dbBoolean, "0", False))
				' fetchUrlSequence is the only dbSingle column in these layouts.
				table.Add(New TableField("fetchUrlSequence", FieldType.dbSingle, "0", False))
				table.Add(New TableField("phoneId", FieldType.dbLongText, "", False))
				table.Add(New TableField("disablePoll", FieldType.dbBoolean, "0", False))
				' pollTimer is the only column whose default is a non-zero number, the text "10";
				' every other numeric default here is "0" or empty.
				table.Add(New TableField("pollTimer", FieldType.dbInteger, "10", False))
				table.Add(New TableField("priorPoll", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("pollIndex", FieldType.dbInteger, "0", False))
				table.Add(New TableField("brandId", FieldType.dbInteger, "0", False))
				table.Add(New TableField("ACSActive", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("ACSServer", FieldType.dbMemo, "", False))
				table.Add(New TableField("maxLicences", FieldType.dbInteger, "0", False))
				' validUntil defaults to the OleDbDate form of DateTime.MinValue, the same default
				' used by the poll date columns.
				table.Add(New TableField("validUntil", FieldType.dbDate, Common.OleDbDate(System.DateTime.MinValue, True), False))
				table.Add(New TableField("forceDisplayName", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("forceUsername", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("forceAuthUsername", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("forcePassword", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("Deleted", FieldType.dbBoolean, "0", False))
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False))

				' create or check table
				HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), table)
			End Sub

			''' <summary>
			''' Describes the database log table that stores the agent, calling function, target
			''' table and SQL text of a query.
			''' </summary>
			Private Shared Sub db_logs()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbText, "", True))
				table.Add(New TableField("agentGUID", FieldType.dbText, "", False))
				table.Add(New TableField("callerFunction", FieldType.dbLongText, "", False))
				table.Add(New TableField("dbTable", FieldType.dbText, "", False))
				table.Add(New TableField("sqlQuery", FieldType.dbMemo, "", False))
				' CreatedDate here has an empty default, unlike CreatedDate in poll_messages and
				' poll_counter, which default to DateTime.MinValue.
				table.Add(New TableField("CreatedDate", FieldType.dbDate, "", False))
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False))

				' create or check table
				HelpersObnorelPublic.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), table)
			End Sub

		End Class

		Partial Private Class SQLite
			Inherits HelpersObnorelPublic.SQL2.SQLite.CheckDB

			''' <summary>
			''' Entry point for the SQLite layouts; it performs no checks itself and only calls the
			''' table routines one after another, so any exception thrown by one routine stops every
			''' routine after it.
			''' </summary>
			Friend Shared Sub CheckDB()
				' agents runs first and schemes last; adding a table means adding its routine here
				' as well, or it is never checked.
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
			''' From here on each TableField gets a fifth argument, which is False for every field
			''' in the SQLite routines.
			''' </summary>
			Private Shared Sub configuration()
				Dim table As New ArrayList

				' The first field is the only one passed True in the fourth argument, as in the
				' OleDB layouts.
				table.Add(New TableField("GUID", FieldType.dbText, "", True, False))
				' Active is stored as dbInteger with default "0" where the OleDB layouts would use
				' dbBoolean.
				table.Add(New TableField("Active", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("AprTemplatePath", FieldType.dbText, "", False, False))
				table.Add(New TableField("DownloadContentType", FieldType.dbText, "", False, False))
				table.Add(New TableField("DownloadFileName", FieldType.dbText, "", False, False))
				' UseCryptedParams is declared as text, not as an integer or boolean flag.
				table.Add(New TableField("UseCryptedParams", FieldType.dbText, "", False, False))
				table.Add(New TableField("Deleted", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False, False))

				' create or check table
				SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), table)
			End Sub

			''' <summary>
			''' Describes the application settings table; here the flagged first column is the
			''' integer SettingType, not a GUID.
			''' </summary>
			Private Shared Sub app_settings()
				Dim table As New ArrayList

				' Because the flag sits on SettingType alone, the layout does not involve
				' SettingName in it.
				table.Add(New TableField("SettingType", FieldType.dbInteger, "0", True, False))
				table.Add(New TableField("SettingName", FieldType.dbText, "", False, False))
				table.Add(New TableField("SettingValue", FieldType.dbText, "", False, False))
				table.Add(New TableField("SettingData", FieldType.dbMemo, "", False, False))
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False, False))

				' create or check table
				SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), table)
			End Sub

			''' <summary>
			''' Describes the agents table with login data, rights, schemes and personal fields.
			''' </summary>
			Private Shared Sub agents()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbText, "", True, False))
				table.Add(New TableField("Active", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("IsSuperAdmin", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("Rights", FieldType.dbText, "", False, False))
				table.Add(New TableField("Schemes", FieldType.dbText, "", False, False))
				table.Add(New TableField("LoginName", FieldType.dbText, "", False, False))
				table.Add(New TableField("LoginPsw", FieldType.dbText, "", False, False))
				table.Add(New TableField("Salutation", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("Firstname", FieldType.dbText, "", False, False))
				table.Add(New TableField("Lastname", FieldType.dbText, "", False, False))
				table.Add(New TableField("Email", FieldType.dbText, "", False, False))
				' CreatedDate still uses Common.OleDbDate for its default even in the SQLite
				' layout, so both flavours receive the same DateTime.MinValue text.
				table.Add(New TableField("CreatedDate", FieldType.dbDate, Common.OleDbDate(System.DateTime.MinValue, True), False, False))
				table.Add(New TableField("Deleted", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False, False))

				' create or check table
				SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), table)
			End Sub

			''' <summary>
			''' Describes the accounts table, linking each account to a scheme and a group and
			''' storing internal credentials and cost unit.
			''' </summary>
			Private Shared Sub accounts()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbText, "", True, False))
				table.Add(New TableField("SchemeGUID", FieldType.dbText, "", False, False))
				table.Add(New TableField("GroupGUID", FieldType.dbText, "", False, False))
				table.Add(New TableField("active", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("description", FieldType.dbText, "", False, False))
				table.Add(New TableField("pollIndex", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("intUsername", FieldType.dbText, "", False, False))
				table.Add(New TableField("intPassword", FieldType.dbText, "", False, False))
				table.Add(New TableField("pcInfo", FieldType.dbText, "", False, False))
				table.Add(New TableField("CostUnit", FieldType.dbText, "", False, False))
				table.Add(New TableField("Deleted", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False, False))

				' create or check table
				SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), table)
			End Sub

			''' <summary>
			''' Describes the per-account credentials table; CredentialsIndex defaults to "0" and
			''' AccountGUID ties each row back to an account.
			''' </summary>
			Private Shared Sub account_credentials()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbText, "", True, False))
				table.Add(New TableField("AccountGUID", FieldType.dbText, "", False, False))
				table.Add(New TableField("CredentialsIndex", FieldType.dbInteger, "0", False, False))
				table.Add(New TableField("DisplayName", FieldType.dbText, "", False, False))
				table.Add(New TableField("Username", FieldType.dbText, "", False, False))
				table.Add(New TableField("AuthUsername", FieldType.dbText, "", False, False))
				table.Add(New TableField("Password", FieldType.dbText, "", False, False))
				table.Add(New TableField("RoboTimeStamp", FieldType.dbDate, "", False, False))

				' create or check table
				SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), table)
			End Sub

			''' <summary>
			''' Describes the auto-backup records holding data length and counts of tables, rows and
			''' errors.
			''' </summary>
			Private Shared Sub autobackup()
				Dim table As New ArrayList

				table.Add(New TableField("GUID", FieldType.dbText, "", True, False))
				' The four counters pass an empty default rather than "0".
				table.Add(New TableField("DataLength", FieldType.dbInteger, "", False, False))
				table.Add(New TableField("CntTables", FieldType.dbInteger, "", False, False))
				table.Add(New TableField("CntRows", FieldType.dbInteger, "", False, False))
				table.Add(New TableField("CntErrors", FieldType.dbInteger, "", False, False))
				table.Add(New TableField("CreatedDate", FieldType.dbDate, Common.OleDbDate(System.DateTime.MinValue, True), False, False))

				' Unlike the other routines, no create-or-check comment precedes this call, but it
				' goes through the same SQL2.CheckDBTable path.
				SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), table)
			End Sub

		End Class

	End Class
End Class
End Namespace
