Namespace AutoprovLibs.v2
''' <summary>
''' The class only groups the nested types below and holds no state of its own.
''' </summary>
Public Class Structures

    ''' <summary>
    ''' GetAllProfiles builds these from rows of the schemes table, then adds a scheme's params by
    ''' comparing each params row's SchemeGUID with GUID.
    ''' </summary>
    Public Class Scheme
        Public Property GUID As String = ""
        Public Property active As Boolean
        Public Property validUntil As Date
    End Class

    ''' <summary>
    ''' Both properties start as new objects, so the empty profile GetProfile returns for an unknown
    ''' scheme has an empty param list rather than Nothing.
    ''' </summary>
    Public Class AutoprovProfile
        Public Property Scheme As New Scheme
        ''' <summary>
        ''' The params text is added line by line in stored order. Empty lines and rows of any type
        ''' other than Params are skipped.
        ''' </summary>
        Public Property AprParams As New List(Of libParams.AprParam)
    End Class

    ''' <summary>
    ''' There is no parameterless constructor, so a salt is always created together with its scheme
    ''' GUID.
    ''' </summary>
    Public Class BrandParamSalt
        Public Property SchemeGUID As String
        Public Property Salt As String

        Public Sub New(_schemeGUID As String, _salt As String)
            SchemeGUID = _schemeGUID
            Salt = _salt
        End Sub
    End Class

    ''' <summary>
    ''' The strings start as "" and the lists as empty, so a new instance has no Nothing in them.
    ''' BrandID is an Integer here, but the row type below holds it as a String.
    ''' </summary>
    Public Class LicenseCode
        Public Property IsTestKey As Boolean
        Public Property IsActive As Boolean
        Public Property BrandID As Integer
        Public Property CustomerNumber As String = ""
        Public Property InvoiceNumber As String = ""
        Public Property LicenseDate As Date
        Public Property ValidUntil As Date
        Public Property RequestedOn As Date
        Public Property LicenseKey As String = ""
        Public Property LicenseCounter As Integer
        Public Property LicenseCodePhoneIds As New List(Of LicenseCodePhoneId)
        Public Property LicenseCodeParams As New List(Of LicenseCodeParam)
    End Class

    Public Class LicenseCodePhoneId
        ''' <summary>
        ''' The phone ID and log row types store PhoneStatus as an Integer. Renumbering these
        ''' members would change how values already stored are read.
        ''' </summary>
        Public Enum Enum_PhoneStatus
            Registered = 0
            Unregistered = 1
        End Enum
        Public Property GUID As String
        Public Property PhoneId As String
        Public Property PhoneStatus As Enum_PhoneStatus
    End Class

    Public Class LicenseCodeParam
        Public Property Name As String
        Public Property Value As String
    End Class

    ''' <summary>
    ''' Rows of the tables that Queries.CheckDB lists, one property per column.
    ''' </summary>
    Public Class DB
        Public Class File
            Public Property GUID As String
            Public Property SchemeGUID As String
            Public Property FileName As String
            Public Property FileSize As Long
            Public Property FileBytes As Byte()
            Public Property CreatedDate As Date
        End Class

        ''' <summary>
        ''' CustomerGUID and the three Shop GUID columns exist in the table only when the license
        ''' code check runs with useInternRequest set. On other setups those columns are missing
        ''' from the table.
        ''' </summary>
        Public Class ninja_keys_license_codes
            Public Property GUID As String
            Public Property CustomerGUID As String
            Public Property ShopCustomerGUID As String
            Public Property ShopInvoiceGUID As String
            Public Property ShopArticleGUID As String
            Public Property CustomerNumber As String
            Public Property InvoiceNumber As String
            Public Property SchemeGUID As String
            ''' <summary>
            ''' This is a String because the table check gives BrandID the GUID field type.
            ''' </summary>
            Public Property BrandID As String
            Public Property RequestedOn As Date
            Public Property LicenseKey As String
            Public Property LicenseCounter As Integer
            Public Property Factor As Decimal
            Public Property IsActive As Boolean
            Public Property IsTestKey As Boolean
            Public Property LicenseDate As Date
            Public Property ValidUntil As Date
            Public Property Firstname As String
            Public Property Lastname As String
            Public Property Company As String
            Public Property CustomerNumber2 As String
            Public Property CreatedDate As Date
            Public Property ChangedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        Public Class ninja_keys_license_codes_params
            Public Property GUID As String
            Public Property LicenseCodeGUID As String
            Public Property Params As String
            Public Property CreatedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        Public Class ninja_keys_license_codes_phoneids
            Public Property GUID As String
            Public Property LicenseKey As String
            Public Property PhoneId As String
            Public Property MD5 As String
            ''' <summary>
            ''' 0 means Registered and 1 means Unregistered, matching Enum_PhoneStatus.
            ''' </summary>
            Public Property PhoneStatus As Integer
            Public Property SoftwareVersion As String
            Public Property LocalIP As String
            Public Property WinUser As String
            Public Property LastVersionUpdate As Date
            Public Property CreatedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        Public Class ninja_keys_license_codes_logs
            Public Property GUID As String
            Public Property LicenseKey As String
            Public Property PhoneId As String
            Public Property SoftwareVersion As String
            Public Property PhoneStatus As Integer
            ''' <summary>
            ''' Reason is an integer code, and ReasonString holds its text in a separate column.
            ''' </summary>
            Public Property Reason As Integer
            Public Property ReasonString As String
            Public Property CreatedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        Public Class ninja_keys_license_codes_phoneids_deletes
            Public Property GUID As String
            Public Property PhoneIdGUID As String
            Public Property LicenseKey As String
            Public Property PhoneId As String
            Public Property DeletedDate As Date
            Public Property RoboTimeStamp As Date
        End Class
    End Class

End Class
End Namespace
