' Stand-in for XML of the outside helper library HelpersObnorelPublic: only the members the
' project calls.
Namespace HelpersObnorelPublic
Public Class XML
    Public Class Converts
        ''' <summary>
        ''' The document as UTF-8 bytes, without a byte order mark.
        ''' </summary>
        Public Shared Function XmlDocToBytes(doc As System.Xml.XmlDocument) As Byte()
            Using stream As New IO.MemoryStream
                Using writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(stream, New System.Xml.XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
                    doc.Save(writer)
                End Using
                Return stream.ToArray
            End Using
        End Function
    End Class
End Class
End Namespace
