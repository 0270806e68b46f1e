' Reads a table through ODBC. The host setting carries the complete ODBC connection string, and
' table_name names the table. CreateAndOpenConnection keeps the open connection in _dbConn, which
' Columns and both UseAdapter overloads need, so it must run first. Every failure is shown through
' ShowError. The caller then gets False, an empty list or an unfilled result instead of an
' exception.
Imports System.Data.Odbc

Namespace Connectors

    Public Class ConnectionSourceODBC
        Inherits ConnectionSource

        Private _dbConn As OdbcConnection

        Public Sub New(ByVal manager As ConnectionSourceManager)
            MyBase.New(manager)
        End Sub

        ''' <summary>
        ''' Host and table name are both allowed, and ObligatorySettings requires both of them as
        ''' well.
        ''' </summary>
        Public Overrides ReadOnly Property AllowedSettings As ConnectorsSettings.Connectors.ProviderSettingsElements
            Get
                Return ConnectorsSettings.Connectors.ProviderSettingsElements.host Or
                       ConnectorsSettings.Connectors.ProviderSettingsElements.table_name
            End Get
        End Property

        ''' <summary>
        ''' Reads column names from the driver's schema rather than from the data. Of the four
        ''' restriction slots, only the table slot, index 2, is set. A closed or missing connection
        ''' makes GetSchema throw, which shows the error and returns an empty list.
        ''' </summary>
        Public Overrides Function Columns() As IList(Of String)
            Try
                Dim restrictions(3) As String
                restrictions(2) = Me._manager._table_name
                Dim table As DataTable = _dbConn.GetSchema("Columns", restrictions)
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

        Public Overrides ReadOnly Property ConnectionSourceType As ConnectionSources
            Get
                Return ConnectionSources.ODBC
            End Get
        End Property

        ''' <summary>
        ''' The host setting is used verbatim as the connection string, for example "DSN=MyData;".
        ''' </summary>
        Protected Overrides Function ConnectionString() As String
            Return Me._manager._host
        End Function

        ''' <summary>
        ''' Raises the connection error and also shows it, then returns False.
        ''' </summary>
        Public Overrides Function CreateAndOpenConnection() As Boolean
            Try
                _dbConn = New OdbcConnection
                _dbConn.ConnectionString = ConnectionString()
                _dbConn.Open()
                Return True
            Catch ex As Exception
                RaiseConnectionError(ConnectionString, ex)
                Me.ShowError(ex)
                Return False
            End Try
        End Function

        Public Overrides ReadOnly Property ObligatorySettings As ConnectorsSettings.Connectors.ProviderSettingsElements
            Get
                Return ConnectorsSettings.Connectors.ProviderSettingsElements.host Or ConnectorsSettings.Connectors.ProviderSettingsElements.table_name
            End Get
        End Property

        Protected Overrides Sub UseAdapter(ByRef ds As DataSet)
            If ds Is Nothing Then ds = New DataSet
            Dim _dbAdapter As New OdbcDataAdapter
            Dim _cmd As OdbcCommand = Me.CommandObj(_dbConn)
            _dbAdapter.SelectCommand = _cmd
            Try
                Try
                    ' Errors are shown, not thrown, so ds may come back empty or partly filled.
                    _dbAdapter.Fill(ds)
                Catch ex As Exception
                    Me.ShowError(ex)
                End Try
            Finally
                _cmd.Dispose()
                _dbAdapter.Dispose()
            End Try
        End Sub


        Protected Overrides Sub UseAdapter(ByRef dt As DataTable)
            If dt Is Nothing Then dt = New DataTable
            Dim _dbAdapter As New OdbcDataAdapter
            Dim _cmd As OdbcCommand = Me.CommandObj(_dbConn)
            _dbAdapter.SelectCommand = _cmd
            Try
                Try
                    ' As with the DataSet overload, a failure is shown and dt keeps whatever was
                    ' filled.
                    _dbAdapter.Fill(dt)
                Catch ex As Exception
                    Me.ShowError(ex)
                End Try
            Finally
                _cmd.Dispose()
                _dbAdapter.Dispose()
            End Try
        End Sub

        Private Function CommandObj(dbConn As OdbcConnection) As OdbcCommand
            Dim _cmd As New OdbcCommand
            Try
                _cmd.Parameters.Clear()

                With _cmd
                    ' The name is inserted without brackets or quotes. Any quoting the driver
                    ' needs has to be part of the table_name setting itself.
                    .CommandText = "SELECT * FROM " & Me._manager._table_name
                    .CommandType = CommandType.Text
                    .Connection = dbConn
                End With
                Return _cmd
            Catch ex As Exception
                Me.ShowError(ex)
            Finally
            End Try
            Return Nothing
        End Function

    End Class
End Namespace
