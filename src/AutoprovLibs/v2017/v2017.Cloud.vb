Imports System.Web.HttpContext
Imports HelpersAutoprov
Imports HelpersObnorelPublic.HTTP

Namespace AutoprovLibs.v2017
''' <summary>
''' Groups everything one cloud licensing request needs: the wire enums and DTOs, validation
''' helpers, the request dispatcher in Services and the AES helpers that wrap both the incoming Data
''' parameter and the XML reply. Inside Cloud, the name Exception means the nested result class, not
''' System.Exception.
''' </summary>
Public Class Cloud

    ''' <summary>
    ''' InitResponseLicense uses this as the default for TrialExpiryDays. A license built by
    ''' InitResponseLicense and never passed to SetExipryDays therefore reports 7 trial days, for
    ''' example from PhoneStartup when no key exists.
    ''' </summary>
    Private Const pDefaultTrialDays As Integer = 7

#Region "Enums"
    Public Class Enums
        ''' <summary>
        ''' XmlEnum makes each member serialize as its numeric text, so RegisterPhone is written as
        ''' "6031" in the response XML rather than as its name.
        ''' </summary>
        Public Enum RequestType
            <Xml.Serialization.XmlEnum("0")>
            NotSet = 0
            <Xml.Serialization.XmlEnum("6021")>
            PhoneStartup = 6021
            <Xml.Serialization.XmlEnum("6031")>
            RegisterPhone = 6031
            <Xml.Serialization.XmlEnum("6041")>
            UnregisterPhone = 6041
            <Xml.Serialization.XmlEnum("6061")>
            CheckLicense = 6061
        End Enum
    End Class
#End Region

#Region "Request"
    ''' <summary>
    ''' Shape of the raw query string: requ selects the operation, and Data holds the Base64 AES
    ''' ciphertext of the real parameters.
    ''' </summary>
    Public Class Request
        Public Property requ As Cloud.Enums.RequestType
        ''' <summary>
        ''' The plaintext inside this field uses ";" between pairs instead of "&amp;". DoTask
        ''' converts it before parsing.
        ''' </summary>
        Public Property Data As String
    End Class
#End Region

#Region "Incoming Parameters"
    ''' <summary>
    ''' Parameter shapes for incoming requests. DoTask fills Licenscing from the decrypted Data
    ''' string by matching query keys to property names.
    ''' </summary>
    Public Class IncomingParams
        Public Class PhoneConfiguration
            Public Property sessionid As String
            Public Property bid As Integer
            Public Property pid As Integer
            Public Property lic As String
            Public Property prevlicid As String
            Public Property lcid As Integer
            Public Property id As String
            Public Property winuser As String
            Public Property workgroup As String
            Public Property domain As String
            Public Property comname As String
            Public Property pcip As String
            Public Property intusername As String
            Public Property intpassword As String
            Public Property akticketid As String
            Public Property user As String
            Public Property auth As String
            Public Property display As String
            Public Property password As String
            Public Property server_guid As String
        End Class

        ''' <summary>
        ''' Every field is whitespace-trimmed by Tools.ParseRequestData before validation. Numeric
        ''' fields that are absent stay 0, which DoTask treats as missing.
        ''' </summary>
        Public Class Licenscing
            Public Property SchemeGUID As String
            Public Property PartnerID As Integer
            Public Property MachineID As String
            Public Property PrevMachineID As String
            Public Property LCID As Integer
            Public Property CustomerNumber As String
            Public Property LicenseKey As String
            Public Property ParentWindow As String
            Public Property SessionID As String
            Public Property BrandID As Integer
        End Class

        Public Class CheckLicense
            Public Property aid As String
            Public Property licid As String
            Public Property lcid As String
            Public Property tagstr As String
            Public Property winuser As String
            Public Property localip As String
            Public Property vid As String
            Public Property user As String
            Public Property sessionid As String
        End Class
    End Class
#End Region

#Region "Exceptions"
    ''' <summary>
    ''' Result-error record sent in the response list. Code carries the numeric value and Message is
    ''' filled from the code name when it is empty. InnerException is of this same type, so chains
    ''' stay within the response model.
    ''' </summary>
    Public Class Exception
        ''' <summary>
        ''' The ranges follow how DoTask uses the codes: 1001 for an unknown request, 20xx for
        ''' missing input fields, 30xx for scheme and license lookups, 60xx for failed database
        ''' writes and 9999 for a caught external error.
        ''' </summary>
        Public Enum ExceptionCode
            <Xml.Serialization.XmlEnum("0")>
            NotSet = 0
            <Xml.Serialization.XmlEnum("1001")>
            Unknown_request_type = 1001

            <Xml.Serialization.XmlEnum("2011")>
            Empty_scheme_guid = 2011
            <Xml.Serialization.XmlEnum("2021")>
            Empty_machine_ID = 2021
            <Xml.Serialization.XmlEnum("2031")>
            BID_is_null = 2031
            <Xml.Serialization.XmlEnum("2041")>
            PID_is_null = 2041
            <Xml.Serialization.XmlEnum("2051")>
            LCID_is_null = 2051
            <Xml.Serialization.XmlEnum("2061")>
            License_key_is_null = 2061
            <Xml.Serialization.XmlEnum("2071")>
            Customer_number_is_null = 2071

            <Xml.Serialization.XmlEnum("3011")>
            Scheme_not_found = 3011
            <Xml.Serialization.XmlEnum("3013")>
            Scheme_not_active = 3013
            <Xml.Serialization.XmlEnum("3015")>
            Scheme_no_more_active = 3015
            <Xml.Serialization.XmlEnum("3031")>
            Brand_id_does_not_match = 3031
            <Xml.Serialization.XmlEnum("3051")>
            License_not_found = 3051
            <Xml.Serialization.XmlEnum("3055")>
            license_not_active = 3055
            <Xml.Serialization.XmlEnum("3057")>
            license_exipred = 3057
            <Xml.Serialization.XmlEnum("3071")>
            Customer_number_does_not_match = 3071
            <Xml.Serialization.XmlEnum("3081")>
            Max_number_of_licenses_reached = 3081
            <Xml.Serialization.XmlEnum("3091")>
            Phone_has_not_been_yet_registered = 3091
            <Xml.Serialization.XmlEnum("6021")>
            Could_not_save_registration_in_db = 6021
            <Xml.Serialization.XmlEnum("6023")>
            Could_not_save_unregistration_in_db = 6023
            <Xml.Serialization.XmlEnum("9999")>
            External_exception = 9999
        End Enum
        Public Property Code As ExceptionCode
        Public Property Message As String
        Public Property InnerException As Exception
    End Class
#End Region

#Region "Response data"
    ''' <summary>
    ''' Root object serialized as "EnterpriseCloudResponse". It echoes the request type, both as a
    ''' number and by name, the parsed request data, all collected errors and the license result.
    ''' The license result is Nothing when validation stopped the request before any lookup.
    ''' </summary>
    Public Class Response_Licensing
        Public Property RequestType As Cloud.Enums.RequestType
        Public Property RequestTypeString As String
        Public Property RequestData As IncomingParams.Licenscing
        ''' <summary>
        ''' Errors are accumulated rather than thrown, so one response can report several, for
        ''' example a missing scheme GUID and a missing machine ID together.
        ''' </summary>
        Public Property Exceptions As List(Of Exception)
        Public Property licenseData As License
        Public Class License
            Class Enums
                Enum PhoneStatus
                    Registered = 0
                    Unregistered = 1
                End Enum
            End Class
            ''' <summary>
            ''' One configuration entry returned to the phone. Skip is either empty, the value given
            ''' for this name in the profile's \skiplist entry, or "ALWAYS" for values that come
            ''' from the license code.
            ''' </summary>
            Class Param
                Property Name As String
                Property Value As String
                Property Skip As String
            End Class
            Public Property SchemeGUID As String
            Public Property MachineID As String
            Public Property BrandID As Integer
            Public Property IsActive As Boolean
            Public Property IsTrial As Boolean
            Public Property LicenseKey As String
            Public Property CustomerNumber As String
            Public Property InvoiceNumber As String
            ''' <summary>
            ''' Dates use 1899-12-31 as the "not set" value throughout this class. Checks elsewhere
            ''' test Year &gt; 1899 instead of comparing against Nothing.
            ''' </summary>
            Public Property LicenseDate As Date
            Public Property ValidUntil As Date
            Public Property NumberOfLicenses As Integer
            Public Property TrialRequestedOn As Date
            ''' <summary>
            ''' These three hold the remaining trial time split into days, hours and minutes,
            ''' computed by Tools.SetExipryDays. They can be negative once the trial end has passed.
            ''' </summary>
            Public Property TrialExpiryDays As Integer
            Public Property TrialExpiryHours As Integer
            Public Property TrialExpiryMinutes As Integer
            Public Property Registered As Boolean
            Public Property ActionRegistrationSuccess As Boolean
            Public Property ActionUnregistrationSuccess As Boolean
            Public Property ActionLicenseCheckSuccess As Boolean
            Public Property RegisteredPhones As Integer
            ''' <summary>
            ''' Created empty with every instance, so SetPhoneLicense can Add to it without a null
            ''' check.
            ''' </summary>
            Public Property Params As New List(Of Param)
        End Class
    End Class
#End Region

#Region "Tools"
    Public Class Tools

        ''' <summary>
        ''' Normalizes request fields in place before any check runs. VB's Trim turns Nothing into
        ''' "", so later comparisons against "" also catch absent fields.
        ''' </summary>
        Public Shared Sub ParseRequestData(ByRef data As IncomingParams.Licenscing)
            data.MachineID = Trim(data.MachineID)
            data.PrevMachineID = Trim(data.PrevMachineID)
            data.SchemeGUID = Trim(data.SchemeGUID)
            data.CustomerNumber = Trim(data.CustomerNumber)
            data.LicenseKey = Trim(data.LicenseKey)

            ' The VB comparison treats Nothing as "", so StartsWith is only reached on a non-empty
            ' value. Only the first "7107-" is removed, so "7107-4060000" becomes "4060000".
            If data.CustomerNumber > "" Then
                If data.CustomerNumber.StartsWith("7107-") Then data.CustomerNumber = Replace(data.CustomerNumber, "7107-", "", 1, 1)
            End If

            ' Strips every character that is not a hex digit, so "AB-12 cd" becomes "AB12cd". A
            ' key made only of separators becomes "" and later fails the License_key_is_null
            ' check.
            data.LicenseKey = Text.RegularExpressions.Regex.Replace(data.LicenseKey, "[^a-fA-F0-9]", "")
        End Sub

        ''' <summary>
        ''' Builds the baseline license that every handler starts from: identity fields copied from
        ''' the request, text fields empty, flags false, counts zero and dates at the 1899-12-31
        ''' "not set" value.
        ''' </summary>
        Public Shared Function InitResponseLicense(requestData As IncomingParams.Licenscing) As Response_Licensing.License
            Dim lic As New Response_Licensing.License

            lic.SchemeGUID = requestData.SchemeGUID
            lic.BrandID = requestData.BrandID
            lic.MachineID = requestData.MachineID

            lic.CustomerNumber = ""
            lic.LicenseKey = ""
            lic.InvoiceNumber = ""
            lic.IsTrial = False
            lic.IsActive = False
            lic.LicenseDate = New Date(1899, 12, 31)
            lic.ValidUntil = New Date(1899, 12, 31)
            lic.TrialRequestedOn = New Date(1899, 12, 31)
            lic.RegisteredPhones = 0
            lic.NumberOfLicenses = 0

            ' Defaults to the full trial length. SetExipryDays overwrites it for any license it is
            ' called on.
            lic.TrialExpiryDays = pDefaultTrialDays
            lic.TrialExpiryHours = 0
            lic.TrialExpiryMinutes = 0

            lic.Registered = False
            lic.ActionRegistrationSuccess = False
            lic.ActionUnregistrationSuccess = False
            lic.ActionLicenseCheckSuccess = False

            Return lic
        End Function

        ''' <summary>
        ''' Recomputes remaining trial time from ValidUntil against the current local time. All
        ''' three fields are zeroed first, so a non-trial license or one without an end date reports
        ''' 0/0/0.
        ''' </summary>
        Public Shared Sub SetExipryDays(license As Response_Licensing.License)
            license.TrialExpiryDays = 0
            license.TrialExpiryHours = 0
            license.TrialExpiryMinutes = 0

            Dim timeLeft As TimeSpan

            ' Uses non-short-circuit And, so both conditions are always evaluated. Both must hold:
            ' the license is a trial and ValidUntil is a real date.
            If license.IsTrial And license.ValidUntil.Year > 1899 Then
                timeLeft = license.ValidUntil.Subtract(Now)

                ' Example: if ValidUntil is now plus 2 days, 3 hours and 15 minutes, the fields
                ' become 2, 3 and 15. If the end lies in the past, all three parts are negative.
                license.TrialExpiryDays = timeLeft.Days
                license.TrialExpiryHours = timeLeft.Hours
                license.TrialExpiryMinutes = timeLeft.Minutes
            End If
        End Sub

        ''' <summary>
        ''' Called once on the full list just before serialization, so codes added anywhere in the
        ''' pipeline get a readable message.
        ''' </summary>
        Public Shared Sub SetExceptionsInfo(exceptions As List(Of Exception))
            For Each x As Exception In exceptions
                SetExceptionInfo(x)
            Next
        End Sub
        ''' <summary>
        ''' Walks the InnerException chain recursively and stops at Nothing. An explicit message,
        ''' such as the external error text set in PhoneStartup, is kept unchanged.
        ''' </summary>
        Private Shared Sub SetExceptionInfo(ex As Exception)
            If ex IsNot Nothing Then
                If ex.Message = "" Then
                    ' Uses the enum member name as the message, so code 3051 gives
                    ' "License_not_found". A code value that is not defined yields Nothing.
                    ex.Message = System.Enum.GetName(GetType(Exception.ExceptionCode), ex.Code)
                End If
                SetExceptionInfo(ex.InnerException)
            End If
        End Sub
    End Class
#End Region

#Region "Services"
    Public Class Services

        ''' <summary>
        ''' Entry point for one HTTP request. It decodes and decrypts the parameters, validates in
        ''' stages, dispatches on the request type and always ends with exactly one ResponseXML
        ''' call. Each validation stage returns early through ResponseXML as soon as it has
        ''' collected errors.
        ''' </summary>
        Public Shared Sub DoTask()
            Dim exceptions As New List(Of Exception)

            Dim rawRequest = HelpersObnorelPublic.Data.QueryStringToObject(Of Request)(Current.Request.Url.Query)
            Dim requestType As Enums.RequestType = Enums.RequestType.NotSet
            ' TryParse accepts numeric text, so an undefined value such as 1234 parses
            ' successfully. The IsDefined check then turns such values back into NotSet.
            If [Enum].TryParse(CStr(rawRequest.requ), False, requestType) Then
                If Not [Enum].IsDefined(GetType(Enums.RequestType), requestType) Then
                    requestType = Enums.RequestType.NotSet
                End If
            End If
            Dim data As String = rawRequest.Data
            ' Query-string decoding turns "+" in the Base64 ciphertext into spaces. This restores
            ' them before Base64 decoding.
            data = Replace(data, " ", "+")
            ' Decryption strips the zero-byte padding, leaving text such as "a=1;b=2".
            data = AESCrypto.Decryption.String2String(data)
            ' Converts the separators so the decrypted text parses as a normal query string:
            ' "a=1;b=2" becomes "a=1&b=2".
            data = Replace(data, ";", "&")

            Dim requestData As IncomingParams.Licenscing = HelpersObnorelPublic.Data.QueryStringToObject(Of IncomingParams.Licenscing)(data)
            Tools.ParseRequestData(requestData)

            ' Input fields are still parsed when the type is unknown, so the error response can
            ' echo what was sent.
            If requestType = Enums.RequestType.NotSet Then
                exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Unknown_request_type})

                ResponseXML(exceptions, requestType, requestData, Nothing)

            Else
                ' All field checks run independently and collect every missing field before
                ' responding. BrandID is passed on to the lookups without being checked here.
                If requestData.SchemeGUID = "" Then
                    exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Empty_scheme_guid})
                End If
                If requestData.MachineID = "" Then
                    exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Empty_machine_ID})
                End If
                ' Comparing an Integer to Nothing compares with 0, so an absent or zero PartnerID
                ' or LCID counts as missing.
                If requestData.PartnerID = Nothing Then
                    exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.PID_is_null})
                End If
                If requestData.LCID = Nothing Then
                    exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.LCID_is_null})
                End If

                ' PhoneStartup only needs scheme, machine, partner and language. The three
                ' key-based operations also require a license key and a customer number.
                If requestType = Enums.RequestType.RegisterPhone Or requestType = Enums.RequestType.UnregisterPhone Or requestType = Enums.RequestType.CheckLicense Then
                    If requestData.LicenseKey = "" Then
                        exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.License_key_is_null})
                    End If
                    If requestData.CustomerNumber = "" Then
                        exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Customer_number_is_null})
                    End If
                End If

                If exceptions.Count > 0 Then
                    ResponseXML(exceptions, requestType, requestData, Nothing)

                Else
                    ' Scheme checks run in order: not found, then inactive, then past its end
                    ' date. At most one scheme error is added.
                    Dim APRProfile As AutoprovLibs.v2.Structures.AutoprovProfile = Profiles.GetProfile(requestData.SchemeGUID)

                    If APRProfile.Scheme.GUID = "" Then
                        exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Scheme_not_found})
                    Else
                        If Not APRProfile.Scheme.active Then
                            exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Scheme_not_active})
                        Else
                            ' Uses the 1899 "not set" convention. A scheme valid until today is
                            ' still accepted, because only dates before Today fail.
                            If APRProfile.Scheme.validUntil.Year > 1899 And APRProfile.Scheme.validUntil < Today Then
                                exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Scheme_no_more_active})
                            End If
                        End If
                    End If

                    If exceptions.Count > 0 Then
                        ResponseXML(exceptions, requestType, requestData, Nothing)

                    Else
                        ' Fallback license used if the selected branch does not replace it, for
                        ' example when PhoneStartup's lookup fails.
                        Dim licenseData As Response_Licensing.License = Tools.InitResponseLicense(requestData)

                        Select Case requestType
                            Case Enums.RequestType.NotSet
                                exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Unknown_request_type})
                            Case Enums.RequestType.PhoneStartup
                                ' System.Exception is written out because the nested
                                ' Cloud.Exception type shadows the plain name here.
                                ' GetPhoneLicenses reports failure through this ByRef variable
                                ' instead of throwing.
                                Dim ex As System.Exception = Nothing
                                Dim phoneLicenses As List(Of Structures.LicenseCode) = Queries.PhoneLicensing.GetPhoneLicenses(requestData.SchemeGUID,
                                                                                                                               requestData.MachineID,
                                                                                                                               requestData.PrevMachineID,
                                                                                                                               requestData.BrandID,
                                                                                                                               ex
                                                                                                                               )
                                ' The lookup error text becomes the message, so SetExceptionInfo
                                ' leaves it as is. licenseData then stays at its initial defaults.
                                If ex IsNot Nothing Then
                                    exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.External_exception, .Message = ex.Message})
                                Else
                                    licenseData = SetPhoneLicense(requestData, phoneLicenses, APRProfile.AprParams)
                                End If
                            Case Enums.RequestType.RegisterPhone
                                ' The three key-based handlers add their own errors to the shared
                                ' list and still return a license, so the response carries both.
                                licenseData = RegisterPhone(requestData, APRProfile.AprParams, exceptions)
                            Case Enums.RequestType.UnregisterPhone
                                licenseData = UnregisterPhone(requestData, APRProfile.AprParams, exceptions)
                            Case Enums.RequestType.CheckLicense
                                licenseData = CheckLicense(requestData, APRProfile.AprParams, exceptions)
                        End Select

                        ResponseXML(exceptions, requestType, requestData, licenseData)

                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Every response goes through here. It fills messages, wraps everything in
        ''' Response_Licensing, serializes it to XML and writes the encrypted bytes as data.exml.
        ''' </summary>
        Private Shared Sub ResponseXML(exceptions As List(Of Exception), requestType As Cloud.Enums.RequestType, requestData As IncomingParams.Licenscing, license As Response_Licensing.License)

            Tools.SetExceptionsInfo(exceptions)
            Dim GenericData = New Response_Licensing With {.RequestType = requestType,
                                                    .RequestTypeString = [Enum].GetName(GetType(Enums.RequestType), requestType),
                                                    .RequestData = requestData,
                                                    .Exceptions = exceptions,
                                                    .licenseData = license}
            ' The second argument is the XML root element name the client receives.
            Dim XmlData As Xml.XmlDocument = HelpersObnorelPublic.Data.GenericToXML(Of Response_Licensing)(GenericData, "EnterpriseCloudResponse")

            Dim XmlBytes As Byte() = HelpersObnorelPublic.XML.Converts.XmlDocToBytes(XmlData)
            ' When the raw query contains this text, the plain XML is written as data.xml before
            ' the encrypted write below.
            If Current.Request.Url.Query.Contains("do_not_encrypt_response") Then
                ResponseBYTE(XmlBytes, "data.xml", ResponseType.INLINEFILE, System.Text.Encoding.UTF8)
            End If
            ' Uses the same fixed-key AES as the incoming decryption, with zero padding, so a
            ' client decrypting the reply must strip the trailing zero bytes itself.
            Dim EncryptedXmlBytes As Byte() = AESCrypto.Encryption.Bytes2Bytes(XmlBytes)

            ResponseBYTE(EncryptedXmlBytes, "data.exml", ResponseType.INLINEFILE, System.Text.Encoding.UTF8)

        End Sub

        ''' <summary>
        ''' Picks one license code for the phone from everything the lookup returned, then builds
        ''' the parameter list the phone should apply. It returns InitResponseLicense defaults with
        ''' no params when nothing is found.
        ''' </summary>
        Private Shared Function SetPhoneLicense(requestData As IncomingParams.Licenscing, phoneLicenses As List(Of Structures.LicenseCode), params As List(Of PhoneParams.AprParam)) As Response_Licensing.License
            Dim LicenseData As Response_Licensing.License = Tools.InitResponseLicense(requestData)
            Dim HasLicense As Boolean = False

            Dim licParams As New List(Of Structures.LicenseCodeParam)
            If phoneLicenses IsNot Nothing Then
                If phoneLicenses.Count > 0 Then
                    Dim maxBrandOrNormal As Boolean = False
                    Dim maxBrand As Boolean = False
                    ' Find returns the first match, so only the first normal key and the first
                    ' test key in the list are considered.
                    Dim normalKey = phoneLicenses.Find(Function(x) x.IsTestKey = False)
                    Dim testKey = phoneLicenses.Find(Function(x) x.IsTestKey = True)

                    ' First choice: an active normal key where any phone entry is registered.
                    If normalKey IsNot Nothing Then
                        If normalKey.IsActive Then
                            If normalKey.LicenseCodePhoneIds.Find(Function(x) x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered) IsNot Nothing Then
                                maxBrandOrNormal = True
                            End If
                        End If
                    End If
                    ' Second choice: an active test key with a registered phone, considered only
                    ' when the first choice failed.
                    If Not maxBrandOrNormal Then
                        If testKey IsNot Nothing Then
                            If testKey.IsActive Then
                                If testKey.LicenseCodePhoneIds.Find(Function(x) x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered) IsNot Nothing Then
                                    maxBrand = True
                                End If
                            End If
                        End If
                    End If

                    ' Third tier: entries with Unregistered status on active keys. Both flags can
                    ' be set here, and the normal key wins later at the If maxBrandOrNormal test.
                    If Not maxBrandOrNormal And Not maxBrand Then
                        If normalKey IsNot Nothing Then
                            If normalKey.IsActive Then
                                If normalKey.LicenseCodePhoneIds.Find(Function(x) x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Unregistered) IsNot Nothing Then
                                    maxBrandOrNormal = True
                                End If
                            End If
                        End If
                        If testKey IsNot Nothing Then
                            If testKey.IsActive Then
                                If testKey.LicenseCodePhoneIds.Find(Function(x) x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Unregistered) IsNot Nothing Then
                                    maxBrand = True
                                End If
                            End If
                        End If
                    End If

                    ' Last resort ignores IsActive and prefers any normal key over any test key.
                    ' Example: an inactive normal key and an inactive test key with no phone
                    ' entries still yields the normal key, with IsActive false in the response.
                    If Not maxBrandOrNormal And Not maxBrand Then
                        If normalKey IsNot Nothing Then
                            maxBrandOrNormal = True
                        Else
                            If testKey IsNot Nothing Then
                                maxBrand = True
                            End If
                        End If
                    End If


                    If maxBrandOrNormal Then
                        With LicenseData
                            .BrandID = normalKey.BrandID
                            .CustomerNumber = normalKey.CustomerNumber
                            .IsTrial = normalKey.IsTestKey
                            .IsActive = normalKey.IsActive
                            .InvoiceNumber = normalKey.InvoiceNumber
                            .LicenseDate = normalKey.LicenseDate
                            .ValidUntil = normalKey.ValidUntil
                            .LicenseKey = normalKey.LicenseKey

                            .RegisteredPhones = normalKey.LicenseCodePhoneIds.FindAll(Function(x) x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered).Count
                            ' Normal keys report their licence counter as capacity, while test
                            ' keys report a fixed 1.
                            .NumberOfLicenses = normalKey.LicenseCounter
                            .TrialRequestedOn = New Date(1899, 12, 31)
                            ' Assigning Nothing to an Integer stores 0, so normal keys report zero
                            ' trial days instead of the default 7.
                            .TrialExpiryDays = Nothing

                            ' Reads the status of this machine's own entry in the chosen key,
                            ' which may differ from the entry that made the key win selection.
                            .Registered = normalKey.LicenseCodePhoneIds.Find(Function(x) x.PhoneId = requestData.MachineID).PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered
                        End With

                        HasLicense = True
                        licParams = normalKey.LicenseCodeParams
                    Else
                        If maxBrand Then
                            With LicenseData
                                .BrandID = testKey.BrandID
                                .CustomerNumber = testKey.CustomerNumber
                                .IsTrial = testKey.IsTestKey
                                .IsActive = testKey.IsActive
                                .InvoiceNumber = testKey.InvoiceNumber
                                .LicenseDate = testKey.LicenseDate
                                .ValidUntil = testKey.ValidUntil
                                .LicenseKey = testKey.LicenseKey

                                .RegisteredPhones = testKey.LicenseCodePhoneIds.FindAll(Function(x) x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered).Count
                                .NumberOfLicenses = 1
                                ' Test keys take their trial start from RequestedOn. SetExipryDays
                                ' then derives the remaining time from the ValidUntil copied
                                ' above.
                                .TrialRequestedOn = testKey.RequestedOn

                                .Registered = testKey.LicenseCodePhoneIds.Find(Function(x) x.PhoneId = requestData.MachineID).PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered
                            End With

                            Tools.SetExipryDays(LicenseData)

                            HasLicense = True
                            licParams = testKey.LicenseCodeParams
                        End If
                    End If
                End If
            End If

            If HasLicense Then
                Dim skiplist As New List(Of Response_Licensing.License.Param)
                ' The profile entry named \skiplist holds pairs as "name=value::name=value".
                ' Example: "a=1::b=ALWAYS" gives the skip values 1 for a and ALWAYS for b.
                Dim skipParam = params.Find(Function(x) HelpersObnorelPublic.Common.StringsEqual(x.Name, "\skiplist"))
                If skipParam IsNot Nothing Then
                    Dim parts As String() = Split(skipParam.Value, "::")
                    For Each v In parts
                        Dim pair As String() = Split(v, "=")
                        ' Entries without "=" are dropped. Only the text between the first and
                        ' second "=" is kept, so "a=x=y" stores x.
                        If pair.Length > 1 Then
                            skiplist.Add(New Response_Licensing.License.Param With {.Name = pair(0),
                                                                                    .Value = pair(1)})
                        End If
                    Next
                End If

                ' Every other profile parameter is copied. Its Skip comes from the skiplist by
                ' exact, case-sensitive name match, or is "" when not listed.
                For Each prm In params.FindAll(Function(x) Not HelpersObnorelPublic.Common.StringsEqual(x.Name, "\skiplist"))
                    Dim skipval As String = ""
                    ' Unlike the StringsEqual calls around it, this uses Object.Equals, which is
                    ' ordinal and case-sensitive.
                    Dim skip = skiplist.Find(Function(x) Equals(x.Name, prm.Name))
                    If skip IsNot Nothing Then
                        skipval = skip.Value
                    End If

                    LicenseData.Params.Add(New Response_Licensing.License.Param With {.Name = prm.Name,
                                                                                    .Value = prm.Value,
                                                                                      .Skip = skipval})
                Next

                ' License-code params are applied last, so they override profile values of the
                ' same name and are always marked "ALWAYS".
                If licParams IsNot Nothing Then
                    For Each licp In licParams
                        Dim p = LicenseData.Params.Find(Function(x) HelpersObnorelPublic.Common.StringsEqual(x.Name, licp.Name))
                        If p Is Nothing Then
                            LicenseData.Params.Add(New Response_Licensing.License.Param With {.Name = licp.Name,
                                                                                              .Value = licp.Value,
                                                           .Skip = "ALWAYS"})
                        Else
                            p.Value = licp.Value
                            p.Skip = "ALWAYS"
                        End If
                    Next
                End If

                ' Sorted by name with String.CompareTo, so the phone receives params in
                ' culture-aware alphabetical order regardless of source.
                LicenseData.Params.Sort(Function(x, y) x.Name.CompareTo(y.Name))
            End If

            Return LicenseData
        End Function

        ''' <summary>
        ''' Registers this machine on the given license key. The checks stop at the first failure
        ''' and return the partly filled license together with one error.
        ''' </summary>
        Private Shared Function RegisterPhone(requestData As IncomingParams.Licenscing, params As List(Of PhoneParams.AprParam), ByRef exceptions As List(Of Exception)) As Response_Licensing.License
            ' The same five-argument lookup is used by all three key-based handlers. An empty
            ' LicenseKey on the result means no license was found.
            Dim license As Structures.LicenseCode = Queries.PhoneLicensing.GetPhoneLicense(requestData.SchemeGUID, requestData.MachineID, requestData.PrevMachineID, requestData.BrandID, requestData.LicenseKey)
            Dim LicenseData As Response_Licensing.License = Tools.InitResponseLicense(requestData)

            ' Key data is copied before validation, so even an error response shows what the
            ' lookup returned. ValidUntil is not copied and keeps the 1899 value from
            ' InitResponseLicense.
            With LicenseData
                .CustomerNumber = license.CustomerNumber
                .LicenseKey = license.LicenseKey
                .IsTrial = license.IsTestKey
                .IsActive = license.IsActive
                .InvoiceNumber = license.InvoiceNumber
                ' Comparing a Date to Nothing checks for DateTime.MinValue and maps it to the 1899
                ' "not set" value.
                .LicenseDate = IIf(license.LicenseDate = Nothing, New Date(1899, 12, 31), license.LicenseDate)
                .LicenseKey = license.LicenseKey
                ' Test keys use LicenseDate as their trial start, while other keys get the "not
                ' set" date.
                .TrialRequestedOn = IIf(license.IsTestKey, license.LicenseDate, New Date(1899, 12, 31))
            End With

            ' With ValidUntil still at 1899, SetExipryDays zeroes all three expiry fields here.
            Tools.SetExipryDays(LicenseData)

            If license.LicenseKey = "" Then
                exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.License_not_found})
                Return LicenseData
            Else
                ' Customer numbers are compared after ParseRequestData removed any "7107-" prefix
                ' from the request value.
                If license.CustomerNumber <> requestData.CustomerNumber Then
                    exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Customer_number_does_not_match})
                    Return LicenseData
                Else
                    If Not license.IsActive Then
                        exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.license_not_active})
                        Return LicenseData
                    Else
                        ' AndAlso skips the date test for unset dates. A license whose ValidUntil
                        ' is today is still accepted.
                        If license.ValidUntil.Year > 1899 AndAlso license.ValidUntil.Date < Today Then
                            exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.license_exipred})
                            Return LicenseData
                        Else
                            LicenseData.NumberOfLicenses = license.LicenseCounter
                            Dim Registeredphones As List(Of Structures.LicenseCodePhoneId) = license.LicenseCodePhoneIds.FindAll(Function(x) x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered)
                            ' A machine that is already registered returns success with no
                            ' database write, so repeating the call is harmless.
                            If license.LicenseCodePhoneIds.Find(Function(x) x.PhoneId = requestData.MachineID And x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered) IsNot Nothing Then
                                LicenseData.RegisteredPhones = Registeredphones.Count
                                LicenseData.Registered = True
                                LicenseData.ActionRegistrationSuccess = True
                                Return LicenseData
                            Else
                                ' Capacity counts only Registered entries. Example: with a counter
                                ' of 3, three registered phones refuse the request, while two
                                ' allow it and the response then shows 3.
                                If Registeredphones.Count >= license.LicenseCounter Then
                                    exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Max_number_of_licenses_reached})
                                    LicenseData.RegisteredPhones = Registeredphones.Count
                                    Return LicenseData
                                Else
                                    Dim guid As String = ""
                                    ' An existing entry for this machine, such as one left
                                    ' Unregistered, passes its GUID on. A machine with no entry
                                    ' passes "".
                                    Dim phid = license.LicenseCodePhoneIds.Find(Function(x) x.PhoneId = requestData.MachineID)
                                    If phid IsNot Nothing Then
                                        guid = phid.GUID
                                    End If

                                    ' Registered and ActionRegistrationSuccess become true only
                                    ' when the database write reports success.
                                    If Queries.PhoneLicensing.RegisterPhone(guid, requestData.LicenseKey, requestData.MachineID) Then
                                        LicenseData.RegisteredPhones = Registeredphones.Count + 1
                                        LicenseData.Registered = True
                                        LicenseData.ActionRegistrationSuccess = True
                                    Else
                                        exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Could_not_save_registration_in_db})
                                    End If

                                    Return LicenseData
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Marks this machine as unregistered on the given key. Unlike RegisterPhone, it performs
        ''' no active or expiry check after the customer number match.
        ''' </summary>
        Private Shared Function UnregisterPhone(requestData As IncomingParams.Licenscing, params As List(Of PhoneParams.AprParam), ByRef exceptions As List(Of Exception)) As Response_Licensing.License
            Dim license As Structures.LicenseCode = Queries.PhoneLicensing.GetPhoneLicense(requestData.SchemeGUID, requestData.MachineID, requestData.PrevMachineID, requestData.BrandID, requestData.LicenseKey)
            Dim LicenseData As Response_Licensing.License = Tools.InitResponseLicense(requestData)

            With LicenseData
                .CustomerNumber = license.CustomerNumber
                .LicenseKey = license.LicenseKey
                .IsTrial = license.IsTestKey
                .IsActive = license.IsActive
                .InvoiceNumber = license.InvoiceNumber
                .LicenseDate = IIf(license.LicenseDate = Nothing, New Date(1899, 12, 31), license.LicenseDate)
                .LicenseKey = license.LicenseKey
                .TrialRequestedOn = IIf(license.IsTestKey, license.LicenseDate, New Date(1899, 12, 31))
            End With

            Tools.SetExipryDays(LicenseData)

            If license.LicenseKey = "" Then
                exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.License_not_found})
                Return LicenseData
            Else
                If license.CustomerNumber <> requestData.CustomerNumber Then
                    exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Customer_number_does_not_match})
                    Return LicenseData
                Else
                    LicenseData.NumberOfLicenses = license.LicenseCounter
                    Dim Registeredphones As List(Of Structures.LicenseCodePhoneId) = license.LicenseCodePhoneIds.FindAll(Function(x) x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered)

                    ' A machine whose entry is already Unregistered returns success without
                    ' writing anything.
                    If license.LicenseCodePhoneIds.Find(Function(x) x.PhoneId = requestData.MachineID And x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Unregistered) IsNot Nothing Then
                        LicenseData.RegisteredPhones = Registeredphones.Count
                        LicenseData.Registered = False
                        LicenseData.ActionUnregistrationSuccess = True
                        Return LicenseData
                    Else
                        Dim canUnregister As Boolean = False
                        Dim pGUID As String = ""
                        ' A Registered entry supplies its GUID to the unregister call.
                        If license.LicenseCodePhoneIds.Find(Function(x) x.PhoneId = requestData.MachineID And x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered) IsNot Nothing Then
                            pGUID = license.LicenseCodePhoneIds.Find(Function(x) x.PhoneId = requestData.MachineID).GUID
                            canUnregister = True
                        End If
                        ' A machine with no entry at all is checked against capacity using every
                        ' entry, registered or not. Example: with a counter of 2 and two entries
                        ' for other machines, Phone_has_not_been_yet_registered is returned, while
                        ' with one entry the write proceeds with an empty GUID.
                        If license.LicenseCodePhoneIds.Find(Function(x) x.PhoneId = requestData.MachineID) Is Nothing Then
                            If license.LicenseCodePhoneIds.Count >= license.LicenseCounter Then
                                exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Phone_has_not_been_yet_registered})
                                Return LicenseData
                            Else
                                pGUID = ""
                                canUnregister = True
                            End If

                        End If

                        ' canUnregister is set by one of the two branches above. The response
                        ' fields change only when the database call succeeds.
                        If canUnregister Then
                            If Queries.PhoneLicensing.UnregisterPhone(pGUID, requestData.LicenseKey, requestData.MachineID) Then
                                LicenseData.RegisteredPhones = Registeredphones.Count - 1
                                LicenseData.Registered = False
                                LicenseData.ActionUnregistrationSuccess = True

                            Else
                                exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Could_not_save_unregistration_in_db})
                            End If
                        End If

                        Return LicenseData
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Read-only status check: it validates the key like RegisterPhone and reports capacity,
        ''' the registered count and whether this machine is registered, without any database write.
        ''' </summary>
        Private Shared Function CheckLicense(requestData As IncomingParams.Licenscing, params As List(Of PhoneParams.AprParam), ByRef exceptions As List(Of Exception)) As Response_Licensing.License
            Dim license As Structures.LicenseCode = Queries.PhoneLicensing.GetPhoneLicense(requestData.SchemeGUID, requestData.MachineID, requestData.PrevMachineID, requestData.BrandID, requestData.LicenseKey)
            Dim LicenseData As Response_Licensing.License = Tools.InitResponseLicense(requestData)

            With LicenseData
                .CustomerNumber = license.CustomerNumber
                .LicenseKey = license.LicenseKey
                .IsTrial = license.IsTestKey
                .IsActive = license.IsActive
                .InvoiceNumber = license.InvoiceNumber
                .LicenseDate = IIf(license.LicenseDate = Nothing, New Date(1899, 12, 31), license.LicenseDate)
                .LicenseKey = license.LicenseKey
                .TrialRequestedOn = IIf(license.IsTestKey, license.LicenseDate, New Date(1899, 12, 31))

                ' Set before validation, so every license returned from here carries true. Callers
                ' must read Exceptions to know whether the check passed.
                .ActionLicenseCheckSuccess = True
            End With

            Tools.SetExipryDays(LicenseData)

            If license.LicenseKey = "" Then
                exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.License_not_found})
                Return LicenseData
            Else
                If license.CustomerNumber <> requestData.CustomerNumber Then
                    exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.Customer_number_does_not_match})
                    Return LicenseData
                Else
                    If Not license.IsActive Then
                        exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.license_not_active})
                        Return LicenseData
                    Else
                        If license.ValidUntil.Year > 1899 AndAlso license.ValidUntil.Date < Today Then
                            exceptions.Add(New Exception With {.Code = Exception.ExceptionCode.license_exipred})
                            Return LicenseData
                        Else
                            Dim Registeredphones As List(Of Structures.LicenseCodePhoneId) = license.LicenseCodePhoneIds.FindAll(Function(x) x.PhoneStatus = Structures.LicenseCodePhoneId.Enum_PhoneStatus.Registered)

                            LicenseData.NumberOfLicenses = license.LicenseCounter
                            LicenseData.RegisteredPhones = Registeredphones.Count
                            ' True only when this machine appears among the Registered entries. An
                            ' Unregistered entry counts as not registered.
                            LicenseData.Registered = Registeredphones.Find(Function(x) x.PhoneId = requestData.MachineID) IsNot Nothing

                            Return LicenseData
                        End If
                    End If
                End If
            End If
        End Function

    End Class

