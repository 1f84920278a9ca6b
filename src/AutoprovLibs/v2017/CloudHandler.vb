Imports System.Configuration
Imports System.Web

Namespace AutoprovLibs.v2017
''' <summary>
''' The program's start, registered in web.config: checks the database once, then hands each
''' request to the AES sample endpoint (path "aes") or to the licensing endpoint.
''' </summary>
Public Class CloudHandler
    Implements IHttpHandler

    Private Shared pDbChecked As Boolean
    Private Shared ReadOnly pLock As New Object

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        SyncLock pLock
            If Not pDbChecked Then
                Dim settings = ConfigurationManager.AppSettings
                Queries.CheckDB.CheckDbTables(CType([Enum].Parse(GetType(XLicense.Enums.ServerType), settings("ServerType")), XLicense.Enums.ServerType),
                                              CBool(settings("LicensingEnabled")),
                                              CBool(settings("LicensingUseInternRequest")))
                pDbChecked = True
            End If
        End SyncLock

        If context.Request.Path.EndsWith("/aes", StringComparison.OrdinalIgnoreCase) Then
            Cloud.AESCrypto.DoTask()
        Else
            Cloud.Services.DoTask()
        End If
    End Sub
End Class
End Namespace
