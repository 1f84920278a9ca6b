Imports AutoprovConsts
Imports HelpersAutoprov.Enums

''' <summary>
''' libParams: params text (J17), a scheme's params with base_params.xml (J18) and the editing
''' rules its comments state (J19).
''' </summary>
Public Class ParamsTests

    ''' <summary>
    ''' Runs before every test; the overwrite flag replaces a copy left by an earlier test or run.
    ''' </summary>
    Public Sub New()
        ' libParams reads C:\NinjaAutoprovAppData\base_params.xml: here a folder of that literal
        ' name in the working folder.
        Dim folder As String = IO.Path.Combine(Environment.CurrentDirectory, "C:\NinjaAutoprovAppData\")
        IO.Directory.CreateDirectory(folder)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "base_params.xml"), IO.Path.Combine(folder, "base_params.xml"), True)
    End Sub

    ''' <summary>
    ''' Params text holds one item per line.
    ''' </summary>
    Private Shared Function Lines(ParamArray items() As String) As String
        Return String.Join(Environment.NewLine, items)
    End Function

    Private Shared Sub AddParams(scheme As String, type As ParamsTypes, params As String)
        TestDb.Insert(dbTables.ninja_params, "GUID", HelpersObnorelPublic.Common.NewGUID(32), "SchemeGUID", scheme, "active", 1, "paramsType", CInt(type), "messageType", 0, "params", params, "Deleted", 0)
    End Sub

    ''' <summary>
    ''' Name=Value strings in list order, so each assertion checks order as well as content.
    ''' </summary>
    Private Shared Function Pairs(params As List(Of libParams.AprParam)) As String()
        Return params.Select(Function(x) x.Name & "=" & x.Value).ToArray
    End Function

    <Fact>
    Public Sub Params_text_splits_params_and_skip_items_and_error_params_come_by_message_type()
        ' Only the text after the first = is the value, so \A keeps 1=2. The comment line stays a
        ' param, the empty line is dropped, \C gets an empty value, and the skiplist line goes to
        ' AprSkipList. Skip items split on ::. always becomes ALWAYS, broken without = is dropped,
        ' and ONCE keeps its text but its ValueType reads NotSet.
        Dim params As New libParams(Lines("\A=1=2", ";note=x", "", "\skiplist=\A=always::broken::\B=ONCE", "\C"))
        Assert.Equal({"\A=1=2", ";note=x", "\C="}, Pairs(params.AprParams))
        Assert.Equal({"\A=ALWAYS", "\B=ONCE"}, params.AprSkipList.Select(Function(x) x.Name & "=" & x.Value))
        Assert.Equal({"ALWAYS", "NotSet"}, params.AprSkipList.Select(Function(x) x.ValueType.ToString))

        TestDb.InEmptyDb("mySql", AddressOf CheckErrorParams)
    End Sub

    Private Shared Sub CheckErrorParams()
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, False, False)
        AddParams("", ParamsTypes.ErrorParams, Lines("\Error=1", ";comment", "\skiplist=\Error=ALWAYS"))
        AddParams("", ParamsTypes.Params, "\Other=1")

        ' Only the ErrorParams row comes back, and unlike the text constructor this drops the
        ' comment line.
        Dim params As libParams = libParams.GetParams(MessageTypes.NotSet)
        Assert.Equal({"\Error=1"}, Pairs(params.AprParams))
        Assert.Equal("\Error", params.AprSkipList.Single.Name)
    End Sub

    <Fact>
    Public Sub Scheme_params_override_editor_params_then_group_params_with_the_base_params_expanded()
        TestDb.InEmptyDb("mySql", AddressOf CheckSchemeParams)
    End Sub

    Private Shared Sub CheckSchemeParams()
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Secondary, False, False)
        ' Editor params come first. Later rows replace values in place and append new names, so \B
        ' ends as group while MaxProxies and \D follow. The commented \C is dropped, and only the
        ' editor's skip item survives.
        AddParams("s1", ParamsTypes.EditorCustomParams, Lines("\A=editor", "\B=editor", "\skiplist=\A=ALWAYS"))
        AddParams("s1", ParamsTypes.Params, Lines("\B=scheme", "\System\MaxProxies=2", ";\C=comment"))
        TestDb.Insert(dbTables.ninja_groups, "GUID", "g1", "SchemeGUID", "s1", "params", Lines("\B=group", "\D=group"), "Deleted", 0)

        Dim params As libParams = libParams.GetParams("s1", "g1")
        Assert.Equal({"\A=editor", "\B=group", "\System\MaxProxies=2", "\D=group"}, Pairs(params.AprParams))
        Assert.Equal("\A", params.AprSkipList.Single.Name)
        Assert.Equal({"System", "AccountManagment_0", "AccountManagment_1"}, params.BaseParams.Params.Groups.Select(Function(x) x.GroupId))
        Assert.Equal({"\System\MaxProxies=1", "\System\AutoUpdate=1", "\System\WelcomeText=Welcome",
                      "\Accounts\Account_0\DisplayName=", "\Accounts\Account_0\Username=", "\Accounts\Account_0\Password=",
                      "\Accounts\Account_1\DisplayName=", "\Accounts\Account_1\Username=", "\Accounts\Account_1\Password="}, Pairs(params.BaseParams.AprParams))

        Assert.Equal({"\B=scheme", "\System\MaxProxies=2"}, Pairs(libParams.GetParams("s1").AprParams.Skip(1).ToList))
        ' s1 sets \System\MaxProxies=2 and has two account groups; s2 sets nothing and has one.
        Assert.Equal(1, libParams.GetParams("s2").BaseParams.Params.Groups.Where(Function(x) x.IsAccountManagment).Count)
        ' An empty scheme gives no params and no BaseParams at all.
        Dim empty As libParams = libParams.GetParams("")
        Assert.Empty(empty.AprParams)
        Assert.Null(empty.BaseParams)

        params.AprParams.Add(New libParams.AprParam("\Accounts\Account_1\Username=bob"))
        ' Merging puts the base params first in base order and takes MaxProxies=2 and Username=bob
        ' from the list. The skip list then starts with \System\AutoUpdate, an empty name and
        ' \System\WelcomeText, and holds no item for the Username given a value.
        params.ConcatXmlParamsAndSkips()
        Assert.Equal({"\System\MaxProxies=2", "\System\AutoUpdate=1"}, Pairs(params.AprParams.Take(2).ToList))
        Assert.Equal({"\Accounts\Account_1\DisplayName=", "\Accounts\Account_1\Username=bob"}, Pairs(params.AprParams.Skip(7).Take(2).ToList))
        Assert.DoesNotContain("\Accounts\Account_1\Username", params.AprSkipList.Select(Function(x) x.Name))
        Assert.Equal({"\System\AutoUpdate", "", "\System\WelcomeText"}, params.AprSkipList.Take(3).Select(Function(x) x.Name))
    End Sub

    <Fact>
    Public Sub Editing_rules_change_the_lists_as_their_comments_say()
        Dim params As New libParams(Lines("\A=1", "\B=true", "\C", "\skiplist=\A=ALWAYS::\B=ALWAYS"))

        ' Lookups ignore the name's case. The instance method gives "" for a missing name, while
        ' the shared one gives Nothing for \C. ParamValueIsTrue accepts 1 and true.
        Assert.Equal("1", params.GetParamValue("\a"))
        Assert.Equal("", params.GetParamValue("\missing"))
        Assert.Null(libParams.GetParamValue(params.AprParams, "\C"))
        Assert.True(params.ParamValueIsTrue("\A"))
        Assert.True(libParams.ParamValueIsTrue(params.AprParams, "\b"))
        Assert.False(params.ParamValueIsTrue("\C"))

        ' Of the names the list lacks, only \F, set with the fourth argument True, is added;
        ' \missing, \E and ConcatParams' \G are not. \C takes 3, and OverrideParams matches \b to
        ' \B and appends \H.
        params.SetParamValue("\missing", "x")
        params.SetParamValue("\A", "2")
        params.SetParamValue("\B", "no", False, True)
        params.SetParamValue("\E", "5", True, False)
        params.SetParamValue("\F", "6", False, True)
        params.ConcatParams(New List(Of libParams.AprParamExtended) From {New libParams.AprParamExtended("\C", "3", True, False), New libParams.AprParamExtended("\G", "7", False, False)})
        libParams.OverrideParams(params.AprParams, New List(Of libParams.AprParam) From {New libParams.AprParam("\b=over"), New libParams.AprParam("\H=8")})
        Assert.Equal({"\A=2", "\B=over", "\C=3", "\F=6", "\H=8"}, Pairs(params.AprParams))

        ' After these edits \A and \B keep ALWAYS and \C is gone. ConcatSkips adds \D, turning its
        ' always into ALWAYS.
        params.SetSkipValue("\A", SkipListValue.NotSet, True, False)
        params.SetSkipValue("\C", SkipListValue.ALWAYS, False, True)
        params.SetSkipValue("\B", SkipListValue.NotSet, False, False)
        params.RemoveSkipItem("\B", SkipListValue.NotSet)
        params.RemoveSkipItem("\C", SkipListValue.ALWAYS)
        params.ConcatSkips(New List(Of libParams.AprSkip) From {New libParams.AprSkip("\D", "always"), New libParams.AprSkip("\A", SkipListValue.ALWAYS)})
        Assert.Equal({"\A=ALWAYS", "\B=ALWAYS", "\D=ALWAYS"}, params.AprSkipList.Select(Function(x) x.Name & "=" & x.Value))

        ' ToString writes the skip items joined by ::, then | and the params joined by |.
        Assert.Equal("\A=ALWAYS::\B=ALWAYS::\D=ALWAYS|\A=2|\B=over|\C=3|\F=6|\H=8", params.ToString)
    End Sub

End Class
