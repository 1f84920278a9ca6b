Imports System.Xml.Linq

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Databases for the tests, given to the helper library through config files as the host's is,
''' and rows seeded through it. Tests.dll.config points at the host's database.
''' </summary>
Friend Module TestDb
    Friend Const MySqlServer As String = "Server=127.0.0.1;Port=3306;User ID=autoprov;Password=autoprov"

    ''' <summary>
    ''' Runs body in an application domain of its own whose config file points at an empty
    ''' database of the kind ("mySql", "SQLite" or "oleDB", the last two on a new SQLite file).
    ''' Mono reads a config file once, so each database gets its own domain.
    ''' </summary>
    Friend Sub InEmptyDb(kind As String, body As CrossAppDomainDelegate)
        Dim connectionString As String = MySqlServer & ";Database=autoprov_test"
        If kind = "mySql" Then
            Using conn As New MySqlConnector.MySqlConnection(MySqlServer), cmd = conn.CreateCommand
                conn.Open()
                cmd.CommandText = "DROP DATABASE IF EXISTS autoprov_test; CREATE DATABASE autoprov_test"
                cmd.ExecuteNonQuery()
            End Using
        Else
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath, "autoprov_test.sqlite")
            IO.File.Delete(file)
            connectionString = "Data Source=" & file
        End If
        Dim doc As XDocument = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        doc.Descendants("add").First(Function(x) x.@key = "DbType").@value = kind
        doc.Descendants("add").First(Function(x) x.@name = "Autoprov").@connectionString = connectionString
        Dim configFile As String = IO.Path.Combine(IO.Path.GetTempPath, "autoprov_test.config")
        doc.Save(configFile)
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = configFile}
        Dim domain As AppDomain = AppDomain.CreateDomain("autoprov_test", Nothing, setup)
        Try
            domain.SetData("body", body)
            domain.DoCallBack(AddressOf RunBody)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' Assertion failures do not cross domains, so their text comes back in a plain Exception.
    ''' </summary>
    Private Sub RunBody()
        Try
            CType(AppDomain.CurrentDomain.GetData("body"), CrossAppDomainDelegate).Invoke()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Friend Sub Insert(table As AutoprovConsts.dbTables, ParamArray fields() As Object)
        Dim values As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
        For n As Integer = 0 To fields.Length - 1 Step 2
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue(CStr(fields(n)), fields(n + 1)))
        Next
        Assert.True(HelpersObnorelPublic.SQL2.SaveRow(DB.GetTableName(table), values, "GUID", values(0).Value))
    End Sub

    Friend Function Columns(table As AutoprovConsts.dbTables) As List(Of String)
        Return HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DB.GetTableName(table), "*", "", HelpersObnorelPublic.SQL2.OrderBY.ASC, "", 1).Columns.Cast(Of DataColumn).Select(Function(x) x.ColumnName).ToList
    End Function
End Module
