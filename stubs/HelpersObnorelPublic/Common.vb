' Stand-in for Common of the outside helper library HelpersObnorelPublic: only the members the
' project calls.
Imports System.Globalization

Namespace HelpersObnorelPublic
Public Class Common

    Public Shared Function NewGUID(length As Integer) As String
        Dim guid As String = ""
        While guid.Length < length
            guid &= System.Guid.NewGuid.ToString("N")
        End While
        Return guid.Substring(0, length)
    End Function

    ''' <summary>
    ''' Equal ignoring case; Nothing equals "".
    ''' </summary>
    Public Shared Function StringsEqual(a As String, b As String) As Boolean
        Return StrComp(a, b, CompareMethod.Text) = 0
    End Function

    Public Shared Function ArrayToString(items As ArrayList, separator As String, Optional prefix As String = "", Optional suffix As String = "") As String
        Return String.Join(separator, items.Cast(Of Object).Select(Function(x) prefix & Convert.ToString(x) & suffix))
    End Function

    Public Shared Function OleDbDate(value As Date, withTime As Boolean) As String
        Return value.ToString(If(withTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), CultureInfo.InvariantCulture)
    End Function

    Public Shared Function MySqlDate(value As Date, withTime As Boolean) As String
        Return OleDbDate(value, withTime)
    End Function

    ''' <summary>
    ''' A quoted literal in the text form dates are stored in on SQLite.
    ''' </summary>
    Public Shared Function SQLiteDate(value As Date) As String
        Return "'" & OleDbDate(value, True) & "'"
    End Function

End Class
End Namespace
