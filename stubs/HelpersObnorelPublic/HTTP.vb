' Stand-in for HTTP of the outside helper library HelpersObnorelPublic: only the members the
' project calls. Each answer ends the request.
Imports System.Web

Namespace HelpersObnorelPublic
Public Class HTTP

    Public Enum ResponseType
        INLINEFILE
    End Enum

    Public Shared Sub ResponseBYTE(bytes As Byte(), fileName As String, type As ResponseType, encoding As Text.Encoding)
        Dim response As HttpResponse = HttpContext.Current.Response
        response.Clear()
        response.ContentType = MimeMapping.GetMimeMapping(fileName)
        response.ContentEncoding = encoding
        response.AddHeader("Content-Disposition", "inline; filename=" & fileName)
        response.BinaryWrite(bytes)
        response.End()
    End Sub

    Public Shared Sub ResponseString(text As String)
        Dim response As HttpResponse = HttpContext.Current.Response
        response.Clear()
        response.Write(text)
        response.End()
    End Sub

End Class
End Namespace
