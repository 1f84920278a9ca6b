' Stand-in for Data of the outside helper library HelpersObnorelPublic: only the members the
' project calls.
Imports System.Reflection
Imports System.Web
Imports System.Xml
Imports System.Xml.Serialization

Namespace HelpersObnorelPublic
Public Class Data

    Public Shared Function XMLtoGeneric(Of T)(xml As String, rootName As String, extraTypes As Type()) As T
        Dim serializer As New XmlSerializer(GetType(T), Nothing, If(extraTypes, New Type() {}), New XmlRootAttribute(rootName), Nothing)
        Using reader As New IO.StringReader(xml)
            Return CType(serializer.Deserialize(reader), T)
        End Using
    End Function

    Public Shared Function GenericToXML(Of T)(obj As T, rootName As String) As XmlDocument
        Dim serializer As New XmlSerializer(GetType(T), New XmlRootAttribute(rootName))
        Dim doc As New XmlDocument
        Using writer As XmlWriter = doc.CreateNavigator.AppendChild
            serializer.Serialize(writer, obj)
        End Using
        Return doc
    End Function

    ''' <summary>
    ''' Fills the properties named in the query, ignoring case, with the URL-decoded values. A
    ''' value that does not fit its property leaves it unset.
    ''' </summary>
    Public Shared Function QueryStringToObject(Of T As New)(query As String) As T
        Dim obj As New T
        Dim values = HttpUtility.ParseQueryString(If(query, "").TrimStart("?"c))
        For Each prop As PropertyInfo In GetType(T).GetProperties
            If values(prop.Name) IsNot Nothing Then
                Try
                    prop.SetValue(obj, ConvertTo(values(prop.Name), prop.PropertyType))
                Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                End Try
            End If
        Next
        Return obj
    End Function

    ''' <summary>
    ''' One object per row, its properties filled from the columns of the same name (ignoring case).
    ''' </summary>
    Public Shared Function DataTableToList(Of T As New)(table As DataTable) As List(Of T)
        Dim list As New List(Of T)
        For Each row As DataRow In table.Rows
            Dim item As New T
            For Each column As DataColumn In table.Columns
                Dim prop As PropertyInfo = GetType(T).GetProperty(column.ColumnName, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                If prop IsNot Nothing AndAlso Not IsDBNull(row(column)) Then prop.SetValue(item, ConvertTo(row(column), prop.PropertyType))
            Next
            list.Add(item)
        Next
        Return list
    End Function

    Private Shared Function ConvertTo(value As Object, type As Type) As Object
        If type.IsEnum Then
            If TypeOf value Is String Then Return [Enum].Parse(type, CStr(value), True)
            Return [Enum].ToObject(type, CLng(value))
        End If
        Return CTypeDynamic(value, type)
    End Function

End Class
End Namespace
