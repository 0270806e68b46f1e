Imports System.Data.OleDb

Namespace Connectors

    ''' <summary>
    ''' Reads the table table_name from the Access database file db_path through the ACE OLE DB
    ''' provider.
    ''' </summary>
    Public Class ConnectionSourceADO
        Inherits ConnectionSource

        ''' <summary>
        ''' Created anew by each CreateAndOpenConnection. Columns and Fill read through it, so they
        ''' need that call first. Before it, Columns shows the resulting error and gives an empty
        ''' list.
        ''' </summary>
        Private _dbConn As OleDbConnection

        Public Sub New(ByVal manager As ConnectionSourceManager)
            MyBase.New(manager)
        End Sub

        ''' <summary>
        ''' Gives True only once Open succeeds. Any failure, including a wrong path, returns False
        ''' after the two reporting steps below.
        ''' </summary>
        Public Overrides Function CreateAndOpenConnection() As Boolean
            Try
                _dbConn = New OleDbConnection
                _dbConn.ConnectionString = ConnectionString()
                _dbConn.Open()
                Return True
            Catch ex As Exception
                ' Listeners get the same text that was assigned above. Only then is the exception
                ' reported through ShowError, to the MsgHandler or, without one, to a message box.
                RaiseConnectionError(ConnectionString, ex)
                Me.ShowError(ex)
                Return False
            End Try
        End Function

        Protected Overrides Function ConnectionString() As String
            ' The path goes in unchanged: "C:\data\a.accdb" gives
            ' "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=C:\data\a.accdb;".
            Return "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Me._manager._path & ";"
        End Function

        Public Overrides ReadOnly Property AllowedSettings As ConnectorsSettings.Connectors.ProviderSettingsElements
            Get
                ' Allowed equals obligatory, so this source takes exactly db_path and table_name
                ' and no other provider setting.
                Return ObligatorySettings
            End Get
        End Property

        Public Overrides ReadOnly Property ObligatorySettings As ConnectorsSettings.Connectors.ProviderSettingsElements
            Get
                Return ConnectorsSettings.Connectors.ProviderSettingsElements.db_path Or ConnectorsSettings.Connectors.ProviderSettingsElements.table_name
            End Get
        End Property

        Public Overrides ReadOnly Property ConnectionSourceType As ConnectionSources
            Get
                Return ConnectionSources.ADO
            End Get
        End Property

        ''' <summary>
        ''' Index 2 of the restrictions is TABLE_NAME. Needs the connection opened by
        ''' CreateAndOpenConnection; any error is shown and gives an empty list.
        ''' </summary>
        Public Overrides Function Columns() As IList(Of String)
            Try
                ' Dim restrictions(3) gives four slots, 0 to 3. The slots left Nothing don't
                ' narrow the search, so every column of that one table is listed.
                Dim restrictions(3) As String
                restrictions(2) = Me._manager._table_name
                Dim table As DataTable = _dbConn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, restrictions)
                Dim _xColl As New List(Of String)
                For Each _row As DataRow In table.Rows
                    _xColl.Add(_row.Item("COLUMN_NAME").ToString)
                Next
                Return _xColl
            Catch ex As Exception
                Me.ShowError(ex)
                Return New List(Of String)
            End Try
        End Function

        ''' <summary>
        ''' ByRef lets a Nothing argument, which GetDataSet passes, be replaced by a new DataSet
        ''' that the caller sees. The local copy is needed because a lambda can't use a ByRef
        ''' parameter.
        ''' </summary>
        Protected Overrides Sub UseAdapter(ByRef ds As DataSet)
            If ds Is Nothing Then ds = New DataSet
            Dim data As DataSet = ds
            ' Filling a DataSet puts the rows in a table that the adapter names "Table", so
            ' callers reach it as Tables(0).
            Fill(Sub(adapter) adapter.Fill(data))
        End Sub

        ''' <summary>
        ''' Same as the DataSet overload. BindingSource passes Nothing here and then adds its
        ''' selection column to the filled table.
        ''' </summary>
        Protected Overrides Sub UseAdapter(ByRef dt As DataTable)
            If dt Is Nothing Then dt = New DataTable
            Dim table As DataTable = dt
            Fill(Sub(adapter) adapter.Fill(table))
        End Sub

        ''' <summary>
        ''' Read errors are shown; the target keeps whatever was loaded.
        ''' </summary>
        Private Sub Fill(ByVal fillAction As Action(Of OleDbDataAdapter))
            ' The brackets let a table name with spaces be used. The command runs on _dbConn, so
            ' without an open connection the fill fails and the error is shown.
            Dim _cmd As New OleDbCommand("SELECT * FROM [" & Me._manager._table_name & "]", _dbConn)
            Dim _dbAdapter As New OleDbDataAdapter(_cmd)
            Try
                fillAction(_dbAdapter)
            Catch ex As Exception
                Me.ShowError(ex)
            Finally
                _cmd.Dispose()
                ' Both are disposed whether or not the fill succeeded. The connection itself stays
                ' open for later reads.
                _dbAdapter.Dispose()
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Used for ".mdb" files: the same reading through the Jet 4.0 provider.
    ''' </summary>
    Public Class ConnectionSourceADOOld
        Inherits ConnectionSourceADO

        ''' <summary>
        ''' Only the connection string differs. Opening, column listing and reading are all
        ''' inherited.
        ''' </summary>
        Public Sub New(ByVal manager As ConnectionSourceManager)
            MyBase.New(manager)
        End Sub

        ''' <summary>
        ''' Same form as the ACE string: "C:\data\a.mdb" gives
        ''' "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\data\a.mdb;".
        ''' </summary>
        Protected Overrides Function ConnectionString() As String
            Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Me._manager._path & ";"
        End Function
    End Class
End Namespace
