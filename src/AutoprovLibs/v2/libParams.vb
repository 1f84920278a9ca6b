' Loads, merges and edits the named provisioning parameters of a scheme. Each parameter is a
' name=value AprParam, and a separate skip list maps names to SkipListValue entries read from a
' "\skiplist=" line. GetParams(schemeGUID, groupGUID) layers database text in order: editor custom
' params, then scheme params, then group params, with each later layer overwriting values by name.
' It then reads the base_params XML form description and expands its account group once per proxy.
' Instance methods look up, set and merge parameters and skips, ConcatXmlParamsAndSkips reshapes
' both lists to follow the XML groups, and ToString flattens them into one "|"-joined string.
Imports System.Xml.Serialization
Imports AutoprovConsts
Imports HelpersAutoprov.Enums
Imports HelpersObnorelPublic


Namespace AutoprovLibs.v2
''' <summary>
''' Holds the working parameter list, the skip list and, when loaded through GetParams(schemeGUID,
''' groupGUID), the parsed base XML. The instance methods below assume AprParams and AprSkipList are
''' non-Nothing, which the parameterless constructor does not ensure.
''' </summary>
Public Class libParams
    ''' <summary>
    ''' Leaves all three lists unset; GetParams fills AprParams and AprSkipList through an object
    ''' initializer instead.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Parses newline-separated database text. A line starting with "\skiplist=" in any case holds
    ''' "::"-separated name=value skip entries, so "\skiplist=A=ALWAYS::junk" yields one AprSkip for
    ''' A, since entries without "=" are dropped. Every other non-empty line becomes an AprParam.
    ''' Unlike GetParams, lines beginning with ";" are kept here as parameters.
    ''' </summary>
    Public Sub New(dbParams As String)
        AprParams = New List(Of AprParam)
        AprSkipList = New List(Of AprSkip)
        For Each paramLine As String In Split(dbParams, Environment.NewLine)
            ' In VB, `> ""` is false for both an empty string and Nothing, so blank lines between
            ' entries are ignored.
            If paramLine > "" Then
                If paramLine.StartsWith("\skiplist=", StringComparison.InvariantCultureIgnoreCase) Then
                    Dim listStr As String = paramLine.Substring("\skiplist=".Length)
                    For Each skipItem As String In Split(listStr, "::")
                        If skipItem > "" AndAlso skipItem.IndexOf("=") > -1 Then
                            AprSkipList.Add(New AprSkip(skipItem))
                        End If
                    Next
                Else
                    AprParams.Add(New AprParam(paramLine))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Container for the types that XmlSerializer maps the base_params.xml document onto.
    ''' </summary>
    Public Class Structures
        ''' <summary>
        ''' Root of the deserialized form description. AprParams is not mapped from the XML;
        ''' ReadBaseParams fills it with one entry per enabled, editable parameter.
        ''' </summary>
        Public Class BaseParams
            <XmlElement("xwcg_params")>
            Public Property Params As xwcg_params
            <XmlArray("xwcg_lists")>
            <XmlArrayItem("xwcg_list")>
            Public Property Lists As List(Of xwcg_list)

            Public Property AprParams As List(Of AprParam)


            ''' <summary>
            ''' The numeric strings in the XML correspond to these members, but ReadBaseParams sets
            ''' the enum properties from the raw integer attributes with Enum.TryParse rather than
            ''' reading them directly.
            ''' </summary>
            Public Class Enums
                Public Enum xwcg_param_type
                    <XmlEnum("0")>
                    NotSet = 0

                    <XmlEnum("1")>
                    TextBox = 1

                    <XmlEnum("2")>
                    CheckBox = 2

                    <XmlEnum("3")>
                    DropDownList = 3

                    <XmlEnum("4")>
                    Password = 4

                    <XmlEnum("5")>
                    TextBoxFile = 5

                    <XmlEnum("9")>
                    TextArea = 9

                    <XmlEnum("10")>
                    DoesNotShowTheForObject = 10

                    <XmlEnum("11")>
                    EmptySeparatorRow = 11

                    <XmlEnum("12")>
                    LineSeparatorRow = 12

                    <XmlEnum("13")>
                    TextSeperator = 13
                End Enum

                Public Enum xwcg_param_data_type
                    <XmlEnum("0")>
                    NotSet = 0

                    <XmlEnum("1")>
                    [String] = 1

                    <XmlEnum("2")>
                    [Integer] = 2

                    <XmlEnum("3")>
                    [Boolean] = 3
                End Enum

                Public Enum xwcg_baseparams_radiobox_type
                    <XmlEnum("1")>
                    Always = 1

                    <XmlEnum("2")>
                    DontUseIfExists = 2

                    <XmlEnum("3")>
                    UseIfDoesNotExists = 3

                    <XmlEnum("4")>
                    PhoneValue = 4

                    <XmlEnum("5")>
                    DefaultValue = 5
                End Enum
            End Class

            Public Class xwcg_params
                <XmlArray("xwcg_baseparams")>
                <XmlArrayItem("xwcg_baseparams_radiobox")>
                Public Property RadioBoxes As List(Of xwcg_baseparams_radiobox)

                <XmlElement("xwcg_group")>
                Public Property Groups As List(Of xwcg_group)
            End Class

            Public Class xwcg_baseparams_radiobox
                <XmlAttribute("enabled")>
                Public Property Enabled As Boolean
                <XmlAttribute("type")>
                Public Property tempType As Integer

                ''' <summary>
                ''' Filled from the raw tempType attribute by ReadBaseParams, e.g. type="2" gives
                ''' DontUseIfExists.
                ''' </summary>
                Public Property Type As Enums.xwcg_baseparams_radiobox_type
            End Class

            ''' <summary>
            ''' A form group of parameters. Clone is a shallow MemberwiseClone, so the per-account
            ''' copies made by ReadBaseParams share the same Params and codec list objects with the
            ''' template. Account-specific names are therefore built at output time from
            ''' AccountManagmentIndex rather than stored on each param.
            ''' </summary>
            Public Class xwcg_group
                Implements ICloneable
                Public Function Clone() As Object Implements ICloneable.Clone
                    Return MemberwiseClone()
                End Function
                ''' <summary>
                ''' ReadBaseParams assigns this for every group except the account template and its
                ''' copies.
                ''' </summary>
                Public Property ID As String
                <XmlAttribute("enabled")>
                Public Property Enabled As Boolean
                <XmlAttribute("isBrand")>
                Public Property IsBrand As Boolean
                <XmlAttribute("groupId")>
                Public Property GroupId As String
                <XmlAttribute("groupLabel")>
                Public Property GroupLabel As String
                <XmlElement("xwcg_param")>
                Public Property Params As List(Of xwcg_param)
                <XmlArray("xwcg_codecs")>
                <XmlArrayItem("xwcg_codec")>
                Public Property AudioCodecs As List(Of xwcg_codec)
                <XmlArray("xwcg_video_codecs")>
                <XmlArrayItem("xwcg_video_codec")>
                Public Property VideoCodecs As List(Of xwcg_codec)
                ''' <summary>
                ''' Set only on the per-account copies made by ReadBaseParams. AccountManagmentIndex
                ''' is the zero-based account number used to build "\Accounts\Account_n\" names.
                ''' </summary>
                Public Property IsAccountManagment As Boolean
                Public Property AccountManagmentIndex As Integer

                ''' <summary>
                ''' One form field. Value holds "name=value" text that ReadBaseParams splits into
                ''' ParamName and ParamValue, and Type and DataType come from the numeric tempType
                ''' and tempDataType attributes.
                ''' </summary>
                Public Class xwcg_param
                    Public Property ID() As String
                    <XmlAttribute("enabled")>
                    Public Property Enabled As Boolean
                    <XmlAttribute("type")>
                    Public Property tempType As UInt16
                    <XmlAttribute("data_type")>
                    Public Property tempDataType() As Integer
                    <XmlAttribute("disable_radio")>
                    Public Property DisableRadio() As Integer
                    <XmlAttribute("xwcg_list")>
                    Public Property XWCGList() As String
                    <XmlAttribute("label")>
                    Public Property Label() As String
                    <XmlAttribute("value")>
                    Public Property Value As String
                    <XmlText()> ' СUSTOM PARSING
                    Public Property CDATA As String

                    <XmlAttribute("width")>
                    Public Property Width As Integer
                    <XmlAttribute("height")>
                    Public Property Height As Integer
                    <XmlAttribute("maxLength")>
                    Public Property MaxLength As Integer
                    ''' <summary>
                    ''' Derived fields, not read from attributes; ReadBaseParams fills them after
                    ''' deserialization.
                    ''' </summary>
                    Public Property ParamName As String
                    Public Property ParamValue As String

                    Public Property Type As Enums.xwcg_param_type
                    Public Property DataType As Enums.xwcg_param_data_type
                End Class

                Public Class xwcg_codec
                    <XmlAttribute("enabled")>
                    Public Property Enabled As Boolean
                    <XmlAttribute("position")>
                    Public Property Position As Integer
                    <XmlAttribute("code")>
                    Public Property Code As Integer
                    <XmlAttribute("name")>
                    Public Property Name As String
                End Class
            End Class

            ''' <summary>
            ''' Named value/text option list read from the xwcg_lists element.
            ''' </summary>
            Public Class xwcg_list
                <XmlAttribute("name")>
                Public Property Name As String
                <XmlElement("list_item")>
                Public Property ListItems As List(Of xwcg_list_item)

                Public Class xwcg_list_item
                    <XmlAttribute("value")>
                    Public Property Value As String
                    <XmlAttribute("text")>
                    Public Property Text As String
                End Class
            End Class
        End Class
    End Class

    ''' <summary>
    ''' One name/value parameter. The string constructor splits at the first "=" only, so "a=b=c"
    ''' gives Name "a" and Value "b=c". A line with no "=" becomes a name with Value Nothing, and
    ''' empty input leaves both unset. Type is set only for parameters built from the base XML.
    ''' </summary>
    Public Class AprParam
        Public Property Name As String
        Public Property Value As String
        Public Property Type As Structures.BaseParams.Enums.xwcg_param_type

        Public Sub New()

        End Sub
        Public Sub New(dbParamLine As String)
            If dbParamLine > "" Then
                If dbParamLine.IndexOf("=") > -1 Then
                    Name = dbParamLine.Substring(0, dbParamLine.IndexOf("="))
                    Value = dbParamLine.Substring(dbParamLine.IndexOf("=") + 1)
                Else
                    Name = dbParamLine
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Carries per-item merge flags consumed by ConcatParams: OverwiteExistingValue governs a name
    ''' that already exists, and AppendParamIfNotExists governs a missing one.
    ''' </summary>
    Public Class AprParamExtended
        Public Property Name As String
        Public Property Value As String
        Public Property OverwiteExistingValue As Boolean
        Public Property AppendParamIfNotExists As Boolean

        Public Sub New(_name As String, _value As String, _overwiteExistingValue As Boolean, _appendParamIfNotExists As Boolean)
            Name = _name
            Value = _value
            OverwiteExistingValue = _overwiteExistingValue
            AppendParamIfNotExists = _appendParamIfNotExists
        End Sub
    End Class
    ''' <summary>
    ''' A skip-list entry whose Value mirrors ValueType. When the text names a SkipListValue member
    ''' in any case, it is rewritten as the upper-case member name, so "always" becomes "ALWAYS".
    ''' Text that does not parse stays as given, and ValueType keeps its default.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1024")>
    Public Class AprSkip
        Public Property Name As String
        Public Property Value As String
        Public Property ValueType As SkipListValue

        Public Sub New(_name As String, _value As String)
            Name = _name
            Value = _value
            If [Enum].TryParse(Value, True, ValueType) Then
                Value = [Enum].GetName(GetType(SkipListValue), ValueType).ToUpper()
            End If
        End Sub
        ''' <summary>
        ''' Builds Value from the enum, so both fields agree from the start.
        ''' </summary>
        Public Sub New(_name As String, _valueType As SkipListValue)
            Name = _name
            Value = [Enum].GetName(GetType(SkipListValue), _valueType).ToUpper()
            ValueType = _valueType
        End Sub
        ''' <summary>
        ''' Splits at the first "=" like AprParam, but input lacking "=" leaves every field unset
        ''' instead of producing a name-only entry.
        ''' </summary>
        Public Sub New(dbParamSkipLine As String)
            If dbParamSkipLine > "" AndAlso dbParamSkipLine.IndexOf("=") > -1 Then
                Name = dbParamSkipLine.Substring(0, dbParamSkipLine.IndexOf("="))
                Value = dbParamSkipLine.Substring(dbParamSkipLine.IndexOf("=") + 1)
                If [Enum].TryParse(Value, True, ValueType) Then
                    Value = [Enum].GetName(GetType(SkipListValue), ValueType).ToUpper()
                End If
            End If
        End Sub
    End Class

#Region "base_params"
#Region "COMMON params"
    ''' <summary>
    ''' Joined with a fixed directory in ReadBaseParams; no other location is searched.
    ''' </summary>
    Private Const _baseParamsFileName As String = "base_params.xml"

#Region "Structs"


#End Region

    ''' <summary>
    ''' Processes the base XML in a fixed order: deserialize, convert numeric types, split values,
    ''' assign group IDs, expand the account template into maxProxies copies, and finally collect
    ''' AprParams. The expansion must come before the collection, since only the copies carry
    ''' IsAccountManagment and an index. A read error is rethrown to the caller.
    ''' </summary>
    Private Shared Function ReadBaseParams(maxProxies As Integer) As Structures.BaseParams
        ' Only these field kinds yield parameters. Separator, NotSet and DoesNotShowTheForObject
        ' fields are excluded at collection.
        Dim paramTypes As Structures.BaseParams.Enums.xwcg_param_type() = {Structures.BaseParams.Enums.xwcg_param_type.TextBox, Structures.BaseParams.Enums.xwcg_param_type.Password, Structures.BaseParams.Enums.xwcg_param_type.CheckBox, Structures.BaseParams.Enums.xwcg_param_type.DropDownList, Structures.BaseParams.Enums.xwcg_param_type.TextBoxFile, Structures.BaseParams.Enums.xwcg_param_type.TextArea}
        Dim fileName As String = IO.Path.Combine("C:\NinjaAutoprovAppData\", _baseParamsFileName)

        Dim readFileError As Exception = Nothing
        Dim xmlContent As String = InOut.ReadTextData(fileName, readFileError)
        If readFileError IsNot Nothing Then Throw readFileError

        Dim baseParams As Structures.BaseParams = HelpersObnorelPublic.Data.XMLtoGeneric(Of Structures.BaseParams)(xmlContent, "xwcg", Nothing)

        For Each radiobox In baseParams.Params.RadioBoxes
            ' Enum.TryParse on the number as text sets the enum, e.g. type="9" gives TextArea.
            [Enum].TryParse(CStr(radiobox.tempType), radiobox.Type)
        Next

        For Each grp In baseParams.Params.Groups
            For Each prm In grp.Params
                [Enum].TryParse(CStr(prm.tempType), prm.Type)
                [Enum].TryParse(CStr(prm.tempDataType), prm.DataType)

                ' Split cuts at every "=", so only the text between the first and second "="
                ' becomes ParamValue: value="\X\Y=1=2" gives ParamName "\X\Y" and ParamValue "1".
                ' A value with no "=" leaves ParamValue unset.
                Dim p = Split(prm.Value, "=")
                prm.ParamName = p(0)
                ' TextArea fields take their value from the element text rather than the value
                ' attribute, so multi-line content is kept whole.
                If prm.Type = Structures.BaseParams.Enums.xwcg_param_type.TextArea Then
                    prm.ParamValue = prm.CDATA
                Else
                    If p.Length > 1 Then
                        prm.ParamValue = p(1)
                    End If
                End If
            Next
        Next

        ' The account template is excluded here, and its copies, created below, receive no ID from
        ' this loop.
        For Each grp In baseParams.Params.Groups.FindAll(Function(x) x.GroupId <> "AccountManagment")
            grp.ID = Common.NewGUID(16)
        Next

        ' Only the first matching group serves as the template. With maxProxies 3, GroupId
        ' "AccountManagment" and label "Account ", this appends AccountManagment_0 to
        ' AccountManagment_2, labelled "Account 0" to "Account 2", at the end of the list and then
        ' removes the template, so account groups follow all the others.
        Dim groupAccountManagment As Structures.BaseParams.xwcg_group = baseParams.Params.Groups.Find(Function(x) Common.StringsEqual(x.GroupId, "AccountManagment"))
        If groupAccountManagment IsNot Nothing Then
            Dim accountManagmentId As String = groupAccountManagment.GroupId
            Dim accountManagmentLabel As String = groupAccountManagment.GroupLabel
            For n As Integer = 0 To maxProxies - 1
                Dim groupAM As Structures.BaseParams.xwcg_group = DirectCast(groupAccountManagment.Clone, Structures.BaseParams.xwcg_group)
                groupAM.GroupId = String.Format("{0}_{1}", accountManagmentId, n)
                groupAM.GroupLabel = String.Format("{0}{1}", accountManagmentLabel, n)
                groupAM.IsAccountManagment = True
                groupAM.AccountManagmentIndex = n

                ' The loop runs on a counter, not on Groups, so adding to the list here does not
                ' disturb any enumeration.
                baseParams.Params.Groups.Add(groupAM)
            Next
            baseParams.Params.Groups.Remove(groupAccountManagment)
        End If

        For Each group In baseParams.Params.Groups.FindAll(Function(x) x.Enabled)
            ' Keeps enabled params with a non-empty name and an editable type. Disabled groups
            ' contribute nothing.
            For Each prm In group.Params.FindAll(Function(x) x.Enabled And x.ParamName > "" And Array.IndexOf(paramTypes, x.Type) > -1)
                Dim paramName As String = prm.ParamName
                If group.IsAccountManagment Then
                    ' Cuts off as many leading characters as "\Accounts\Account\" has and prefixes
                    ' the indexed path, so "\Accounts\Account\User" in copy 2 becomes
                    ' "\Accounts\Account_2\User". Names are expected to start with that prefix.
                    paramName = String.Format("\Accounts\Account_{0}\", group.AccountManagmentIndex) & prm.ParamName.Substring("\Accounts\Account\".Length)
                End If
                baseParams.AprParams.Add(New AprParam With {.Name = paramName, .Value = prm.ParamValue, .Type = prm.Type})
            Next
        Next

        Return baseParams
    End Function


#End Region

#Region "FromCustomers"

#End Region

#Region "FromSchemeGUID"
    ''' <summary>
    ''' Merges by name. A matching entry gets the new Value with its Type untouched, and an
    ''' unmatched item is appended as the same object. Later duplicates in overrideParams win,
    ''' because the first is added and then overwritten; an empty overrideParams leaves params
    ''' unchanged.
    ''' </summary>
    Public Shared Sub OverrideParams(ByRef params As List(Of AprParam), overrideParams As List(Of AprParam))
        For Each item In overrideParams
            Dim findItem As AprParam = params.Find(Function(x) Common.StringsEqual(x.Name, item.Name))
            If findItem Is Nothing Then
                params.Add(item)
            Else
                findItem.Value = item.Value
            End If
        Next
    End Sub
#End Region

#Region "Родные"
    ''' <summary>
    ''' Returns the first match's Value, which is Nothing for a name-only line, or "" when no name
    ''' matches, so an empty value and a missing name look alike to callers.
    ''' </summary>
    Public Shared Function GetParamValue(params As List(Of AprParam), paramName As String) As String
        Dim par = params.Find(Function(x) Common.StringsEqual(x.Name, paramName))
        If par IsNot Nothing Then
            Return par.Value
        End If
        Return ""
    End Function
    ''' <summary>
    ''' True only for a Value equal to "1" or matching "true" through Common.StringsEqual. A missing
    ''' name, "0", "yes" or any other text yields False.
    ''' </summary>
    Public Shared Function ParamValueIsTrue(params As List(Of AprParam), paramName As String) As Boolean
        Dim par = params.Find(Function(x) Common.StringsEqual(x.Name, paramName))
        If par IsNot Nothing Then
            Return par.Value = "1" Or Common.StringsEqual(par.Value, "true")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Set only by GetParams(schemeGUID, groupGUID) for a non-empty scheme; ConcatXmlParamsAndSkips
    ''' needs it.
    ''' </summary>
    Public Property BaseParams As Structures.BaseParams
    Public Property AprParams As List(Of AprParam)
    Public Property AprSkipList As List(Of AprSkip)

    ''' <summary>
    ''' Same lookup rules as the shared overload, applied to this instance's AprParams.
    ''' </summary>
    Public Function GetParamValue(paramName As String) As String
        Dim par = AprParams.Find(Function(x) Common.StringsEqual(x.Name, paramName))
        If par IsNot Nothing Then
            Return par.Value
        End If
        Return ""
    End Function
    Public Function ParamValueIsTrue(paramName As String) As Boolean
        Dim par = AprParams.Find(Function(x) Common.StringsEqual(x.Name, paramName))
        If par IsNot Nothing Then
            Return par.Value = "1" Or Common.StringsEqual(par.Value, "true")
        End If
        Return False
    End Function
    ''' <summary>
    ''' Only updates an existing name; a missing name is silently ignored, and the four-argument
    ''' overload is needed to append.
    ''' </summary>
    Public Sub SetParamValue(paramName As String, value As String)
        Dim par = AprParams.Find(Function(x) Common.StringsEqual(x.Name, paramName))
        If par IsNot Nothing Then
            par.Value = value
        End If
    End Sub
    ''' <summary>
    ''' For a missing name with appendIfNotExists False, nothing happens; for an existing name with
    ''' overwiteIfExists False, the old value is kept.
    ''' </summary>
    Public Sub SetParamValue(paramName As String, value As String, overwiteIfExists As Boolean, appendIfNotExists As Boolean)
        Dim par = AprParams.Find(Function(x) Common.StringsEqual(x.Name, paramName))
        If par Is Nothing Then
            If appendIfNotExists Then
                AprParams.Add(New AprParam With {.Name = paramName, .Value = value})
            End If
        Else
            If overwiteIfExists Then
                par.Value = value
            End If
        End If
    End Sub


    ''' <summary>
    ''' Mirrors the four-argument SetParamValue for skips. On overwrite, Value is rewritten from the
    ''' enum so it stays consistent with ValueType.
    ''' </summary>
    Public Sub SetSkipValue(paramName As String, skipValueType As SkipListValue, overwiteIfExists As Boolean, appendIfNotExists As Boolean)
        Dim ski = AprSkipList.Find(Function(x) Common.StringsEqual(x.Name, paramName))
        If ski Is Nothing Then
            If appendIfNotExists Then
                AprSkipList.Add(New AprSkip(paramName, skipValueType))
            End If
        Else
            If overwiteIfExists Then
                ski.ValueType = skipValueType
                ski.Value = [Enum].GetName(GetType(SkipListValue), skipValueType).ToUpper
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes every entry matching both the name and the given type, so a same-named entry of
    ''' another type stays.
    ''' </summary>
    Public Sub RemoveSkipItem(paramName As String, skipValueType As SkipListValue)
        AprSkipList.RemoveAll(Function(x) x.ValueType = skipValueType And Common.StringsEqual(x.Name, paramName))
    End Sub

    ''' <summary>
    ''' Builds an instance from the error params stored for a message type, with no scheme. Lines
    ''' starting with ";" are skipped as comments, and BaseParams is left unset.
    ''' </summary>
    Public Shared Function GetParams(messageType As MessageTypes) As libParams
        Dim params As New libParams With {.AprParams = New List(Of AprParam), .AprSkipList = New List(Of AprSkip)}

        Dim dbParams As String = Queries.Params.GetParams("", "", ParamsTypes.ErrorParams, messageType) ' получение params из БД по schemeGUID (GetParams paramsGroupCode="")
        For Each paramLine As String In Split(dbParams, Environment.NewLine)
            If paramLine > "" AndAlso Not paramLine.StartsWith(";") Then
                If paramLine.StartsWith("\skiplist=", StringComparison.InvariantCultureIgnoreCase) Then
                    Dim listStr As String = paramLine.Substring("\skiplist=".Length)
                    For Each skipItem As String In Split(listStr, "::")
                        If skipItem > "" AndAlso skipItem.IndexOf("=") > -1 Then
                            params.AprSkipList.Add(New AprSkip(skipItem))
                        End If
                    Next
                Else
                    params.AprParams.Add(New AprParam(paramLine))
                End If
            End If
        Next
        Return params
    End Function
    ''' <summary>
    ''' Shortcut with no group layer.
    ''' </summary>
    Public Shared Function GetParams(schemeGUID As String) As libParams
        Return GetParams(schemeGUID, "")
    End Function
    ''' <summary>
    ''' Базовые params из files и индивидуальные params из БД (подргуженные методом GetParams(String)),
    ''' а потом переопределенные params из конкретной группы.
    ''' </summary>
    Public Shared Function GetParams(schemeGUID As String, groupGUID As String) As libParams
        Dim params As New libParams With {.AprParams = New List(Of AprParam), .AprSkipList = New List(Of AprSkip)}
        ' An empty scheme yields empty lists and no BaseParams, without any database query.
        If schemeGUID = "" Then
            Return params
        End If

        ' First layer: the editor custom params are the only source read here whose "\skiplist="
        ' line is parsed into skips.
        Dim dbEdtorCustomParams As String = Queries.Params.GetParams(schemeGUID, "", ParamsTypes.EditorCustomParams, MessageTypes.NotSet) ' получение params из БД по schemeGUID (GetParams paramsGroupCode="")
        For Each paramLine As String In Split(dbEdtorCustomParams, Environment.NewLine)
            If paramLine > "" AndAlso Not paramLine.StartsWith(";") Then
                If paramLine.StartsWith("\skiplist=", StringComparison.InvariantCultureIgnoreCase) Then
                    Dim listStr As String = paramLine.Substring("\skiplist=".Length)
                    For Each skipItem As String In Split(listStr, "::")
                        If skipItem > "" AndAlso skipItem.IndexOf("=") > -1 Then
                            params.AprSkipList.Add(New AprSkip(skipItem))
                        End If
                    Next
                Else
                    params.AprParams.Add(New AprParam(paramLine))
                End If
            End If
        Next

        Dim aprParams As New List(Of AprParam)
        ' Second layer: plain scheme params with no skip-list handling, so a "\skiplist=" line
        ' here becomes an ordinary parameter named "\skiplist".
        Dim aprParamsStr As String = Queries.Params.GetParams(schemeGUID, "", ParamsTypes.Params, MessageTypes.NotSet) ' получение params из БД по schemeGUID (GetParams paramsGroupCode="")
        For Each paramLine As String In Split(aprParamsStr, Environment.NewLine)
            If paramLine > "" AndAlso Not paramLine.StartsWith(";") Then
                aprParams.Add(New AprParam(paramLine))
            End If
        Next
        OverrideParams(params.AprParams, aprParams)

        ' Third layer, applied last, so group values win over scheme and editor values.
        If groupGUID > "" Then
            Dim groupAprParams As New List(Of AprParam)
            Dim aprParamsGroupStr As String = Queries.Params.GetGroupParams(groupGUID) ' получение params из БД в GROUP
            For Each paramLine As String In Split(aprParamsGroupStr, Environment.NewLine)
                If paramLine > "" AndAlso Not paramLine.StartsWith(";") Then
                    groupAprParams.Add(New AprParam(paramLine))
                End If
            Next
            OverrideParams(params.AprParams, groupAprParams)
        End If

        ' The proxy count comes from the merged parameters. A value that fails to parse sets
        ' maxProxies to 0 and Max lifts it back to 1, so "abc" or "-2" give one account group
        ' while "4" gives four.
        Dim maxProxies As Integer = 1
        Dim maxProxiesXml = params.AprParams.Find(Function(x) Common.StringsEqual(x.Name, "\System\MaxProxies"))
        If maxProxiesXml IsNot Nothing Then
            Integer.TryParse(maxProxiesXml.Value, maxProxies)
            maxProxies = Math.Max(maxProxies, 1)
        End If

        ' Loaded after all overrides, since the account expansion depends on maxProxies.
        params.BaseParams = ReadBaseParams(maxProxies)
        Return params
    End Function
#End Region

    ''' <summary>
    ''' Unlike OverrideParams, each item's own flags decide the outcome, and appended entries are
    ''' new AprParam objects with no Type.
    ''' </summary>
    Public Sub ConcatParams(paramsExtended As List(Of AprParamExtended))
        For Each item In paramsExtended
            Dim findItem As AprParam = AprParams.Find(Function(x) Common.StringsEqual(x.Name, item.Name))
            If findItem Is Nothing Then
                If item.AppendParamIfNotExists Then
                    AprParams.Add(New AprParam With {.Name = item.Name, .Value = item.Value})
                End If
            Else
                If item.OverwiteExistingValue Then
                    findItem.Value = item.Value
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Always applies: existing names get the incoming type and a regenerated Value, and missing
    ''' names are appended as new objects. An incoming Value that did not parse to an enum is
    ''' therefore not carried over.
    ''' </summary>
    Public Sub ConcatSkips(skips As List(Of AprSkip))
        For Each item In skips
            Dim findItem As AprSkip = AprSkipList.Find(Function(x) Common.StringsEqual(x.Name, item.Name))
            If findItem Is Nothing Then
                AprSkipList.Add(New AprSkip(item.Name, item.ValueType))
            Else
                findItem.ValueType = item.ValueType
                findItem.Value = [Enum].GetName(GetType(SkipListValue), item.ValueType).ToUpper
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces both lists entirely, in XML group order. Params absent from the XML are dropped and
    ''' the previous skip list is discarded. Every XML param with no stored value gets an ALWAYS
    ''' skip. An account group's params go by their account's name (\Accounts\Account_n\…).
    ''' Params of disabled groups are included, and a name repeated in the XML appears repeatedly.
    ''' </summary>
    Public Sub ConcatXmlParamsAndSkips()
        ' BaseParams must already be loaded, as GetParams(schemeGUID, groupGUID) does; if it is
        ' Nothing, reading its Params throws a NullReferenceException.
        Dim aprP As New List(Of AprParam)
        Dim aprS As New List(Of AprSkip)
        For Each grp In BaseParams.Params.Groups
            For Each prm In grp.Params
                ' Replace rewrites every occurrence of the prefix, whereas ReadBaseParams cuts by
                ' length; the two give the same name when it starts with the prefix.
                Dim paramName As String = If(grp.IsAccountManagment, prm.ParamName.Replace("\Accounts\Account\", String.Format("\Accounts\Account_{0}\", grp.AccountManagmentIndex)), prm.ParamName)
                Dim findParam As AprParam = AprParams.Find(Function(x) Common.StringsEqual(x.Name, paramName))
                If findParam Is Nothing Then
                    aprP.Add(New AprParam With {.Name = paramName, .Value = prm.ParamValue})
                    aprS.Add(New AprSkip(paramName, SkipListValue.ALWAYS))
                Else
                    ' The stored object is reused, keeping its current value and Type.
                    aprP.Add(findParam)
                End If
            Next
        Next
        AprParams = aprP
        AprSkipList = aprS
    End Sub

    ''' <summary>
    ''' Sorts both lists by name and stores the sorted lists back, so calling ToString reorders
    ''' AprParams and AprSkipList as a side effect. The first segment holds all skip entries as
    ''' name=Value joined by "::", followed by one name=value segment per parameter, all joined by
    ''' "|". For example, skip X=ALWAYS with params b=2 and a=1 gives "X=ALWAYS|a=1|b=2".
    ''' </summary>
    Public Overrides Function ToString() As String
        AprSkipList = AprSkipList.OrderBy(Function(x) x.Name).ToList
        AprParams = AprParams.OrderBy(Function(x) x.Name).ToList
        ' THE GREAT \SKIPLIST=
        Dim skipListItems As New ArrayList
        For Each item In AprSkipList
            skipListItems.Add(String.Format("{0}={1}", item.Name, item.Value))
        Next
        Dim aprParamsOut As New ArrayList
        aprParamsOut.Add(Common.ArrayToString(skipListItems, "::"))
        For Each item In AprParams
            aprParamsOut.Add(String.Format("{0}={1}", item.Name, item.Value))
        Next
        Return Common.ArrayToString(aprParamsOut, "|")
    End Function
#End Region

End Class
End Namespace
