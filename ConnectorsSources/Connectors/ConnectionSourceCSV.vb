' Reads a semicolon-delimited text file through the OLE DB text provider, which treats the file's
' folder as the database and the file name as the table. The constructor splits the manager's
' settings into these two parts once, and both the connection string and the SELECT reuse them.
' CreateAndOpenConnection must run first so that _dbConn exists. Before each table read,
' schema.ini in that folder is rewritten so the provider applies this file's delimiter, header and
' character set. Read errors are swallowed, which leaves the result table empty.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Connectors

    Public Class ConnectionSourceCSV
        Inherits ConnectionSource

        ''' <summary>
        ''' Set by CreateAndOpenConnection and shared by every read. Commands and adapters are
        ''' disposed after each read, but this connection is not.
        ''' </summary>
        Private _dbConn As OleDbConnection
        ''' <summary>
        ''' The folder, which serves as the provider's Data Source and also holds schema.ini.
        ''' </summary>
        Private _csv_database As String
        ''' <summary>
        ''' The file name with its extension. It is the table in the SELECT and the section name in
        ''' schema.ini.
        ''' </summary>
        Private _csv_table As String

        Public Sub New(ByVal manager As ConnectionSourceManager)
            MyBase.New(manager)
            AssignDatabaseAndTable()
        End Sub

        ''' <summary>
        ''' A table name takes priority, and then db_name and table_name are used as given.
        ''' Otherwise the path is split, so C:\data\in.csv gives folder C:\data and table in.csv.
        ''' With no path, both stay empty. A Nothing setting throws inside the Try and leaves both
        ''' fields unset.
        ''' </summary>
        Private Sub AssignDatabaseAndTable()
            Try
                If Me._manager._table_name.Length = 0 Then
                    If Me._manager._path.Length > 0 Then
                        _csv_database = IO.Path.GetDirectoryName(Me._manager._path)
                        _csv_table = IO.Path.GetFileName(Me._manager._path)
                    Else
                        _csv_database = String.Empty
                        _csv_table = String.Empty
                    End If
                Else
                    _csv_database = Me._manager._db_name
                    _csv_table = Me._manager._table_name
                End If
            Catch ex As Exception
                If Debugger.IsAttached Then
                    Debugger.Break()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Returns False instead of throwing, and passes the failing connection string to
        ''' RaiseConnectionError.
        ''' </summary>
        Public Overrides Function CreateAndOpenConnection() As Boolean
            Try
                _dbConn = New OleDbConnection
                _dbConn.ConnectionString = ConnectionString()
                _dbConn.Open()
                Return True
            Catch ex As Exception
                RaiseConnectionError(ConnectionString, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Data Source is the folder, not the file. The header setting goes into HDR unchanged, so
        ''' "Yes" gives HDR=Yes. Delimited(;) makes the semicolon the separator, matching Format in
        ''' schema.ini.
        ''' </summary>
        Protected Overrides Function ConnectionString() As String
            Try
                Dim _ConnInfo As String = "Provider=Microsoft.Jet.OLEDB.4.0;" +
                                          "Data Source=" & _csv_database & ";" +
                                          "Extended Properties=""Text; " +
                                          "HDR=" & Me._manager._header & "; " +
                                          "FMT=Delimited(;)"";"
                Return _ConnInfo
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Public Overrides ReadOnly Property AllowedSettings As ConnectorsSettings.Connectors.ProviderSettingsElements
            Get
                Return ConnectorsSettings.Connectors.ProviderSettingsElements.db_path Or _
                       ConnectorsSettings.Connectors.ProviderSettingsElements.header
            End Get
        End Property

        Public Overrides ReadOnly Property ObligatorySettings As ConnectorsSettings.Connectors.ProviderSettingsElements
            Get
                Return ConnectorsSettings.Connectors.ProviderSettingsElements.db_path
            End Get
        End Property

        Public Overrides ReadOnly Property ConnectionSourceType As ConnectionSources
            Get
                Return ConnectionSources.CSV
            End Get
        End Property

        Protected Overrides Sub UseAdapter(ByRef ds As DataSet)

        End Sub

        Protected Overrides Sub UseAdapter(ByRef dt As DataTable)
            ' The False result of GenerateSchemaIni is not checked, so the read still runs when
            ' writing schema.ini fails.
            Me.GenerateSchemaIni()
            If dt Is Nothing Then dt = New DataTable
            Dim _dbAdapter As New OleDbDataAdapter
            Dim _cmd As OleDbCommand = Me.CommandObj(_dbConn)
            _dbAdapter.SelectCommand = _cmd
            Try
                Try
                    ' Fill opens a closed connection itself and closes it again. A failure here
                    ' leaves dt empty or partly filled, and nothing reaches the caller.
                    _dbAdapter.Fill(dt)
                Catch ex As Exception
                    If Debugger.IsAttached Then Debugger.Break()
                End Try
            Finally
                _cmd.Dispose()
                _dbAdapter.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' The section name must equal the file name including its extension. ColNameHeader follows
        ''' the header setting, as HDR in the connection string does: only NO means no header row.
        ''' The sections of other files in the folder are kept.
        ''' </summary>
        Private Function GenerateSchemaIni() As Boolean
            Dim _files As String = IO.Path.Combine(_csv_database, "schema.ini")
            Dim _schema As New StringBuilder
            _schema.AppendLine("[" & _csv_table & "]")
            ' The comparison is done in upper case. So "no" and "No" give False, while "Nein" or
            ' an empty setting give True.
            _schema.AppendLine("ColNameHeader=" & (Me._manager._header.ToUpper <> "NO").ToString)
            _schema.AppendLine("CharacterSet=ANSI")
            _schema.AppendLine("Format=Delimited(;)")

            Try
                If IO.File.Exists(_files) Then
                    Dim _others As String = IO.File.ReadAllText(_files, Encoding.Default)
                    ' Removes any existing section for this file, matching the name in any letter
                    ' case. Multiline lets ^ match each line start. Singleline lets .*? run across
                    ' lines up to the next line starting with [ or the end of text. Escape keeps
                    ' the dot in in.csv literal.
                    _others = Regex.Replace(_others, "^\[" & Regex.Escape(_csv_table) & "\].*?(?=^\[|\z)", "", RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
                    ' The other sections come first, so this file's section is always written
                    ' last.
                    _schema.Insert(0, _others.TrimEnd() & Environment.NewLine)
                End If
                IO.File.WriteAllText(_files, _schema.ToString, Encoding.Default)
                Return True
            Catch ex As Exception

            End Try
            ' Any file error is swallowed and shows up only as this False result.
            Return False
        End Function

        Private Function CommandObj(dbConn As OleDbConnection) As OleDbCommand
            Dim _cmd As New OleDbCommand
            Try
                _cmd.Parameters.Clear()
                With _cmd
                    ' The brackets let a file name containing a dot or spaces serve as the table
                    ' name.
                    .CommandText = "SELECT * FROM [" & _csv_table & "]"
                    .CommandType = CommandType.Text
                    .Connection = dbConn
                End With
                Return _cmd
            Catch ex As Exception

            Finally
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Column names come from a full read of the file through UseAdapter, so every row is
        ''' loaded just to get the header. Because UseAdapter swallows fill errors, a failed read
        ''' also gives an empty list.
        ''' </summary>
        Public Overrides Function Columns() As IList(Of String)
            Try
                Dim _dt As New DataTable
                UseAdapter(_dt)
                Dim _xColl As New List(Of String)
                For Each _colName As DataColumn In _dt.Columns
                    _xColl.Add(_colName.ColumnName)
                Next
                Return _xColl
            Catch ex As Exception
                Return New List(Of String)
            End Try
        End Function

        ''' <summary>
        ''' Returns an empty string when the file does not exist, and Nothing when the file is
        ''' empty, since ReadLine returns Nothing at the end of the stream.
        ''' </summary>
        Private Function ReadCSV_FirstLine(ByVal path As String) As String
            If IO.File.Exists(path) = False Then Return String.Empty

            Dim _line As String = String.Empty
            Dim _fs As IO.FileStream = Nothing, _sr As IO.StreamReader = Nothing
            Try
                _fs = New FileStream(path, FileMode.Open, FileAccess.Read)
                _sr = New StreamReader(_fs, System.Text.Encoding.Default)
                _sr.BaseStream.Seek(0, SeekOrigin.Begin)
                _line = _sr.ReadLine()
            Catch ex As Exception
                If Debugger.IsAttached Then
                    Debugger.Break()
                End If
            Finally
                If _sr IsNot Nothing Then _sr.Close()
                If _fs IsNot Nothing Then _fs.Close()
            End Try
            Return _line
        End Function
    End Class
End Namespace
