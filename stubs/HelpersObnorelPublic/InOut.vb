' Stand-in for InOut of the outside helper library HelpersObnorelPublic: only the members the
' project calls.
Namespace HelpersObnorelPublic
Public Class InOut

    ''' <summary>
    ''' The file's text, or "" with the failure in ex.
    ''' </summary>
    Public Shared Function ReadTextData(fileName As String, ByRef ex As Exception) As String
        Try
            Return IO.File.ReadAllText(fileName)
        Catch e As Exception
            ex = e
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The file's bytes, or Nothing when it is missing.
    ''' </summary>
    Public Shared Function FileToByteArray(folder As String, fileName As String) As Byte()
        Dim path As String = IO.Path.Combine(folder, fileName)
        If Not IO.File.Exists(path) Then Return Nothing
        Return IO.File.ReadAllBytes(path)
    End Function

    Public Shared Function ByteArrayToString(bytes As Byte(), encoding As Text.Encoding) As String
        Return encoding.GetString(bytes)
    End Function

End Class
End Namespace
