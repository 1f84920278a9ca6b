Imports System.Xml.Linq
Imports AutoprovConsts
Imports AutoprovLibs.v2017

''' <summary>
''' The licensing and AES endpoints, asked over HTTP the way a phone does, on the host that
''' start.sh runs; rows are seeded into the host's database.
''' </summary>
Public Class LicensingTests
    ''' <summary>
    ''' Reads PORT so the tests reach the host on the port it was started with; with PORT unset they
    ''' use 8080.
    ''' </summary>
    Private ReadOnly Host As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080")
    ''' <summary>
    ''' Seeded as CustomerNumber on every key NewKey writes and sent by Request unless a test passes
    ''' another customer.
    ''' </summary>
    Private Const Customer As String = "4060000"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this request runs before every test, and only
    ''' the first finds the tables missing.
    ''' </summary>
    Public Sub New()
        ' The host checks its database at its first request: that makes the tables seeded below.
        Using client As New Net.WebClient
            client.DownloadString(Host & "/aes")
        End Using
    End Sub

    Private Function Ask(requ As Integer, data As String) As XElement
        ' requ picks the action (6021 startup, 6031 register, 6041 unregister, 6061 check);
        ' do_not_encrypt_response lets the reply go straight to XElement.Parse, which throws on
        ' anything but XML.
        Dim url As String = String.Format("{0}/licensing?requ={1}&data={2}&do_not_encrypt_response", Host, requ, Uri.EscapeDataString(Cloud.AESCrypto.Encryption.String2String(data)))
        Using client As New Net.WebClient
            Return XElement.Parse(client.DownloadString(url))
        End Using
    End Function

    Private Shared Function Codes(answer As XElement) As String()
        ' Codes come in document order, so assertions check order too; an empty Exceptions element
        ' gives an empty array, a missing one a NullReferenceException.
        Return answer.Element("Exceptions").Elements("Exception").Select(Function(x) x.Element("Code").Value).ToArray
    End Function

    Private Shared Function Request(scheme As String, machine As String, Optional key As String = "", Optional customer As String = Customer) As String
        ' An empty key or customer is sent as an empty value; Bad_requests uses this to get 2061
        ' and 2071.
        Return String.Format("schemeguid={0};machineid={1};prevmachineid=;partnerid=12940;brandid=100;lcid=1033;customernumber={2};licensekey={3}", scheme, machine, customer, key)
    End Function

    Private Shared Function NewScheme(Optional active As Integer = 1, Optional params As String = "") As String
        ' A fresh 32-character GUID per scheme keeps tests that share the host's database apart.
        Dim guid As String = HelpersObnorelPublic.Common.NewGUID(32)
        TestDb.Insert(dbTables.ninja_schemes, "GUID", guid, "active", active, "Deleted", 0)
        TestDb.Insert(dbTables.ninja_params, "GUID", HelpersObnorelPublic.Common.NewGUID(32), "SchemeGUID", guid, "active", 1, "paramsType", 0, "messageType", 0, "params", params, "Deleted", 0)
        Return guid
    End Function

    ''' <summary>
    ''' LicenseCounter is how many phones the key allows: with 2, a second phone registers and a
    ''' third gets 3081. The default validUntil lies far ahead.
    ''' </summary>
    Private Shared Function NewKey(scheme As String, counter As Integer, Optional isActive As Integer = 1, Optional isTestKey As Integer = 0, Optional validUntil As Date = #12/31/2099#, Optional params As String = "") As String
        Dim key As String = HelpersObnorelPublic.Common.NewGUID(20)
        Dim guid As String = HelpersObnorelPublic.Common.NewGUID(32)
        TestDb.Insert(dbTables.ninja_keys_license_codes, "GUID", guid, "SchemeGUID", scheme, "CustomerNumber", Customer, "BrandID", "100", "LicenseKey", key, "LicenseCounter", counter,
                      "IsActive", isActive, "IsTestKey", isTestKey, "LicenseDate", Today, "RequestedOn", Today, "ValidUntil", validUntil)
        ' Key params hang on the code row's GUID, not on the license key.
        If params > "" Then TestDb.Insert(dbTables.ninja_keys_license_codes_params, "GUID", HelpersObnorelPublic.Common.NewGUID(32), "LicenseCodeGUID", guid, "Params", params)
        Return key
    End Function

    ''' <summary>
    ''' PhoneStatus 0 is a registered phone and 1 an unregistered one, as the Unregister and Check
    ''' tests expect.
    ''' </summary>
    Private Shared Sub AddPhone(key As String, machine As String, status As Integer)
        TestDb.Insert(dbTables.ninja_keys_license_codes_phoneids, "GUID", HelpersObnorelPublic.Common.NewGUID(32), "LicenseKey", key, "PhoneId", machine, "PhoneStatus", status)
    End Sub

    Private Shared Function PhoneStatus(key As String, machine As String) As Integer
        ' A missing row gives Nothing, which CInt turns into 0, the same as a registered phone.
        Return CInt(HelpersObnorelPublic.SQL2.SELECT_SCALAR_FROM_TABLE(DB.GetTableName(dbTables.ninja_keys_license_codes_phoneids), "PhoneStatus", String.Format("LicenseKey='{0}' AND PhoneId='{1}'", key, machine), GetType(Integer)))
    End Function

    <Fact>
    Public Sub Startup_answers_the_phones_license_with_scheme_params_overridden_by_the_keys()
        ' The answer lists \A|9|ALWAYS, \B|2|ONCE, \C|3|ALWAYS. The entries are ordered by name.
        ' \A carries the key's 9 with skip ALWAYS rather than the scheme's NEVER. \C has no skip
        ' item and gets ALWAYS.
        Dim scheme As String = NewScheme(params:=String.Join(Environment.NewLine, "\B=2", "\A=1", "\skiplist=\B=ONCE::\A=NEVER"))
        Dim key As String = NewKey(scheme, 5, params:=String.Join(Environment.NewLine, "\A=9", "\C=3"))
        AddPhone(key, "phone1", 0)

        Dim license As XElement = Ask(6021, Request(scheme, "phone1")).Element("licenseData")

        Assert.Equal(key, license.Element("LicenseKey").Value)
        Assert.Equal(Customer, license.Element("CustomerNumber").Value)
        Assert.Equal("true", license.Element("Registered").Value)
        Assert.Equal("1", license.Element("RegisteredPhones").Value)
        Dim params = license.Element("Params").Elements.Select(Function(x) String.Join("|", x.Element("Name").Value, x.Element("Value").Value, x.Element("Skip").Value))
        Assert.Equal({"\A|9|ALWAYS", "\B|2|ONCE", "\C|3|ALWAYS"}, params)
    End Sub

    <Fact>
    Public Sub Startup_gives_a_phone_on_a_test_key_only_that_key_with_its_trial_days()
        Dim scheme As String = NewScheme()
        ' The extra hour keeps a little over three whole days left while the test runs, so
        ' TrialExpiryDays must read 3.
        Dim key As String = NewKey(scheme, 1, isTestKey:=1, validUntil:=Now.AddDays(3).AddHours(1))
        AddPhone(key, "trial", 0)

        Dim license As XElement = Ask(6021, Request(scheme, "trial")).Element("licenseData")

        Assert.Equal(key, license.Element("LicenseKey").Value)
        Assert.Equal("true", license.Element("IsTrial").Value)
        Assert.Equal("1", license.Element("NumberOfLicenses").Value)
        Assert.Equal("3", license.Element("TrialExpiryDays").Value)
    End Sub

    <Fact>
    Public Sub Register_stores_a_new_phone_and_refuses_what_the_key_does_not_allow()
        Dim scheme As String = NewScheme()
        Dim key As String = NewKey(scheme, 2)
        AddPhone(key, "first", 0)

        ' The customer is sent with a 7107- prefix and registration is still expected to succeed.
        Dim license As XElement = Ask(6031, Request(scheme, "second", key, "7107-" & Customer)).Element("licenseData")
        Assert.Equal("true", license.Element("ActionRegistrationSuccess").Value)
        Assert.Equal("2", license.Element("RegisteredPhones").Value)
        Assert.Equal(0, PhoneStatus(key, "second"))

        ' The key now holds two phones, its full count, so a third is refused.
        Assert.Equal({"3081"}, Codes(Ask(6031, Request(scheme, "third", key))))
        ' On the same full key a wrong customer answers only 3071, not 3081 as well.
        Assert.Equal({"3071"}, Codes(Ask(6031, Request(scheme, "third", key, "999"))))
        Assert.Equal({"3051"}, Codes(Ask(6031, Request(scheme, "third", "abcdef"))))
        ' Fresh keys with room for two phones, so the inactive flag or yesterday's date is the
        ' only reason for 3055 or 3057.
        Assert.Equal({"3055"}, Codes(Ask(6031, Request(scheme, "third", NewKey(scheme, 2, isActive:=0)))))
        Assert.Equal({"3057"}, Codes(Ask(6031, Request(scheme, "third", NewKey(scheme, 2, validUntil:=Today.AddDays(-1))))))
    End Sub

    <Fact>
    Public Sub Unregister_stores_the_phone_as_unregistered_and_refuses_an_unknown_phone_on_a_full_key()
        Dim scheme As String = NewScheme()
        Dim key As String = NewKey(scheme, 1)
        AddPhone(key, "phone1", 0)

        Dim license As XElement = Ask(6041, Request(scheme, "phone1", key)).Element("licenseData")
        Assert.Equal("true", license.Element("ActionUnregistrationSuccess").Value)
        Assert.Equal("0", license.Element("RegisteredPhones").Value)
        Assert.Equal(1, PhoneStatus(key, "phone1"))

        Assert.Equal({"3091"}, Codes(Ask(6041, Request(scheme, "stranger", key))))
    End Sub

    <Fact>
    Public Sub Check_answers_the_keys_state_and_the_phones_registration()
        Dim scheme As String = NewScheme()
        Dim key As String = NewKey(scheme, 3)
        AddPhone(key, "phone1", 0)
        AddPhone(key, "phone2", 1)

        ' phone2 is stored unregistered. RegisteredPhones counts only phone1, and Registered is
        ' false for the asking phone.
        Dim answer As XElement = Ask(6061, Request(scheme, "phone2", key))
        Assert.Empty(Codes(answer))
        Dim license As XElement = answer.Element("licenseData")
        Assert.Equal("true", license.Element("IsActive").Value)
        Assert.Equal("1", license.Element("RegisteredPhones").Value)
        Assert.Equal("false", license.Element("Registered").Value)
        Assert.Equal("3", license.Element("NumberOfLicenses").Value)
    End Sub

    <Fact>
    Public Sub Bad_requests_answer_their_exception_codes()
        Dim scheme As String = NewScheme()
        Assert.Equal({"1001"}, Codes(Ask(7777, Request(scheme, "phone1"))))
        ' Four empty fields answer four codes at once instead of stopping at the first.
        Assert.Equal({"2011", "2021", "2041", "2051"}, Codes(Ask(6021, "schemeguid=;machineid=;partnerid=;lcid=")))
        Assert.Equal({"2061", "2071"}, Codes(Ask(6061, Request(scheme, "phone1", "", ""))))
        Assert.Equal({"3011"}, Codes(Ask(6021, Request("00000000000000000000000000000000", "phone1"))))
        Assert.Equal({"3013"}, Codes(Ask(6021, Request(NewScheme(active:=0), "phone1"))))

        Dim expired As String = NewScheme()
        ' SaveRow finds the scheme by GUID and sets validUntil to yesterday. Its False on a
        ' database error is not checked, so a failed update shows only as a wrong code.
        HelpersObnorelPublic.SQL2.SaveRow(DB.GetTableName(dbTables.ninja_schemes), New List(Of HelpersObnorelPublic.SQL2.FieldValue) From {New HelpersObnorelPublic.SQL2.FieldValue("validUntil", Today.AddDays(-1))}, "GUID", expired)
        Assert.Equal({"3015"}, Codes(Ask(6021, Request(expired, "phone1"))))
    End Sub

    <Fact>
    Public Sub Aes_endpoint_answers_the_encrypted_sample_request()
        Using client As New Net.WebClient
            ' Only the start and end of the decrypted sample are checked.
            Dim sample As String = Cloud.AESCrypto.Decryption.String2String(client.DownloadString(Host & "/aes"))
            Assert.StartsWith("sessionid=65412vsv213;schemeguid=b45c9d00c8b7478083eb4c58fb73e6bf;", sample)
            Assert.EndsWith(";parentwindow=splashscreen", sample)
        End Using
    End Sub

End Class
