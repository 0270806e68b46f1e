' Reads Excel worksheets through the OLE DB provider. The workbook path is the data source, and
' the table_name setting names a sheet, which is addressed with a "$" suffix.
' CreateAndOpenConnection builds the connection string from the file extension and the header
' setting, then keeps the open connection in _dbConn. Columns and both UseAdapter overloads use
' that connection, so it must be opened first. ConnectionSourceExcelOld reuses all of this and
' swaps only the connection string. Errors reach the user as message boxes, not as exceptions.
Imports System.Data.OleDb
Imports System.IO
Imports System.Windows.Forms

Namespace Connectors

    Public Class ConnectionSourceExcel
        Inherits ConnectionSource

        Private _dbConn As OleDbConnection

        Public Sub New(ByVal manager As ConnectionSourceManager)
            MyBase.New(manager)
        End Sub

        ''' <summary>
        ''' Returns False on failure, after raising the connection error and showing it to the user.
        ''' </summary>
        Public Overrides Function CreateAndOpenConnection() As Boolean
            Try
                _dbConn = New OleDbConnection
                _dbConn.ConnectionString = ConnectionString()
                _dbConn.Open()
                Return True
            Catch ex As Exception
                RaiseConnectionError(ConnectionString, ex)
                Me.ShowError(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Translates the German values without regard to letter case: "ja" or "JA" gives YES, and
        ''' "nein" gives NO. Any other value, such as "Yes" or an empty string, passes through
        ''' unchanged.
        ''' </summary>
        Protected Function ConnectionStringParam_Header() As String
            Try
                Dim HDR As String = Me._manager._header.ToString
                If HDR.ToLower = "ja" Then
                    HDR = "YES"
                ElseIf HDR.ToLower = "nein" Then
                    HDR = "NO"
                End If
                Return HDR
            Catch ex As Exception
                Return Me._manager._header.ToString
            End Try
        End Function

        Protected Overrides Function ConnectionString() As String
            Try
                Dim HDR As String = ConnectionStringParam_Header()
                Dim _str_excel As String = "Excel 12.0"
                ' Only .xlsm and .xlsx add a suffix. Other extensions keep plain "Excel 12.0". An
                ' empty path makes FileInfo throw, so the method returns an empty string and
                ' opening the connection then fails.
                Select Case New FileInfo(Me._manager._path).Extension.ToLower
                    Case ".xlsm" : _str_excel &= " Macro"
                    Case ".xlsx" : _str_excel &= " Xml"
                    Case Else
                End Select
                ' For example, path C:\a\b.XLSX with header "ja" gives Data Source=C:\a\b.XLSX and
                ' Extended Properties="Excel 12.0 Xml;HDR=YES". The inner quotes keep both values
                ' inside one property.
                Dim _ConnInfo As String = "Provider=Microsoft.Ace.OLEDB.12.0;" +
                                          "Data Source=" & Me._manager._path & ";" +
                                          "Extended Properties=""" & _str_excel & ";HDR=" & HDR & """;"

                Return _ConnInfo
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Public Overrides ReadOnly Property AllowedSettings As ConnectorsSettings.Connectors.ProviderSettingsElements
            Get
                Return ConnectorsSettings.Connectors.ProviderSettingsElements.db_path Or
                       ConnectorsSettings.Connectors.ProviderSettingsElements.table_name Or
                       ConnectorsSettings.Connectors.ProviderSettingsElements.header
            End Get
        End Property

        Public Overrides ReadOnly Property ObligatorySettings As ConnectorsSettings.Connectors.ProviderSettingsElements
            Get
                Return ConnectorsSettings.Connectors.ProviderSettingsElements.db_path Or ConnectorsSettings.Connectors.ProviderSettingsElements.table_name
            End Get
        End Property

        Public Overrides ReadOnly Property ConnectionSourceType As ConnectionSources
            Get
                Return ConnectionSources.Excel
            End Get
        End Property

        Public Overrides Function Columns() As IList(Of String)
            Try
                ' There are four restriction slots: catalog, schema, table and column. Only the
                ' table slot is set, using the name as given, without the "$" suffix that the
                ' queries add.
                Dim restrictions(3) As String

                restrictions(2) = Me._manager._table_name
                ' Needs the open _dbConn. A closed or missing connection throws here, and control
                ' passes to the Catch below.
                Dim table As DataTable = _dbConn.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Columns, restrictions)
                Dim _xColl As New List(Of String)
                If table.Rows.Count > 0 Then
                    For Each _row As DataRow In table.Rows
                        _xColl.Add(_row.Item("COLUMN_NAME").ToString)
                    Next
                Else
                    ' When the schema lookup finds no rows, the sheet itself is read and the names
                    ' are taken from the resulting columns. This adapter builds its own connection
                    ' from the connection string instead of reusing _dbConn.
                    Dim _sqlTable As String = "SELECT * FROM [" & Me._manager._table_name & "$]"
                    Dim _table As New System.Data.OleDb.OleDbDataAdapter(_sqlTable, _dbConn.ConnectionString)
                    Dim _sData As New DataSet
                    _table.Fill(_sData)
                    If _sData.Tables.Count > 0 Then
                        For Each _colName As DataColumn In _sData.Tables(0).Columns
                            _xColl.Add(_colName.ColumnName)
                        Next
                    End If
                    _sData = Nothing
                    _table = Nothing
                End If
                table = Nothing
                Return _xColl

            Catch ex As Exception
                ' The extra hint appears only when the message text exactly equals this German
                ' provider message. Every error is then also shown through ShowError.
                Select Case ex.Message
                    Case "Zu viele Felder definiert."
                        MessageBox.Show("Es ist ein Fehler während der Zugriff auf die Excel-Tabelle aufgetreten!" & vbCrLf & vbCrLf & "Prüfen Sie, ob alle Spalten eine Beschriftung haben." & vbCrLf & "Alle nicht verwendete Spalten sollen gelöscht werden.", "Zugriffsfehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case Else
                End Select

                Me.ShowError(ex)
                Return New List(Of String)
            End Try
        End Function

        Protected Overrides Sub UseAdapter(ByRef ds As DataSet)
            If ds Is Nothing Then ds = New DataSet
            Dim _dbAdapter As New OleDbDataAdapter
            Dim _cmd As OleDbCommand = Me.CommandObj(_dbConn)
            _dbAdapter.SelectCommand = _cmd
            Try
                Try
                    ' A failure is shown in a message box, and the caller gets ds with whatever
                    ' was filled so far.
                    _dbAdapter.Fill(ds)
                Catch ex As Exception
                    MessageBox.Show("Fehler beim Lesen der Daten aus der Datenbank: " & vbCrLf & ex.Message, "OleDBAdapter", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Finally
                _cmd.Dispose()
                _dbAdapter.Dispose()
            End Try
        End Sub

        Protected Overrides Sub UseAdapter(ByRef dt As DataTable)
            If dt Is Nothing Then dt = New DataTable
            Dim _dbAdapter As New OleDbDataAdapter
            Dim _cmd As OleDbCommand = Me.CommandObj(_dbConn)
            _dbAdapter.SelectCommand = _cmd
            Try
                Try
                    Dim _dtSchema = New DataTable
                    ' FillSchema reads only the column definitions, into a scratch table. Each
                    ' name is then added to dt as a String column before Fill. This makes Fill
                    ' convert every cell to text instead of using the types the provider infers,
                    ' such as numbers or dates. dt must not already hold a column with one of
                    ' these names, or Add throws and the message box appears.
                    _dbAdapter.FillSchema(_dtSchema, SchemaType.Mapped)
                    For Each _dtColumn As DataColumn In _dtSchema.Columns
                        _dtColumn.DataType = System.Type.GetType("System.String")
                        dt.Columns.Add(_dtColumn.ColumnName, System.Type.GetType("System.String"))
                    Next
                    _dbAdapter.Fill(dt)
                Catch ex As Exception
                    MessageBox.Show("Fehler beim Lesen der Daten aus der Datenbank: " & vbCrLf & ex.Message, "OleDBAdapter", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Finally
                _cmd.Dispose()
                _dbAdapter.Dispose()
            End Try
        End Sub

        Private Function CommandObj(dbConn As OleDbConnection) As OleDbCommand
            Dim _cmd As New OleDbCommand
            Try
                _cmd.Parameters.Clear()
                With _cmd
                    ' The "$" suffix addresses a whole worksheet, so table_name "Data" becomes
                    ' [Data$]. CommandType keeps its default, Text.
                    .CommandText = "Select * from [" & Me._manager._table_name & "$]"
                    .Connection = dbConn
                End With
                Return _cmd
            Catch ex As Exception

            Finally
            End Try
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Created for .xls files. It inherits every member and replaces only the connection string.
    ''' </summary>
    Public Class ConnectionSourceExcelOld
        Inherits ConnectionSourceExcel

        Public Sub New(ByVal manager As ConnectionSourceManager)
            MyBase.New(manager)
        End Sub

        Protected Overrides Function ConnectionString() As String
            Try
                Dim HDR As String = ConnectionStringParam_Header()
                ' Uses Excel 8.0 in Extended Properties, and Chr(34) supplies the quotes. For
                ' example, header "nein" gives Extended Properties="Excel 8.0;HDR=NO".
                Dim _ConnInfo As String = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended Properties={1}Excel 8.0;HDR={2}{3}", Me._manager._path, Chr(34), HDR, Chr(34))
                Return _ConnInfo
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function
    End Class
End Namespace
