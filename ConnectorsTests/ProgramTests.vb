Imports Common
Imports ConnectorsGUI_DX
Imports ConnectorsSources.Connectors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Tests the program's pieces against the settings file and SQL server set up in TestData:
''' command-line parsing, DataSourceFacade finding a template and opening its SQL source, the
''' selection strategies and SelectionManager on a grid, column visibility, and ResultFile writing
''' rows or an error as XML. Each test instance writes its own settings file, so one test's edits
''' never reach another. The SQL server behind those files is started once and shared. The grid
''' tests rely on the server's three-row table.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' A field initializer, so it runs again for each test instance that xUnit creates.
    ''' </summary>
    Private ReadOnly _settingsFile As String = WriteSettingsFile()

    <Fact>
    Public Sub TheParserReadsValuesWithSpacesAndLeavesOutMissingKeys()
        ' A value runs up to the next /key=, so spaces stay inside it, and keys come back in lower
        ' case ("TEMPLATE" gives "template").
        Dim args As Dictionary(Of String, String) = New CmdLineParserWithoutQuotas().Parse(
            "/settings=/home/a b/Einstellungen.xml /TEMPLATE=Artikel SQL /result=/tmp/r.xml")

        Assert.Equal("/home/a b/Einstellungen.xml", args("settings"))
        Assert.Equal("Artikel SQL", args("template"))
        Assert.Equal("/tmp/r.xml", args("result"))
        ' Absent keys are not added, so indexing args("object") would throw KeyNotFoundException.
        Assert.False(args.ContainsKey("object"))
        ' The test runner's own command line has none of the program's arguments.
        Assert.Equal(String.Empty, New CommandLineParams(New CmdLineParserWithoutQuotas).TemplateKey)
    End Sub

    <Fact>
    Public Sub TheFacadeFindsTheTemplateAndReadsItsRows()
        ' The lower-case key still finds "Artikel SQL", so template lookup ignores case.
        Dim facade As New DataSourceFacade(_settingsFile, "artikel sql")

        Assert.Equal("Artikel SQL", facade.Template.GroupCommonKey)
        Dim source As IConnectionSource = facade.GetDataSource()
        Assert.IsType(Of ConnectionSourceSQL)(source)
        Assert.True(source.CreateAndOpenConnection())
        Dim rows As BindingSource = source.BindingSource()
        Assert.Equal(3, rows.Count)
        ' The selection column is not in the source table; it starts False for all three rows.
        Assert.Equal({False, False, False}, rows.Cast(Of DataRowView).Select(Function(r) CBool(r("selection"))))
    End Sub

    <Fact>
    Public Sub TheSelectionStrategiesAndTheManagerCountTheTickedRows()
        Dim source As IConnectionSource = New DataSourceFacade(_settingsFile, "Artikel SQL").GetDataSource()
        source.CreateAndOpenConnection()
        Dim view As New GridView()
        ' The GridControl is what binds the view to the rows; without it the view has no data to
        ' edit.
        Dim grid As New GridControl() With {.MainView = view, .DataSource = source.BindingSource()}
        Dim shown As New List(Of Integer)
        Dim manager As New SelectionManager(view, Sub(count) shown.Add(count))

        view.SetRowCellValue(1, "selection", True)
        ' Setting the same value again changes nothing: the count stays 1 and the callback is not
        ' called a second time.
        view.SetRowCellValue(1, "selection", True)
        Assert.Equal(1, manager.Count)
        Assert.Equal({1}, shown)

        ' Swap flips every row: row 1 was True, rows 0 and 2 False, giving True, False, True and a
        ' count of 2.
        Call New SelectionSwap(manager).ApplySelection(view, view.Columns("selection"))
        Assert.Equal(2, manager.Count)
        Assert.Equal({True, False, True}, Enumerable.Range(0, 3).Select(Function(i) CBool(view.GetRowCellValue(i, "selection"))))
        Call New SelectionAll(manager).ApplySelection(view, view.Columns("selection"))
        Assert.Equal(3, manager.Count)
        ' A single cell edit also updates the count, from 3 to 2.
        view.SetRowCellValue(0, "selection", False)
        Assert.Equal(2, manager.Count)
        Call New SelectionNone(manager).ApplySelection(view, view.Columns("selection"))
        Assert.Equal(0, manager.Count)
        ' The callback's last call reports the cleared selection.
        Assert.Equal(0, shown.Last())
    End Sub

    <Fact>
    Public Sub OnlyMappedColumnsAndTheAlwaysVisibleOnesStayVisible()
        ' The first set holds mapped columns, the second the columns shown regardless of mapping.
        Dim strategy As New ColumnsVisibleMapped(New HashSet(Of String) From {"ArtNr", "Preis"}, New HashSet(Of String) From {"selection"})

        Assert.True(strategy.IsColumnVisible("ArtNr"))
        Assert.True(strategy.IsColumnVisible("selection"))
        Assert.False(strategy.IsColumnVisible("Lager"))
        ' Column names match case-sensitively here, unlike template keys.
        Assert.False(strategy.IsColumnVisible("artnr"))
    End Sub

    <Fact>
    Public Sub TheResultFileHoldsTheMappedValuesOfTheRowsOrTheError()
        ' The template maps ArtNr to ArtikelNr, Bezeichnung to Kurztext and Preis to Preis, and
        ' gives Einheit no source but the default Stk.
        Dim template = New DataSourceFacade(_settingsFile, "Artikel SQL").Template
        Dim resultPath As String = Path.Combine(NewFolder(), "result.xml")
        Dim resultFile As New ResultFile(resultPath, template)
        Dim complete As New ResultRow
        complete.AddValue("ArtNr", "1001")
        complete.AddValue("Bezeichnung", "Ziegel <rot>")
        complete.AddValue("Preis", "0.89")
        Dim withoutPrice As New ResultRow
        withoutPrice.AddValue("ArtNr", "1002")
        withoutPrice.AddValue("Bezeichnung", "Mörtel")

        Assert.True(resultFile.WriteResultFile({complete, withoutPrice}))

        Dim written As New XmlDocument
        written.Load(resultPath)
        Dim items As XmlNodeList = written.SelectNodes("/root/Artikel")
        Assert.Equal(2, items.Count)
        Assert.Equal("1001", items(0).SelectSingleNode("ArtikelNr").InnerText)
        ' The angle brackets round-trip as text, so values are escaped when written.
        Assert.Equal("Ziegel <rot>", items(0).SelectSingleNode("Kurztext").InnerText)
        Assert.Equal("0.89", items(0).SelectSingleNode("Preis").InnerText)
        ' Einheit has no source value, so it carries the template default in its default
        ' attribute.
        Assert.Equal("Stk", CType(items(0).SelectSingleNode("Einheit"), XmlElement).GetAttribute("default"))
        ' A row with no Preis value yields the text "Preis", not the template default "0".
        Assert.Equal("Preis", items(1).SelectSingleNode("Preis").InnerText)

        ' The error overload rewrites the same file.
        Assert.True(resultFile.WriteResultFile("Verbindung fehlgeschlagen"))

        written.Load(resultPath)
        Assert.Equal("connection_open", written.SelectSingleNode("/root/Err/source").InnerText)
        Assert.Equal("Verbindung fehlgeschlagen", written.SelectSingleNode("/root/Err/msg").InnerText)
        ' No Artikel element is left, so the error replaces the earlier rows rather than adding to
        ' them.
        Assert.Null(written.SelectSingleNode("/root/Artikel"))
    End Sub
End Class