#End Region

#Region "AES Crypto"
    ''' <summary>
    ''' Symmetric AES-128 in CBC mode with zero padding and a fixed key. The key bytes also serve as
    ''' the IV, so both sides must derive the same 16 bytes.
    ''' </summary>
    Public Class AESCrypto
        ''' <summary>
        ''' Encoded as ASCII for both Key and IV, so the text must yield exactly 16 bytes: AES needs
        ''' a valid key size and a 16-byte IV.
        ''' </summary>
        Const Key = "AES_KEY_16_CHARS"


        ''' <summary>
        ''' Encrypts a fixed sample parameter string in the same ";"-separated form DoTask expects
        ''' and writes the Base64 result as the response text.
        ''' </summary>
        Public Shared Sub DoTask()

            Dim inString = "sessionid=65412vsv213;schemeguid=b45c9d00c8b7478083eb4c58fb73e6bf;brandid=100;partnerid=12940;machineid=JAr93I1WBBZlBXj1Ay0VbjtwOuN7Y7ZL;prevmachineid=0hYbtIod2ydFBllOV6eNCFybk4MxJCUt;lcid=1033;id=;customernumber=4060000;licensekey=<LICENSE_KEY>;parentwindow=splashscreen"

            ResponseString(AESCrypto.Encryption.String2String(inString))
        End Sub


        ''' <summary>
        ''' Returns "" for Nothing or an empty array instead of calling the converter.
        ''' </summary>
        Private Shared Function ToBase64(inBytes As Byte()) As String
            If inBytes IsNot Nothing AndAlso inBytes.Length > 0 Then
                Return Convert.ToBase64String(inBytes, Base64FormattingOptions.None)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Produces each byte as "0x" plus two lowercase hex digits and a trailing space, so {10,
        ''' 255} becomes "0x0a 0xff ".
        ''' </summary>
        Private Shared Function ToHexString(inBytes As Byte()) As String
            If inBytes IsNot Nothing AndAlso inBytes.Length > 0 Then
                Dim hex As New System.Text.StringBuilder()
                For Each b As Byte In inBytes
                    hex.AppendFormat("0x{0:x2} ", b)
                Next
                Return hex.ToString()
            End If
            Return ""
        End Function


        Class Encryption
            Public Shared Function Bytes2Bytes(ByVal inBytes() As Byte) As Byte()
                Return AESEncrypt(inBytes)
            End Function
            Public Shared Function Bytes2String(ByVal inBytes() As Byte) As String
                Return ToBase64(AESEncrypt(inBytes))
            End Function
            Public Shared Function String2Bytes(ByVal inString As String) As Byte()
                ' ASCII encoding turns any non-ASCII character into "?" before encryption.
                Return AESEncrypt(System.Text.Encoding.ASCII.GetBytes(inString))
            End Function
            Public Shared Function String2String(ByVal inString As String) As String
                Return ToBase64(String2Bytes(inString))
            End Function
            ''' <summary>
            ''' Zero padding fills the input up to a 16-byte multiple with zero bytes, so a 20-byte
            ''' input gives 32 bytes of ciphertext. Input that is already a multiple of 16 gains no
            ''' extra block.
            ''' </summary>
            Private Shared Function AESEncrypt(ByVal inBytes() As Byte) As Byte()
                Dim rijn As New Security.Cryptography.AesCryptoServiceProvider
                rijn.BlockSize = 128 ''  only this value will work - read documentation
                rijn.KeySize = 128
                rijn.Padding = Security.Cryptography.PaddingMode.Zeros ''  important!!! this value must be set for use with other code
                rijn.Mode = Security.Cryptography.CipherMode.CBC
                rijn.Key = System.Text.Encoding.ASCII.GetBytes(Key)
                ' Reusing the key as the IV means equal plaintexts always produce equal
                ' ciphertexts. The decryptor below repeats the same setting so the two stay
                ' compatible.
                rijn.IV = rijn.Key

                Dim encryptor As Security.Cryptography.ICryptoTransform = rijn.CreateEncryptor

                Dim encBytes() As Byte = encryptor.TransformFinalBlock(inBytes, 0, inBytes.Length)
                Return encBytes
            End Function
        End Class

        ''' <summary>
        ''' Mirror of Encryption with identical settings. Only the string-returning paths remove the
        ''' zero padding.
        ''' </summary>
        Class Decryption
            Public Shared Function Bytes2Bytes(ByVal inBytes() As Byte) As Byte()
                Return AESDecrypt(inBytes)
            End Function

            Public Shared Function String2Bytes(ByVal inString As String) As Byte()
                Return AESDecrypt(Convert.FromBase64String(inString))
            End Function
            Public Shared Function Bytes2String(ByVal inBytes() As Byte) As String
                Dim outBytes() As Byte = AESDecrypt(inBytes)
                Dim outString As String = HelpersObnorelPublic.InOut.ByteArrayToString(outBytes, Text.Encoding.ASCII)
                ' Zero padding is not removed by the decryptor, so trailing Chr(0) characters are
                ' stripped here. Any zero bytes inside the text are removed as well.
                outString = Replace(outString, Chr(0), "")
                Return outString
            End Function
            Public Shared Function String2String(ByVal inString As String) As String
                ' Expects standard Base64. DoTask restores "+" characters before calling this,
                ' because query decoding had turned them into spaces.
                Return Bytes2String(Convert.FromBase64String(inString))
            End Function
            Private Shared Function AESDecrypt(ByVal inBytes() As Byte) As Byte()
                Dim rijn As New Security.Cryptography.AesCryptoServiceProvider
                rijn.BlockSize = 128
                rijn.KeySize = 128
                rijn.Padding = Security.Cryptography.PaddingMode.Zeros
                rijn.Mode = Security.Cryptography.CipherMode.CBC
                rijn.Key = System.Text.Encoding.ASCII.GetBytes(Key)
                rijn.IV = rijn.Key

                Dim decryptor As Security.Cryptography.ICryptoTransform = rijn.CreateDecryptor

                ' The input must be a whole number of 16-byte blocks, and the result keeps any
                ' zero padding bytes.
                Dim decBytes() As Byte = decryptor.TransformFinalBlock(inBytes, 0, inBytes.Length)
                Return decBytes
            End Function
        End Class

    End Class
#End Region

End Class
End Namespace
