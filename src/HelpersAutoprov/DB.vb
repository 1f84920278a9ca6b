Namespace HelpersAutoprov
    Public Class DB
        ''' <summary>
        ''' The table of a dbTables member carries the member's name.
        ''' </summary>
        Public Shared Function GetTableName(table As AutoprovConsts.dbTables) As String
            Return [Enum].GetName(GetType(AutoprovConsts.dbTables), table)
        End Function
    End Class
End Namespace
