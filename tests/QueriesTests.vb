Imports AutoprovConsts
Imports AutoprovLibs.v2.Structures.DB
Imports HelpersAutoprov.Enums

''' <summary>
''' Poll data, salts, profiles, first agent and files (J10–J14), and the license sync export and
''' import (J15–J16), each on an empty database.
''' </summary>
Public Class QueriesTests
    ''' <summary>
    ''' Fixed base time for the sync tests. An export "after Stamp" must return a row stamped Stamp
    ''' plus 1 second and leave out a row stamped exactly at Stamp, so the comparison is strictly
    ''' later.
    ''' </summary>
    Private Shared ReadOnly Stamp As Date = #1/1/2026 10:00:00 AM#

    ''' <summary>
    ''' Returns the GUID column in row order. The asserts compare whole arrays, so both the order of
    ''' rows and any extra row matter.
    ''' </summary>
    Private Shared Function Guids(table As DataTable) As String()
        Return table.Rows.Cast(Of DataRow).Select(Function(x) x("GUID").ToString).ToArray
    End Function

    ''' <summary>
    ''' Builds the schema as a secondary server with both flags set. As SchemaTests shows, that is
    ''' the combination under which ninja_keys_license_codes carries ShopArticleGUID, which the sync
    ''' tests write and read.
    ''' </summary>
    Private Shared Sub CheckDb()
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, True, True)
    End Sub

    <Fact>
    Public Sub Poll_data_leaves_out_inactive_deleted_and_expired_rows_on_MariaDB_SQLite_and_oleDB()
        ' The same scenario runs on each database kind, each time in a freshly emptied database,
        ' so no rows carry over between kinds.
        TestDb.InEmptyDb("mySql", AddressOf CheckPollData)
        TestDb.InEmptyDb("SQLite", AddressOf CheckPollData)
        TestDb.InEmptyDb("oleDB", AddressOf CheckPollData)
    End Sub

    Private Shared Sub CheckPollData()
        CheckDb()
        ' Only s1 is both active and undeleted; s2 is inactive and s3 is deleted.
        TestDb.Insert(dbTables.ninja_schemes, "GUID", "s1", "active", 1, "Deleted", 0)
        TestDb.Insert(dbTables.ninja_schemes, "GUID", "s2", "active", 0, "Deleted", 0)
        TestDb.Insert(dbTables.ninja_schemes, "GUID", "s3", "active", 1, "Deleted", 1)
        ' g3 is active itself but hangs under the inactive scheme s2. Its absence from the result
        ' shows that a parent's exclusion carries down to its children.
        TestDb.Insert(dbTables.ninja_groups, "GUID", "g1", "SchemeGUID", "s1", "active", 1, "Deleted", 0)
        TestDb.Insert(dbTables.ninja_groups, "GUID", "g2", "SchemeGUID", "s1", "active", 0, "Deleted", 0)
        TestDb.Insert(dbTables.ninja_groups, "GUID", "g3", "SchemeGUID", "s2", "active", 1, "Deleted", 0)
        ' a3 is active but belongs to g3, so it drops out with its group, the same way g3 drops
        ' out with its scheme.
        TestDb.Insert(dbTables.ninja_accounts, "GUID", "a1", "GroupGUID", "g1", "active", 1, "Deleted", 0)
        TestDb.Insert(dbTables.ninja_accounts, "GUID", "a2", "GroupGUID", "g1", "active", 0, "Deleted", 0)
        TestDb.Insert(dbTables.ninja_accounts, "GUID", "a3", "GroupGUID", "g3", "active", 1, "Deleted", 0)
        ' The limits are relative to Now. r2 has already expired, r3 has an empty PollActionID and
        ' r4 belongs to the excluded s2, which leaves r1 as the only reload.
        TestDb.Insert(dbTables.ninja_poll_reload, "GUID", "r1", "SchemeGUID", "s1", "PollActionID", "x", "PollDateLimit", Now.AddHours(1))
        TestDb.Insert(dbTables.ninja_poll_reload, "GUID", "r2", "SchemeGUID", "s1", "PollActionID", "x", "PollDateLimit", Now.AddHours(-1))
        TestDb.Insert(dbTables.ninja_poll_reload, "GUID", "r3", "SchemeGUID", "s1", "PollActionID", "", "PollDateLimit", Now.AddHours(1))
        TestDb.Insert(dbTables.ninja_poll_reload, "GUID", "r4", "SchemeGUID", "s2", "PollActionID", "x", "PollDateLimit", Now.AddHours(1))
        ' m2's limit has passed. Its editor e2 must then be missing too, because editors are
        ' returned only for the messages that survive.
        TestDb.Insert(dbTables.ninja_poll_messages, "GUID", "m1", "SchemeGUID", "s1", "MessageEditorGUID", "e1", "PollMessageID", "p", "MessageDateLimit", Now.AddHours(1))
        TestDb.Insert(dbTables.ninja_poll_messages, "GUID", "m2", "SchemeGUID", "s1", "MessageEditorGUID", "e2", "PollMessageID", "p", "MessageDateLimit", Now.AddHours(-1))
        TestDb.Insert(dbTables.ninja_message_editor, "GUID", "e1", "Message", "hello")
        TestDb.Insert(dbTables.ninja_message_editor, "GUID", "e2", "Message", "old")

        ' One call returns all six poll tables together in a single DataSet.
        Dim poll As DataSet = Queries.GlobalQueries.GetPollData()

        ' Both the table names and their order in the DataSet are fixed.
        Assert.Equal({"PollSchemes", "PollGroups", "PollAccounts", "PollReloads", "PollMessages", "PollMessageEditor"}, poll.Tables.Cast(Of DataTable).Select(Function(x) x.TableName))
        ' Each table's GUIDs are joined with commas, so a table that let through a second row (for
        ' example "s1,s2") fails the comparison.
        Assert.Equal({"s1", "g1", "a1", "r1", "m1", "e1"}, poll.Tables.Cast(Of DataTable).Select(Function(x) String.Join(",", Guids(x))))
    End Sub

    <Fact>
    Public Sub Brand_salts_profiles_first_agent_and_files_come_from_their_tables()
        ' CheckSchemeData starts by running CheckFiles, so files are covered on both kinds while
        ' the scheme checks run on the first kind only.
        TestDb.InEmptyDb("mySql", AddressOf CheckSchemeData)
        TestDb.InEmptyDb("SQLite", AddressOf CheckFiles)
    End Sub

    Private Shared Sub CheckFiles()
        CheckDb()
        ' Only f1 has a name, a size and bytes. f2 has an empty name, f3 has size 0 and no bytes,
        ' and f4 belongs to b2, so b1 lists just f1.
        TestDb.Insert(dbTables.ninja_files, "GUID", "f1", "SchemeGUID", "b1", "FileName", "a.txt", "FileSize", 2, "FileBytes", New Byte() {1, 2})
        TestDb.Insert(dbTables.ninja_files, "GUID", "f2", "SchemeGUID", "b1", "FileName", "", "FileSize", 1, "FileBytes", New Byte() {1})
        TestDb.Insert(dbTables.ninja_files, "GUID", "f3", "SchemeGUID", "b1", "FileName", "b.txt", "FileSize", 0)
        TestDb.Insert(dbTables.ninja_files, "GUID", "f4", "SchemeGUID", "b2", "FileName", "c.txt", "FileSize", 1, "FileBytes", New Byte() {1})
        ' With False the bytes are not loaded and FileBytes stays Nothing; with True they come
        ' back exactly as stored.
        Dim listed As File = Queries.DB.Files.GetFiles("b1", False).Single
        Assert.Equal({"f1", "a.txt", "2"}, {listed.GUID, listed.FileName, listed.FileSize.ToString})
        Assert.Null(listed.FileBytes)
        Assert.Equal({CByte(1), CByte(2)}, Queries.DB.Files.GetFiles("b1", True).Single.FileBytes)
    End Sub

    Private Shared Sub CheckSchemeData()
        CheckFiles()
        ' On an empty agents table the result must equal "". VB's string = also treats Nothing as
        ' empty, so either value passes.
        Assert.True(Queries.GlobalQueries.GetFirstAgentGUID() = "")
        Queries.CheckDB.CheckDefaultAgent()
        ' CheckDefaultAgent adds exactly one agent, and GetFirstAgentGUID then returns that
        ' agent's GUID.
        Assert.Equal(Guids(HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DB.GetTableName(dbTables.ninja_agents))), {Queries.GlobalQueries.GetFirstAgentGUID()})

        ' b1 is a brand but inactive, b2 is an active brand, and n1 is neither a brand nor
        ' undeleted. The files inserted earlier for b1 and b2 stay in place.
        TestDb.Insert(dbTables.ninja_schemes, "GUID", "b1", "isBrand", 1, "active", 0, "Deleted", 0)
        TestDb.Insert(dbTables.ninja_schemes, "GUID", "b2", "isBrand", 1, "active", 1, "Deleted", 0)
        TestDb.Insert(dbTables.ninja_schemes, "GUID", "n1", "isBrand", 0, "active", 1, "Deleted", 1)
        ' Row layout is GUID, scheme, paramsType, params text. p1 holds a ';'-prefixed salt line
        ' followed by a real one, p2 has a name that merely starts with ParamSalt, p3 belongs to
        ' n1, and p4 is paramsType 0.
        Dim rows = {({"p1", "b1", 9, ";\WebApp\ParamSalt=old" & vbCrLf & "\WebApp\ParamSalt=pepper"}), ({"p2", "b2", 9, "\WebApp\ParamSaltless=1"}),
                    ({"p3", "n1", 9, "\WebApp\ParamSalt=salt"}), ({"p4", "b2", 0, "\WebApp\ParamSalt=wrongtype" & Environment.NewLine & "\A=1"})}
        For Each row In rows
            TestDb.Insert(dbTables.ninja_params, "GUID", row(0), "SchemeGUID", row(1), "paramsType", row(2), "messageType", 0, "params", row(3), "Deleted", 0)
        Next

        ' Only p1 yields a salt, namely "pepper" from its second line, so the ';' line is skipped.
        ' The inactive brand b1 still counts, while p2's longer name, n1's row and p4's paramsType
        ' 0 give nothing.
        Dim salt = Queries.GlobalQueries.GetBrandsParamSalts().Single
        Assert.Equal({"b1", "pepper"}, {salt.SchemeGUID, salt.Salt})

        ' Profiles come back for b1 and b2 in that order; n1 is left out.
        Dim allProfiles = Queries.GlobalQueries.GetAllProfiles()
        Assert.Equal({"b1", "b2"}, allProfiles.Select(Function(x) x.Scheme.GUID))
        ' b2's params are the two lines of p4 (paramsType 0), not p2's. A ParamSalt line appears
        ' here as an ordinary parameter.
        Assert.Equal({"\WebApp\ParamSalt=wrongtype", "\A=1"}, allProfiles(1).AprParams.Select(Function(x) x.Name & "=" & x.Value))
        ' An inactive brand is still returned, with active set to False.
        Assert.False(Profiles.GetProfile("b1").Scheme.active)
        ' For a scheme that is left out, GetProfile still returns a profile, but its Scheme.GUID
        ' is empty.
        Assert.Equal("", Profiles.GetProfile("n1").Scheme.GUID)
    End Sub

    <Fact>
    Public Sub Sync_export_gives_rows_stamped_after_a_time_or_of_given_guids()
        TestDb.InEmptyDb("mySql", AddressOf CheckSyncExport)
    End Sub

    Private Shared Sub CheckSyncExport()
        CheckDb()
        ' Every one of the five sync tables gets an "old" row at Stamp and a "new" row one second
        ' later; the other fields are left at their defaults.
        For Each table In {dbTables.ninja_keys_license_codes, dbTables.ninja_keys_license_codes_params, dbTables.ninja_keys_license_codes_phoneids, dbTables.ninja_keys_license_codes_logs, dbTables.ninja_keys_license_codes_phoneids_deletes}
            TestDb.Insert(table, "GUID", "old", "RoboTimeStamp", Stamp)
            TestDb.Insert(table, "GUID", "new", "RoboTimeStamp", Stamp.AddSeconds(1))
        Next

        Assert.Equal({"new"}, Sync.GetLicenseCodes(Stamp).Select(Function(x) x.GUID))
        Assert.Equal({"new"}, Sync.GetLicenseCodesParams(Stamp).Select(Function(x) x.GUID))
        Assert.Equal({"new"}, Sync.GetLicenseCodesPhoneIDs(Stamp).Select(Function(x) x.GUID))
        Assert.Equal({"new"}, Sync.GetLicenseCodesLogs(Stamp).Select(Function(x) x.GUID))
        Assert.Equal({"new"}, Sync.GetLicenseCodesPhoneIDsDeletes(Stamp).Select(Function(x) x.GUID))
        ' The ArrayList overloads select by GUID and ignore RoboTimeStamp, so "old" comes back.
        Assert.Equal({"old"}, Sync.GetLicenseCodes(New ArrayList({"old"})).Select(Function(x) x.GUID))
        Assert.Equal({"old"}, Sync.GetLicenseCodesParams(New ArrayList({"old"})).Select(Function(x) x.GUID))
        Assert.Equal({"old"}, Sync.GetLicenseCodesPhoneIDs(New ArrayList({"old"})).Select(Function(x) x.GUID))
        ' An empty GUID list returns no rows rather than the whole table.
        Assert.Empty(Sync.GetLicenseCodes(New ArrayList))
    End Sub

    ''' <summary>
    ''' VB names ignore case, so inside this function Stamp is the stamp parameter. Every date field
    ''' therefore takes the argument, not the shared field.
    ''' </summary>
    Private Shared Function Code(guid As String, stamp As Date, customer As String) As ninja_keys_license_codes
        Return New ninja_keys_license_codes With {.GUID = guid, .CustomerNumber = customer, .ShopArticleGUID = "shop", .LicenseKey = "k", .LicenseCounter = 1, .IsActive = True,
                                                  .RequestedOn = Stamp, .LicenseDate = Stamp, .ValidUntil = Stamp, .CreatedDate = Stamp, .ChangedDate = Stamp, .RoboTimeStamp = stamp}
    End Function

    ''' <summary>
    ''' As in Code, the parameter hides the shared Stamp. Every phone shares LicenseKey "k", so rows
    ''' are told apart only by PhoneId and stamp.
    ''' </summary>
    Private Shared Function Phone(guid As String, phoneId As String, stamp As Date) As ninja_keys_license_codes_phoneids
        Return New ninja_keys_license_codes_phoneids With {.GUID = guid, .LicenseKey = "k", .PhoneId = phoneId, .LastVersionUpdate = Stamp, .CreatedDate = Stamp, .RoboTimeStamp = stamp}
    End Function

    <Fact>
    Public Sub Sync_import_writes_new_or_changed_rows_with_their_counts_and_deletes()
        TestDb.InEmptyDb("mySql", AddressOf CheckSyncImport)
    End Sub

    Private Shared Sub CheckSyncImport()
        CheckDb()
        ' The three counters are passed ByRef into every save call below. errors is never reset,
        ' so the final check covers all of them.
        Dim errors, inserts, updates As Integer
        ' The first call inserts c1 and c2. Because its flag is False, ShopArticleGUID is not
        ' written, and c1 later reads back Nothing there.
        Assert.True(Sync.SaveLicenseCodes_BIS(False, New List(Of ninja_keys_license_codes) From {Code("c1", Stamp, "1"), Code("c2", Stamp, "2")}, errors, inserts, updates))
        ' c1 arrives with an unchanged stamp and is left alone; c2 has a newer stamp and is
        ' rewritten, this time with ShopArticleGUID because the flag is True.
        Assert.True(Sync.SaveLicenseCodes_BIS(True, New List(Of ninja_keys_license_codes) From {Code("c1", Stamp, "changed"), Code("c2", Stamp.AddSeconds(1), "3")}, errors, inserts, updates))
        ' The expected 3 counts the writes of both calls together.
        Assert.Equal(3, updates)
        Dim codes = Sync.GetLicenseCodes(New ArrayList({"c1", "c2"}))
        Assert.Equal({"1", "3"}, codes.Select(Function(x) x.CustomerNumber))
        Assert.Equal({Nothing, "shop"}, codes.Select(Function(x) x.ShopArticleGUID))

        updates = 0
        ' Unlike the _BIS variant, this one overwrites c1 even though its stamp is unchanged
        ' ("4"), and it inserts c3.
        Sync.SaveLicenseCodes___OBSOLETE(False, New List(Of ninja_keys_license_codes) From {Code("c1", Stamp, "4"), Code("c3", Stamp, "5")}, errors, inserts, updates)
        Sync.SaveLicenseCodesParams_BIS(New List(Of ninja_keys_license_codes_params) From {New ninja_keys_license_codes_params With {.GUID = "p1", .Params = "\A=1", .CreatedDate = Stamp, .RoboTimeStamp = Stamp}}, errors, inserts, updates)
        ' p1 is rewritten with the same stamp, so the final value is "\A=2" from this second call.
        Sync.SaveLicenseCodesParams___OBSOLETE(New List(Of ninja_keys_license_codes_params) From {New ninja_keys_license_codes_params With {.GUID = "p1", .Params = "\A=2", .CreatedDate = Stamp, .RoboTimeStamp = Stamp}}, errors, inserts, updates)
        Assert.Equal(4, updates)
        Assert.Equal({"4", "5"}, Sync.GetLicenseCodes(New ArrayList({"c1", "c3"})).Select(Function(x) x.CustomerNumber))
        Assert.Equal("\A=2", Sync.GetLicenseCodesParams(New ArrayList({"p1"})).Single.Params)

        updates = 0
        ' h1, h2 and h3 share phone "ph" and key "k", with h1 the oldest, while h4 stands alone.
        ' All four are simply inserted here; duplicates are removed only later.
        Sync.SaveLicenseCodesPhoneIDs_BIS(New List(Of ninja_keys_license_codes_phoneids) From {Phone("h1", "ph", Stamp), Phone("h2", "ph", Stamp.AddSeconds(2)), Phone("h3", "ph", Stamp.AddSeconds(2)), Phone("h4", "single", Stamp)}, errors, inserts, updates)
        Sync.SaveLicenseCodesPhoneIDs___OBSOLETE(New List(Of ninja_keys_license_codes_phoneids) From {Phone("h5", "gone", Stamp)}, errors, inserts, updates)
        ' The log row ties phone "gone" to key "k", the same pair as h5, so that the later delete
        ' of h5 can take it away.
        Sync.SaveLicenseCodesLogs___OBSOLETE(New List(Of ninja_keys_license_codes_logs) From {New ninja_keys_license_codes_logs With {.GUID = "l1", .LicenseKey = "k", .PhoneId = "gone", .CreatedDate = Stamp, .RoboTimeStamp = Stamp}}, errors, inserts, updates)
        ' 4 phone rows plus h5 plus the log gives 6.
        Assert.Equal(6, updates)
        Assert.Equal(0, errors)

        ' Of the three "ph" rows only the older h1 goes. h2 and h3 share the latest stamp and both
        ' stay.
        Assert.True(Sync.RemoveDulpicatePhonesIds___())
        ' Read order is not guaranteed, so the GUIDs are sorted before comparing.
        Assert.Equal({"h2", "h3", "h4", "h5"}, Sync.GetLicenseCodesPhoneIDs(New ArrayList({"h1", "h2", "h3", "h4", "h5"})).Select(Function(x) x.GUID).OrderBy(Function(x) x))

        Dim deletes As Integer
        ' Removes only the phone row h4. Its deletes count is 1, and the log table is untouched,
        ' which the next line checks.
        Sync.DeletePhoneIDs_BIS(New List(Of ninja_keys_license_codes_phoneids_deletes) From {New ninja_keys_license_codes_phoneids_deletes With {.PhoneIdGUID = "h4", .LicenseKey = "k", .PhoneId = "single"}}, errors, deletes)
        Assert.Equal(1, deletes)
        Assert.Equal(1, Sync.GetLicenseCodesLogs(Stamp.AddDays(-1)).Count)
        ' This variant also deletes the log row that matches h5's key and phone, which empties the
        ' log table.
        Sync.DeletePhoneIDs___OBSOLETE(New List(Of ninja_keys_license_codes_phoneids_deletes) From {New ninja_keys_license_codes_phoneids_deletes With {.PhoneIdGUID = "h5", .LicenseKey = "k", .PhoneId = "gone"}}, errors, deletes)
        Assert.Empty(Sync.GetLicenseCodesLogs(Stamp.AddDays(-1)))
        Assert.Equal({"h2", "h3"}, Sync.GetLicenseCodesPhoneIDs(New ArrayList({"h2", "h3", "h4", "h5"})).Select(Function(x) x.GUID).OrderBy(Function(x) x))
    End Sub

End Class
