Namespace XLicense
    Public Class Enums
        ''' <summary>
        ''' Only a Primary server seeds its base configuration and copies account credentials.
        ''' </summary>
        Public Enum ServerType
            Primary = 1
            Secondary = 2
        End Enum
    End Class
End Namespace
