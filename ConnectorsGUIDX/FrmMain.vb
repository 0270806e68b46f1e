' Main window of a converter that shows source records in a grid, lets the user tick rows and
' writes the ticked rows' mapped fields to a result file. The constructor runs Prepare, which on
' the UI thread opens a splash screen, reads command-line arguments, loads the data through a
' background worker, marks mapped columns, restores the saved grid layout and wires selection
' counting. The facade, template, result file and the set of mapped field names are created once
' during startup and shared by saving, column hiding and error handling. Apply writes the result;
' closing the form saves the grid layout.
Imports System.ComponentModel
Imports System.IO
Imports Common
Imports ConnectorsSources.Connectors
Imports DevExpress.Data
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.IO.Path

Public Class FrmMain

    Private _splash As SplashScreen = Nothing
    Private _args As CommandLineParams
    Private _DSFacade As DataSourceFacade
    Private _resultFile As ResultFile
    Private _mappedColumns As HashSet(Of GridColumn)
    ''' <summary>
    ''' Field names of the columns the template maps; they decide which values go into each result
    ''' row and which columns stay visible when unmapped ones are hidden.
    ''' </summary>
    Private _mappedColumnsNames As HashSet(Of String)
    Private _gridLayout As GridLayout
    Private _selectionManager As SelectionManager
    Private _workerCompleted As Boolean

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Prepare()

    End Sub

    Private Sub InitSplashScreen()
        _splash = New SplashScreen()
        _splash.Show()
        _splash.AddAction(New SplashActionVersion(_splash))
        ' Pumps messages so the splash can paint before the long startup work blocks the thread.
        Application.DoEvents()

    End Sub

    Private Sub InitLog()
        mLog.Logger = New ConnectorsGUIDXLogger()
        Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        mLog.LogInfo($"{ass.FullName} gestartet.")
        mLog.LogInfo($"Command: {Command()}")
        mLog.LogInfo($"Args: Objekt={_args.DestinationObject}, Template={_args.TemplateKey}, Settings={_args.SettingsFilePath}")
    End Sub

    Private Sub InitDataSource()
        Try
            _splash.AddAction(New SplashActionBeforeLoadData(_splash))
            InitDataSourceBW()
            _splash.AddAction(New SplashActionAfterLoadData(_splash, GridView1.RowCount))
            InitMappedColumns()
        Catch ex As Exception
            MessageBox.Show($"Fehler beim Initialisieren der Datenquelle: {Environment.NewLine}{ex.Message}", "Initialisierungsfehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the worker and waits for it while still pumping messages. IsBusy stays true until the
    ''' completion callback, which is posted to the UI thread, has run, so after the loop the grid
    ''' is bound and RowCount holds the loaded rows.
    ''' </summary>
    Private Sub InitDataSourceBW()
        WorkerDataSource.RunWorkerAsync()

        While WorkerDataSource.IsBusy
            Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        End While
        BarAllRecords.Caption = GridView1.RowCount
    End Sub

    Private Sub WorkerDataSource_DoWork(sender As Object, e As DoWorkEventArgs) Handles WorkerDataSource.DoWork
        Try
            ' Runs on the worker thread: builds the facade, the result file and the open
            ' connection that later steps rely on.
            _DSFacade = New DataSourceFacade(_args.SettingsFilePath, _args.TemplateKey)
            Dim ds As IConnectionSource = _DSFacade.GetDataSource
            _resultFile = New ResultFile(_args.ResultFilePath, _DSFacade.Template)
            AddHandler ds.ConnectionError, AddressOf OnConnectionError
            ds.CreateAndOpenConnection()
            ' The rows are read here; the grid is bound on the UI thread in RunWorkerCompleted.
            e.Result = ds.BindingSource
        Catch ex As Exception
            MessageBox.Show($"Fehler beim Initialisieren der Datenquelle: {Environment.NewLine}{ex.Message}", "Initialisierungsfehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub WorkerDataSource_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles WorkerDataSource.RunWorkerCompleted
        _workerCompleted = True
        Grid.DataSource = e.Result
    End Sub

    ''' <summary>
    ''' Writes the connection error text into the result file, so whoever reads that file gets the
    ''' error message instead of rows.
    ''' </summary>
    Private Sub OnConnectionError(connSource As String, ex As Exception)
        mLog.LogEx(ex, $"Fehler beim Verbinden mit der Datenquelle {connSource}: {ex.Message}")
        MessageBox.Show($"Fehler beim Verbinden mit der Datenquelle: {Environment.NewLine}{ex.Message}", "Verbindungsfehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        _resultFile.WriteResultFile(ex.Message)
    End Sub

    ''' <summary>
    ''' Needs the grid's columns, which only exist after the data source is bound, so it must run
    ''' after InitDataSourceBW. Mapped columns get bold headers.
    ''' </summary>
    Private Sub InitMappedColumns()
        _mappedColumns = New HashSet(Of GridColumn)
        _mappedColumnsNames = New HashSet(Of String)
        For Each col As GridColumn In GridView1.Columns
            If _DSFacade.Template.MappingSettings.DestinationObjectPatternElementIsMappedIn(col.FieldName) Then
                _mappedColumns.Add(col)
                col.AppearanceHeader.Font = New Font(col.AppearanceHeader.Font, FontStyle.Bold)
                _mappedColumnsNames.Add(col.FieldName)
            End If
        Next
    End Sub

    Private Sub LoadGridLayout()
        Try
            _splash.AddAction(New SplashActionLoadLayout(_splash))
            GridView1.Columns("selection").Caption = " "
            ' Inner handler so a missing or unreadable layout file is only logged and the auto
            ' filter row and splash step still follow.
            Try
                _gridLayout = New GridLayout(GridView1, LayoutFilePath())
                _gridLayout.Load()
            Catch ex As Exception
                mLog.LogEx(ex, $"Error while loading Layout. Is the file missing?{Environment.NewLine}{ex.Message}")
            End Try
            GridView1.OptionsView.ShowAutoFilterRow = True
            _splash.AddAction(New SplashActionAfterLoadLayout(_splash))
        Catch ex As Exception
            mLog.LogEx(ex, $"Error in {NameOf(LoadGridLayout)}:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' One layout file per template key, for example key "A1" gives gl_A1.xml in the shared
    ''' documents folder.
    ''' </summary>
    Private Function LayoutFilePath() As String
        Return Combine(LayoutDir, $"gl_{_args.TemplateKey}.xml")
    End Function

    Private Function LayoutDir() As String
        Return Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "ElsaTec GmbH\GAEB-Konverter 10")
    End Function

    Private Sub btnSelectionAll_ItemClick(sender As System.Object, e As System.EventArgs) Handles btnSelectionAll.ItemClick
        ExecuteSelectionStrategy(New SelectionAll(_selectionManager))
    End Sub

    Private Sub btnSelectionNone_ItemClick(sender As System.Object, e As System.EventArgs) Handles btnSelectionNone.ItemClick
        ExecuteSelectionStrategy(New SelectionNone(_selectionManager))
    End Sub

    Private Sub btnSelectionSwap_ItemClick(sender As System.Object, e As System.EventArgs) Handles btnSelectionSwap.ItemClick
        ExecuteSelectionStrategy(New SelectionSwap(_selectionManager))
    End Sub

    ''' <summary>
    ''' All three selection buttons go through here with the wait cursor; a failing strategy is
    ''' logged, and the cursor is reset in every case.
    ''' </summary>
    Private Sub ExecuteSelectionStrategy(strategy As ISelectionStrategy)
        Try
            Cursor = Cursors.WaitCursor
            strategy.ApplySelection(GridView1, GetSelectionColumn())
        Catch ex As Exception
            mLog.LogEx(ex, $"Error in ExecuteSelectionStrategy of {strategy.GetType.FullName}")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Both apply buttons are enabled only while at least one row is selected, for example count 0
    ''' disables both and count 3 enables both.
    ''' </summary>
    Private Sub EnableApplyButtons()
        BtnApply.Enabled = _selectionManager.Count > 0
        BtnApplyAndClose.Enabled = _selectionManager.Count > 0
    End Sub

    Private Function GetSelectionColumn() As GridColumn
        Return GridView1.Columns("selection")
    End Function

    Private Sub chkHideNotAssignedColumns_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkHideNotAssignedColumns.CheckedChanged

        ' Checked means hide: showAll becomes False, so only mapped columns plus the selection
        ' column stay visible; unchecked shows every column.
        Dim strategy As IColVisibleStrategy = ColumnVisibleStrategy(Not chkHideNotAssignedColumns.Checked)
        For Each col As GridColumn In GridView1.Columns
            col.Visible = strategy.IsColumnVisible(col.FieldName)
        Next
    End Sub

    Private Function ColumnVisibleStrategy(showAll As Boolean) As IColVisibleStrategy
        If showAll Then
            Return New ColumnsVisibleAll()
        Else
            Return New ColumnsVisibleMapped(_mappedColumnsNames, New HashSet(Of String) From {"selection"})
        End If
    End Function

    Private Sub btnClose_ItemClick(sender As System.Object, e As System.EventArgs) Handles btnClose.ItemClick
        Close()
    End Sub

    Private Sub BtnApplyAndClose_ItemClick(sender As Object, e As System.EventArgs) Handles BtnApplyAndClose.ItemClick
        SaveResults()
        Close()
    End Sub

    Private Sub BtnApply_ItemClick(sender As Object, e As System.EventArgs) Handles BtnApply.ItemClick
        SaveResults()
    End Sub

    ''' <summary>
    ''' Visits data rows 0 to DataRowCount-1, so rows hidden by the grid filter are not visited.
    ''' Each ticked row adds one ResultRow, and the whole list is written in one call, even if it is
    ''' empty.
    ''' </summary>
    Private Sub SaveResults()
        Try
            Dim resultRows As IList(Of ResultRow) = New List(Of ResultRow)()
            For i As Integer = 0 To GridView1.DataRowCount - 1
                If GridView1.GetRowCellValue(i, "selection") Then
                    resultRows.Add(GetResultRow(i))
                End If
            Next
            _resultFile.WriteResultFile(resultRows)
        Catch ex As Exception
            mLog.LogEx(ex, $"Error while saving results to file: {ex.Message}")
            MessageBox.Show($"Fehler beim Speichern der Ergebnisse: {Environment.NewLine}{ex.Message}", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Holds only mapped fields, so the result has the same field names for every row, whatever the
    ''' visible columns are.
    ''' </summary>
    Private Function GetResultRow(rowHandle As Integer) As ResultRow
        Dim retRow As New ResultRow
        For Each fieldname As String In _mappedColumnsNames
            retRow.AddValue(fieldname, NZV(GridView1.GetRowCellValue(rowHandle, fieldname)))
        Next
        Return retRow
    End Function

    ''' <summary>
    ''' DBNull becomes an empty string and any other value goes through CStr, for example 42 gives
    ''' "42".
    ''' </summary>
    Private Function NZV(value As Object) As String
        If IsDBNull(value) Then
            Return ""
        Else
            Return CStr(value)
        End If
    End Function

    ''' <summary>
    ''' The layout is saved on every close, including after Apply and Close; errors are logged so
    ''' closing is never stopped.
    ''' </summary>
    Private Sub FrmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            SaveGridLayout()
        Catch ex As Exception
            mLog.LogEx(ex, $"Error in FormClosing: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' If the layout object was never built, the resulting exception is caught and logged here.
    ''' </summary>
    Private Sub SaveGridLayout()
        Try
            _gridLayout.Save()
        Catch ex As Exception
            mLog.LogEx(ex, $"Error in {NameOf(SaveGridLayout)}:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Callback given to SelectionManager; refreshes the count in the status bar and the apply
    ''' buttons together.
    ''' </summary>
    Private Sub UpdateSelectionCount(ByVal count As Integer)
        BarSelCount.Caption = count
        EnableApplyButtons()
    End Sub

    ''' <summary>
    ''' Posts the checkbox editor's value at once, so the cell value and the selection count change
    ''' on each click rather than when the cell loses focus.
    ''' </summary>
    Private Sub Editor_ValueChanged(s As Object, e As EventArgs)
        GridView1.PostEditor()
    End Sub

    ''' <summary>
    ''' Order matters: the arguments must exist before logging and loading, the grid must be bound
    ''' and its layout loaded before the selection manager is built, and EnableApplyButtons needs
    ''' that manager. Any failure is logged and shown, and the form still opens.
    ''' </summary>
    Private Async Sub Prepare()
        Try
            InitSplashScreen()
            MsgBoxServiceWinForms.Create()
            _args = New CommandLineParams(New CmdLineParserWithoutQuotas)
            _splash.AddAction(New SplashActionTemplate(_splash, _args.TemplateKey))
            InitLog()
            InitDataSource()
            LoadGridLayout()
            _splash.AddAction(New SplashActionClose(_splash))
            _selectionManager = New SelectionManager(GridView1, AddressOf UpdateSelectionCount)
            EnableApplyButtons()
            AddHandler GridView1.Columns("selection").RealColumnEdit.EditValueChanged, AddressOf Editor_ValueChanged
        Catch ex As Exception
            mLog.LogEx(ex, $"Error in {NameOf(Prepare)}:{ex.Message}")
            MessageBox.Show(ex.Message, NameOf(Prepare), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


End Class
