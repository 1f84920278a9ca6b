' Stand-in for SQL2 of the outside helper library HelpersObnorelPublic, which cannot be had:
' only the members the project calls. MySQL runs on MySqlConnector (MariaDB), SQLite on
' Mono.Data.Sqlite; the OleDB (Microsoft Access) kind cannot run here, so it runs on an SQLite file.
' The kind comes from the appSetting "DbType", the connection from the connection string "Autoprov",
' both read once.
Imports System.Configuration
Imports System.Data.Common
Imports System.Text

Namespace HelpersObnorelPublic
Public Class SQL2

    Public Enum dbTypes
        mySql
        oleDB
        SQLite
    End Enum

    Public Enum OrderBY
        ASC
    End Enum

    Public Class FieldValue
        Public Property Name As String
        Public Property Value As Object

        Public Sub New(_name As String, _value As Object)
            Name = _name
            Value = _value
        End Sub
    End Class

    Private Shared ReadOnly pDbType As dbTypes = CType([Enum].Parse(GetType(dbTypes), ConfigurationManager.AppSettings("DbType"), True), dbTypes)
    Private Shared ReadOnly pConnectionString As String = ConfigurationManager.ConnectionStrings("Autoprov").ConnectionString

    Public Shared Function GetDbType() As dbTypes
        Return pDbType
    End Function

    Private Shared Function Connect() As DbConnection
        Dim conn As DbConnection
        If GetDbType() = dbTypes.mySql Then
            conn = New MySqlConnector.MySqlConnection(pConnectionString)
        Else
            conn = New Mono.Data.Sqlite.SqliteConnection(pConnectionString)
        End If
        conn.Open()
        Return conn
    End Function

    ''' <summary>
    ''' Runs sql with values bound to @p0, @p1 …; SQLite gets dates as the text SQLiteDate writes,
    ''' and on the oleDB kind an Access date literal #…# in the form OleDbDate writes becomes that text.
    ''' </summary>
    Private Shared Function NewCommand(conn As DbConnection, sql As String, values As IList) As DbCommand
        Dim cmd As DbCommand = conn.CreateCommand()
        If GetDbType() = dbTypes.oleDB Then sql = RegularExpressions.Regex.Replace(sql, "#(\d{4}-\d\d-\d\d( \d\d:\d\d:\d\d)?)#", "'$1'")
        cmd.CommandText = sql
        For n As Integer = 0 To values.Count - 1
            Dim parameter As DbParameter = cmd.CreateParameter()
            parameter.ParameterName = "@p" & n
            parameter.Value = If(values(n), DBNull.Value)
            If TypeOf values(n) Is Date AndAlso GetDbType() <> dbTypes.mySql Then parameter.Value = Common.MySqlDate(CDate(values(n)), True)
            cmd.Parameters.Add(parameter)
        Next
        Return cmd
    End Function

    Private Shared Function Execute(sql As String, values As IList) As Integer
        Using conn As DbConnection = Connect(), cmd As DbCommand = NewCommand(conn, sql, values)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Private Shared Function Query(sql As String, values As IList) As DataTable
        Dim table As New DataTable
        Using conn As DbConnection = Connect(), cmd As DbCommand = NewCommand(conn, sql, values), reader As DbDataReader = cmd.ExecuteReader()
            For n As Integer = 0 To reader.FieldCount - 1
                table.Columns.Add(reader.GetName(n), reader.GetFieldType(n))
            Next
            While reader.Read()
                Dim rowValues(reader.FieldCount - 1) As Object
                reader.GetValues(rowValues)
                table.Rows.Add(rowValues)
            End While
        End Using
        Return table
    End Function

    Private Shared Function Where(sqlWhere As String) As String
        Return If(sqlWhere > "", " WHERE " & sqlWhere, "")
    End Function

    Public Shared Function GetDataTable(sql As StringBuilder, ParamArray values() As Object) As DataTable
        Return Query(sql.ToString, values)
    End Function

    Public Shared Function ExecuteCommand(sql As String) As Boolean
        Execute(sql, New Object() {})
        Return True
    End Function

    Public Shared Function ExecuteCommand(sql As StringBuilder) As Boolean
        Return ExecuteCommand(sql.ToString)
    End Function

    Public Shared Function SELECT_COUNT_FROM_TABLE(table As String, Optional sqlWhere As String = "") As Integer
        Return CInt(Query("SELECT COUNT(*) FROM " & table & Where(sqlWhere), New Object() {}).Rows(0)(0))
    End Function

    Public Shared Function SELECT_FROM_TABLE(table As String) As DataTable
        Return SELECT_FROM_TABLE(table, "*", "", OrderBY.ASC, "", 0)
    End Function

    Public Shared Function SELECT_FROM_TABLE(table As String, sqlWhere As String, orderField As String) As DataTable
        Return SELECT_FROM_TABLE(table, "*", orderField, OrderBY.ASC, sqlWhere, 0)
    End Function

    ''' <summary>
    ''' A limit of 0 means no limit.
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE(table As String, fields As String, orderField As String, orderDirection As OrderBY, sqlWhere As String, limit As Integer) As DataTable
        Dim sql As String = String.Format("SELECT {0} FROM {1}{2}", fields, table, Where(sqlWhere))
        If orderField > "" Then sql &= String.Format(" ORDER BY {0} {1}", orderField, orderDirection)
        If limit > 0 Then sql &= " LIMIT " & limit
        Return Query(sql, New Object() {})
    End Function

    ''' <summary>
    ''' The field of the first row, as fieldType; Nothing when there is no row or no value.
    ''' </summary>
    Public Shared Function SELECT_SCALAR_FROM_TABLE(table As String, field As String, sqlWhere As String, fieldType As Type) As Object
        Dim rows As DataRowCollection = SELECT_FROM_TABLE(table, field, "", OrderBY.ASC, sqlWhere, 1).Rows
        If rows.Count = 0 OrElse IsDBNull(rows(0)(0)) Then Return Nothing
        Return CTypeDynamic(rows(0)(0), fieldType)
    End Function

    ''' <summary>
    ''' Updates the row whose keyField holds keyValue, or inserts it when there is none (always
    ''' with forceInsert). False when the database refuses.
    ''' </summary>
    Public Shared Function SaveRow(table As String, fields As IEnumerable, keyField As String, keyValue As Object, Optional forceInsert As Boolean = False) As Boolean
        Dim values As List(Of FieldValue) = fields.Cast(Of FieldValue).Where(Function(x) Not Common.StringsEqual(x.Name, keyField)).ToList
        Dim args As New List(Of Object)(values.Select(Function(x) x.Value))
        args.Add(keyValue)
        Dim sql As String
        Try
            If Not forceInsert AndAlso CInt(Query(String.Format("SELECT COUNT(*) FROM {0} WHERE `{1}`=@p0", table, keyField), New Object() {keyValue}).Rows(0)(0)) > 0 Then
                Dim sets As IEnumerable(Of String) = values.Select(Function(x, n) String.Format("`{0}`=@p{1}", x.Name, n))
                sql = String.Format("UPDATE {0} SET {1} WHERE `{2}`=@p{3}", table, String.Join(",", sets), keyField, values.Count)
            Else
                Dim names As IEnumerable(Of String) = values.Select(Function(x) "`" & x.Name & "`").Concat({"`" & keyField & "`"})
                sql = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", table, String.Join(",", names), String.Join(",", args.Select(Function(x, n) "@p" & n)))
            End If
            Execute(sql, args)
            Return True
        Catch ex As DbException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts each row; a row without keyField gets a new key. count grows by the rows written.
    ''' </summary>
    Public Shared Function SaveMultiRows(table As String, rows As List(Of List(Of FieldValue)), keyField As String, keyType As Type, ByRef count As Integer) As Boolean
        Return SaveRows(table, rows, keyField, keyType, count, True)
    End Function

    ''' <summary>
    ''' Updates or inserts each row by keyField. count grows by the rows written.
    ''' </summary>
    Public Shared Function UpdateMultiRows(table As String, rows As List(Of List(Of FieldValue)), keyField As String, keyType As Type, ByRef count As Integer) As Boolean
        Return SaveRows(table, rows, keyField, keyType, count, False)
    End Function

    Private Shared Function SaveRows(table As String, rows As List(Of List(Of FieldValue)), keyField As String, keyType As Type, ByRef count As Integer, forceInsert As Boolean) As Boolean
        Dim allSaved As Boolean = True
        For Each row In rows
            Dim key As FieldValue = row.Find(Function(x) Common.StringsEqual(x.Name, keyField))
            Dim keyValue As Object = If(key Is Nothing, CTypeDynamic(Common.NewGUID(32), keyType), key.Value)
            If SaveRow(table, row, keyField, keyValue, forceInsert) Then
                count += 1
            Else
                allSaved = False
            End If
        Next
        Return allSaved
    End Function

    Public Shared Function DELETE_FROM_TABLE(table As String, sqlWhere As StringBuilder) As Boolean
        Return ExecuteCommand("DELETE FROM " & table & Where(sqlWhere.ToString))
    End Function

    ''' <summary>
    ''' Creates the table with its fields, or adds the fields it lacks. A MySQL field goes after
    ''' the column its "after" names, or last when there is no such column.
    ''' </summary>
    Public Shared Sub CheckDBTable(table As String, fields As ArrayList)
        Dim columns As List(Of CheckDBField) = fields.Cast(Of CheckDBField).ToList
        Dim existing As List(Of String) = ColumnNames(table)
        If existing.Count = 0 Then
            Dim definitions As List(Of String) = columns.Select(Function(x) x.Definition).ToList
            Dim keys As List(Of String) = columns.Where(Function(x) x.PrimaryKey).Select(Function(x) "`" & x.Name & "`").ToList
            If keys.Count > 0 Then definitions.Add(String.Format("PRIMARY KEY ({0})", String.Join(",", keys)))
            ExecuteCommand(String.Format("CREATE TABLE {0} ({1})", table, String.Join(", ", definitions)))
            Return
        End If
        For Each column In columns.Where(Function(x) Not existing.Contains(x.Name, StringComparer.OrdinalIgnoreCase)).ToList
            Dim after As String = ""
            If GetDbType() = dbTypes.mySql AndAlso existing.Contains(column.After, StringComparer.OrdinalIgnoreCase) Then after = " AFTER `" & column.After & "`"
            ExecuteCommand(String.Format("ALTER TABLE {0} ADD COLUMN {1}{2}", table, column.Definition, after))
            existing.Add(column.Name)
        Next
    End Sub

    Private Shared Function ColumnNames(table As String) As List(Of String)
        Dim sql As String = "SELECT name FROM pragma_table_info(@p0)"
        If GetDbType() = dbTypes.mySql Then sql = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME=@p0"
        Return Query(sql, New Object() {table}).Rows.Cast(Of DataRow).Select(Function(x) x(0).ToString).ToList
    End Function

    ''' <summary>
    ''' A column as CheckDBTable makes it: the TableField classes of each kind fill it in.
    ''' </summary>
    Public MustInherit Class CheckDBField
        Public ReadOnly Property Name As String
        Friend ColumnType As String
        Friend DefaultValue As String
        Friend After As String = ""
        Friend PrimaryKey As Boolean

        Protected Sub New(_name As String, _columnType As String, _defaultValue As String, _primaryKey As Boolean)
            Name = _name
            ColumnType = _columnType
            DefaultValue = _defaultValue
            PrimaryKey = _primaryKey
        End Sub

        Friend ReadOnly Property Definition As String
            Get
                Dim text As String = String.Format("`{0}` {1}", Name, ColumnType)
                If DefaultValue > "" Then text &= String.Format(" DEFAULT '{0}'", Replace(DefaultValue, "'", "''"))
                Return text
            End Get
        End Property
    End Class

End Class
End Namespace
