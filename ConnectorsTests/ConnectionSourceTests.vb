Imports System.Data.Odbc
Imports System.Net
Imports System.Net.Sockets
Imports ConnectorsSettings.Connectors
Imports ConnectorsSources
Imports ConnectorsSources.Connectors

''' <summary>
''' Tests the connectors as the program builds them, through ConnectionSourceManager. The ODBC tests
''' need the PostgreSQL database named above, and the SQL tests need a server on the port that
''' SqlPort gives.
''' </summary>
Public Class ConnectionSourceTests

    ''' <summary>
    ''' The PostgreSQL database that .ci/run sets up on this machine; CONNECTORS_TEST_ODBC may name
    ''' another.
    ''' </summary>
    Private Shared ReadOnly OdbcConnectionString As String =
        If(Environment.GetEnvironmentVariable("CONNECTORS_TEST_ODBC"),
           "Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=5432;Database=connectors_test;Uid=connectors_test;Pwd=connectors_test;")

    ''' <summary>
    ''' The tests' own table in that database, made anew once a run.
    ''' </summary>
    Private Shared ReadOnly OdbcTable As New Lazy(Of String)(
        Function()
            ' Lazy runs this only on the first read of Value. Dropping the table first lets each
            ' run start from exactly two rows.
            Using conn As New OdbcConnection(OdbcConnectionString)
                conn.Open()
                Call New OdbcCommand("DROP TABLE IF EXISTS artikel_test", conn).ExecuteNonQuery()
                Call New OdbcCommand("CREATE TABLE artikel_test (artnr integer, bezeichnung text)", conn).ExecuteNonQuery()
                ' artnr is the name's length, so both rows get 6. The ö checks that non-ASCII text
                ' survives the Unicode driver.
                For Each name As String In {"Ziegel", "Mörtel"}
                    ' ODBC binds "?" markers by position, so the parameters must be added in
                    ' column order; their names don't matter.
                    Using insert As New OdbcCommand("INSERT INTO artikel_test VALUES (?, ?)", conn)
                        insert.Parameters.AddWithValue("artnr", name.Length)
                        insert.Parameters.AddWithValue("bezeichnung", name)
                        insert.ExecuteNonQuery()
                    End Using
                Next
            End Using
            Return "artikel_test"
        End Function)

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this path is worked out once per
    ''' test.
    ''' </summary>
    Private ReadOnly _errorLog As String = Path.Combine(NewFolder(), "errors.log")

    ''' <summary>
    ''' The host argument carries either the whole ODBC connection string or the SQL server address.
    ''' db_name is "Demo" and header is empty. Setting a log-file handler keeps ShowError from
    ''' opening a message box during a test run.
    ''' </summary>
    Private Function Source(provider As String, user As String, pass As String, host As String, table As String) As IConnectionSource
        Dim created As IConnectionSource = New ConnectionSourceManager(provider, user, pass, host, "", "Demo", table, "").CreateConnectionSource()
        created.MsgHandler = New ErrHandlerLogFile(New FileInfo(_errorLog))
        Return created
    End Function

    ''' <summary>
    ''' Checks what ConnectionSource.BindingSource promises: the selection column comes first and is
    ''' False in every row.
    ''' </summary>
    Private Shared Sub AssertTickColumnIsFalse(rows As BindingSource)
        Dim table As DataTable = CType(rows.DataSource, DataTable)
        Assert.Equal(ConnectionSource.SELECTION_COLUMN_NAME, table.Columns(0).ColumnName)
        Assert.All(table.Rows.Cast(Of DataRow), Sub(r) Assert.False(CBool(r("selection"))))
    End Sub

    <Fact>
    Public Sub OdbcGivesTheTablesRowsWithATickColumn()
        ' The lowercase "odbc" works because provider names are matched in any case, as the last
        ' test shows.
        Dim odbc As IConnectionSource = Source("odbc", "", "", OdbcConnectionString, OdbcTable.Value)

        Assert.True(odbc.CreateAndOpenConnection())

        Dim ds As DataSet = odbc.GetDataSet()
        ' The names are sorted because the query has no ORDER BY, so row order isn't fixed.
        Assert.Equal({"Mörtel", "Ziegel"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("bezeichnung"))).OrderBy(Function(n) n))
        Dim rows As BindingSource = odbc.BindingSource()
        Assert.Equal(2, rows.Count)
        AssertTickColumnIsFalse(rows)
        ' The selection column comes first, then the table's columns in the order CREATE TABLE
        ' gave them.
        Assert.Equal({"selection", "artnr", "bezeichnung"}, CType(rows.DataSource, DataTable).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
    End Sub

    <Fact>
    Public Sub SqlGivesTheTablesRowsAndColumns()
        Dim sql As IConnectionSource = Source("SQL", "demo", "demo", "127.0.0.1," & SqlPort(), "dbo.Artikel")

        Assert.True(sql.CreateAndOpenConnection())

        Assert.Equal({"ArtNr", "Bezeichnung", "Preis", "Lager"}, sql.Columns())
        Assert.Equal(3, sql.GetDataSet().Tables(0).Rows.Count)
        Dim rows As BindingSource = sql.BindingSource()
        Assert.Equal(3, rows.Count)
        ' rows(1) is the second row, so this relies on the order in which the server returns the
        ' rows.
        Assert.Equal("Mörtel, Kalkzement", CType(rows(1), DataRowView)("Bezeichnung"))
        AssertTickColumnIsFalse(rows)
    End Sub

    <Fact>
    Public Sub SqlOnAClosedPortRaisesConnectionErrorAndReturnsFalse()
        ' Port 0 lets the system choose a free port. Stopping the listener leaves a port where
        ' nothing accepts connections, so opening fails.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim closedPort As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim sql As IConnectionSource = Source("SQL", "demo", "demo", "127.0.0.1," & closedPort, "dbo.Artikel")
        Dim raised As String = Nothing
        AddHandler sql.ConnectionError, Sub(connectionString, ex) raised = connectionString

        Assert.False(sql.CreateAndOpenConnection())

        ' Contains, not Equal, because the connection string holds more than the host and port.
        Assert.Contains("127.0.0.1," & closedPort, raised)
    End Sub

    <Fact>
    Public Sub OdbcWithAWrongPasswordRaisesConnectionErrorAndReportsToTheHandler()
        ' "falsch" is put in front of the real password, so the login fails while the rest of the
        ' string stays the same.
        Dim wrong As String = OdbcConnectionString.Replace("Pwd=", "Pwd=falsch")
        Dim odbc As IConnectionSource = Source("ODBC", "", "", wrong, "artikel_test")
        Dim raised As String = Nothing
        Dim raisedError As Exception = Nothing
        AddHandler odbc.ConnectionError, Sub(connectionString, ex)
                                             raised = connectionString
                                             raisedError = ex
                                         End Sub

        Assert.False(odbc.CreateAndOpenConnection())

        ' Equal shows that the event carries exactly the string given as host.
        Assert.Equal(wrong, raised)
        ' The log file must hold the exception's message, so the ODBC connector also reports the
        ' error to the MsgHandler.
        Assert.Contains(raisedError.Message, File.ReadAllText(_errorLog))
    End Sub

    <Fact>
    Public Sub ParseConnectionTypeFollowsItsRulesInOrder()
        Dim folder As String = NewFolder()
        Dim existing = Function(name As String)
                           Dim file As String = Path.Combine(folder, name)
                           IO.File.WriteAllText(file, "")
                           Return file
                       End Function
        Dim parse = Function(dbPath As String, dbName As String, table As String)
                        Return ConnectionSourceManager.ParseConnectionType(New ProviderSettings With {.db_path = dbPath, .db_name = dbName, .table_name = table})
                    End Function

        ' With no path, SQL needs both db_name and table_name; lacking either gives UNKNOWN.
        Assert.Equal(ConnectionSources.SQL, parse("", "Demo", "Artikel"))
        Assert.Equal(ConnectionSources.UNKNOWN, parse("", "", "Artikel"))
        ' An existing file decides by its extension even when db_name and table_name are set, and
        ' the extension is matched in any case (d.CSV).
        Assert.Equal(ConnectionSources.CSV, parse(existing("a.csv"), "Demo", "Artikel"))
        Assert.Equal(ConnectionSources.Excel, parse(existing("b.xlsm"), "", ""))
        Assert.Equal(ConnectionSources.ADO, parse(existing("c.mdb"), "", ""))
        Assert.Equal(ConnectionSources.CSV, parse(existing("d.CSV"), "Demo", "Artikel"))
        ' A path to a missing file is ignored, so the db_name and table_name rule applies: both
        ' set gives SQL, no table gives UNKNOWN.
        Assert.Equal(ConnectionSources.SQL, parse(Path.Combine(folder, "fehlt.csv"), "Demo", "Artikel"))
        Assert.Equal(ConnectionSources.UNKNOWN, parse(Path.Combine(folder, "fehlt.csv"), "Demo", ""))
    End Sub

    <Fact>
    Public Sub CreateConnectionSourcePicksTheConnectorByProviderNameAndPath()
        Dim create = Function(provider As String, dbPath As String)
                         Return New ConnectionSourceManager(provider, "", "", "", dbPath, "", "", "").CreateConnectionSource()
                     End Function

        Assert.IsType(Of ConnectionSourceODBC)(create("oDbC", ""))
        Assert.IsType(Of ConnectionSourceSQL)(create("sql", ""))
        Assert.Equal(ConnectionSources.SQL, create("sql", "").ConnectionSourceType)
        Assert.IsType(Of ConnectionSourceCSV)(create("CSV", "/daten/a.csv"))
        ' For ado and excel the path's extension, in any case, picks the older connector: .mdb and
        ' .xls. Any other extension, or none, picks the newer one.
        Assert.IsType(Of ConnectionSourceADOOld)(create("ado", "/daten/a.mdb"))
        Assert.IsType(Of ConnectionSourceADOOld)(create("ado", "/daten/A.MDB"))
        Assert.IsType(Of ConnectionSourceADO)(create("ADO", "/daten/a.accdb"))
        Assert.IsType(Of ConnectionSourceADO)(create("ADO", ""))
        Assert.IsType(Of ConnectionSourceExcelOld)(create("excel", "/daten/a.xls"))
        Assert.IsType(Of ConnectionSourceExcelOld)(create("excel", "/daten/A.XLS"))
        Assert.IsType(Of ConnectionSourceExcel)(create("Excel", "/daten/a.xlsx"))
        ' An unknown provider name gives Nothing rather than a connector.
        Assert.Null(create("Unbekannt", ""))
        ' The overload that takes a ConnectionSources value ignores the empty provider name.
        Assert.IsType(Of ConnectionSourceODBC)(New ConnectionSourceManager("", "", "", "", "", "", "", "").CreateConnectionSource(ConnectionSources.ODBC))
    End Sub
End Class
