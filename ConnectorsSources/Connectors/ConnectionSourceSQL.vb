' Reads a whole SQL Server table through SqlClient, building the connection string from the
' settings held by the shared ConnectionSourceManager. CreateAndOpenConnection must run first: it
' stores the open SqlConnection in _dbConn, which Columns and both UseAdapter overloads then use
' through CommandObj. CommandObj selects every column of the manager's table, whose dotted and
' possibly bracketed name is re-quoted part by part. Errors are reported rather than thrown: the
' ConnectionError event, ShowError or a message box inform the user, and callers receive False, an
' empty string or an empty list.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports ConnectorsSettings.Connectors

Namespace Connectors
    Public Class ConnectionSourceSQL : Inherits ConnectionSource

        Private WithEvents _dbConn As SqlConnection

        Public Sub New(ByVal manager As ConnectionSourceManager)
            MyBase.New(manager)
        End Sub


        ''' <summary>
        ''' Subtracting the two flags equals clearing them only while AllSettingsValue contains both
        ''' bits.
        ''' </summary>
        Public Overrides ReadOnly Property AllowedSettings() As ProviderSettingsElements
            Get
                ' Every setting but header and db_path.
                Return CType(AllSettingsValue - ProviderSettingsElements.header - ProviderSettingsElements.db_path, ProviderSettingsElements)
            End Get
        End Property

        Public Overrides ReadOnly Property ObligatorySettings() As ProviderSettingsElements
            Get
                ' Host is required here even though ConnectionString falls back to (local) when it
                ' is empty.
                Return ProviderSettingsElements.db_name Or ProviderSettingsElements.table_name Or ProviderSettingsElements.host
            End Get
        End Property

        Public Overrides ReadOnly Property ConnectionSourceType() As ConnectionSources
            Get
                Return ConnectionSources.SQL
            End Get
        End Property


        Public Overrides Function CreateAndOpenConnection() As Boolean
            Const METHODNAME As String = "CreateAndOpenConnection"
            ' The string is built outside the Try so that the failure handler can pass the exact
            ' string that was tried to the ConnectionError event.
            Dim connStr As String = ConnectionString()
            Try
                ' Each call replaces _dbConn with a new connection, which is left open for later
                ' Columns and UseAdapter calls.
                _dbConn = New SqlConnection()
                _dbConn.ConnectionString = connStr
                _dbConn.Open()
                Return True
            Catch ex As Exception
                Me.RaiseConnectionError(connStr, ex)
                Return False
            End Try
        End Function

        Protected Overrides Function ConnectionString() As String
            Const METHODNAME As String = "ConnectionString"
            Try
                Dim cons As New SqlConnectionStringBuilder
                If Me._manager._host.Length = 0 Then
                    cons.Add("server", "(local)")
                Else
                    cons.Add("server", Me._manager._host)
                End If
                If Me._manager._db_name.Length > 0 Then
                    cons.Add("database", Me._manager._db_name)
                End If
                ' In SqlConnectionStringBuilder, database and Initial Catalog are the same
                ' keyword, so this line overwrites the value above with the same name. For an
                ' empty host, db_name Sales and no credentials, the result holds Data Source
                ' (local), Initial Catalog Sales, Integrated Security True and Connect Timeout 5.
                cons.Add("Initial Catalog", Me._manager._db_name)
                ' Windows authentication is used only when both user and password are empty; if
                ' either is given, both are sent, even the empty one.
                If Me._manager._userName.Length = 0 And Me._manager._userPass.Length = 0 Then
                    cons.Add("integrated security", True)
                Else
                    cons.Add("user id", Me._manager._userName)
                    cons.Add("password", Me._manager._userPass)
                End If
                cons.ConnectTimeout = 5
                Return cons.ToString
            Catch ex As Exception
                Me.ShowError(ex)
                Return String.Empty
            End Try
        End Function

        Public Overrides Function Columns() As IList(Of String)
            Const METHODNAME As String = "Columns"
            Try
                Dim command As SqlCommand = Me.CommandObj(_dbConn)
                ' SchemaOnly fetches column metadata without rows and needs the connection opened
                ' by CreateAndOpenConnection.
                Dim reader As SqlDataReader = command.ExecuteReader(CommandBehavior.SchemaOnly)
                Dim schemaTable As DataTable = reader.GetSchemaTable
                Dim ret As IList(Of String) = New List(Of String)

                'Wir prüfen den namen der Spalte in schema in dem die Spaltennamen enthalten
                'sind. Bei MySQL "ColumnName" bei SQL Server "ColLike 'Column' % 'Name'".
                Dim colName As String = String.Empty
                For Each col As DataColumn In schemaTable.Columns
                    If col.ColumnName.ToLower.Contains("column") And col.ColumnName.ToLower.Contains("name") Then
                        colName = col.ColumnName
                        Exit For
                    End If
                Next
                'Wenn wir keine Spalte mit dem Namen "ColumnName" gefunden haben,
                'nehmen wir an, der eine DBMS benutzt, der konform ist mit dem
                'OLEDBSchemaTable und der hat diesen Namen für die ZeilenSpalte.
                If colName = String.Empty Then colName = "ColumnName"
                ' GetSchemaTable returns one row per result column; a row whose name cell cannot
                ' be read is skipped instead of aborting the list.
                For Each row As DataRow In schemaTable.Rows
                    Try
                        ret.Add(row(colName).ToString)
                    Catch ex As Exception
                    End Try
                Next
                reader.Close()
                Return ret
            Catch ex As Exception
                ' Any failure, including a closed connection, is reported through ShowError and
                ' gives an empty list.
                Me.ShowError(ex)
                Return New List(Of String)
            End Try
        End Function

        Protected Overrides Sub UseAdapter(ByRef ds As System.Data.DataSet)
            ' ByRef lets a caller pass Nothing and receive the newly created DataSet.
            If (ds Is Nothing) Then
                ds = New DataSet
            End If
            Dim SqlAdapter As New SqlDataAdapter
            Dim command As SqlCommand = Me.CommandObj(_dbConn)
            SqlAdapter.SelectCommand = command
            Try
                SqlAdapter.Fill(ds)
            Catch ex As Exception
                ' A read error is shown to the user and not rethrown, so the caller still gets ds,
                ' possibly empty or partly filled.
                MessageBox.Show("Fehler beim Lesen der Daten aus der Datenbank: " & ControlChars.CrLf & ex.Message, "OleDBAdapter", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Only the command and the adapter are disposed; _dbConn stays alive for further
                ' reads.
                command.Dispose()
                SqlAdapter.Dispose()
            End Try
        End Sub

        Protected Overrides Sub UseAdapter(ByRef dt As System.Data.DataTable)
            If dt Is Nothing Then
                dt = New DataTable
            End If
            Dim SqlAdapter As New SqlDataAdapter
            Dim command As SqlCommand = Me.CommandObj(_dbConn)
            SqlAdapter.SelectCommand = command
            Try
                SqlAdapter.Fill(dt)
            Catch ex As Exception
                MessageBox.Show("Fehler beim Lesen der Daten aus der Datenbank: " & ControlChars.NewLine & ex.Message, "OleDBAdapter", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                command.Dispose()
                SqlAdapter.Dispose()
            End Try
        End Sub


        Private Function CommandObj(ByVal dbConn As SqlConnection) As SqlCommand
            Const METHODNAME As String = "CommandObj"
            Dim com As New SqlCommand
            Try
                com.Parameters.Clear()
                With com
                    ' Each dotted part of the table name is re-quoted, so a name containing spaces
                    ' or a closing bracket stays one identifier per part.
                    .CommandText = "SELECT * FROM " & QuotedTableName(Me._manager._table_name)
                    .CommandType = CommandType.Text
                    .Connection = dbConn
                End With
                Return com
            Catch ex As Exception
                '::Wir können hier eine message versenden in der wir angeben, dass die Verbuindung offen gehalten werden muss.
            Finally

            End Try
            ' Reached only when building the command threw, for example on a table name of
            ' Nothing.
            Return Nothing
        End Function

        ''' <summary>
        ''' Splits the name on dots outside brackets, unwraps bracketed segments and turns a doubled
        ''' ]] inside them into one ]. For example, dbo.[My]]Table] gives the parts dbo and
        ''' My]Table, which become [dbo].[My]]Table].
        ''' </summary>
        Private Shared Function QuotedTableName(ByVal name As String) As String
            Dim builder As New SqlCommandBuilder
            Dim parts As New List(Of String)
            Dim part As New System.Text.StringBuilder
            Dim inBrackets As Boolean = False
            Dim i As Integer = 0
            While i < name.Length
                Dim c As Char = name(i)
                If inBrackets Then
                    If c = "]"c Then
                        If i + 1 < name.Length AndAlso name(i + 1) = "]"c Then
                            part.Append("]"c)
                            i += 1
                        Else
                            inBrackets = False
                        End If
                    Else
                        part.Append(c)
                    End If
                ElseIf c = "["c Then
                    ' An unclosed bracket keeps everything to the end, dots included, in the
                    ' current part.
                    inBrackets = True
                ElseIf c = "."c Then
                    parts.Add(QuotedPart(builder, part.ToString))
                    part.Clear()
                Else
                    part.Append(c)
                End If
                i += 1
            End While
            ' The last part is added after the loop; empty parts stay empty, so a..b becomes
            ' [a]..[b] and an empty name returns an empty string.
            parts.Add(QuotedPart(builder, part.ToString))
            Return String.Join(".", parts)
        End Function

        Private Shared Function QuotedPart(ByVal builder As SqlCommandBuilder, ByVal part As String) As String
            Dim trimmed As String = part.Trim()
            If trimmed.Length = 0 Then Return String.Empty
            ' QuoteIdentifier wraps the trimmed part in square brackets and doubles any ] inside
            ' it, so Sales Data becomes [Sales Data].
            Return builder.QuoteIdentifier(trimmed)
        End Function

    End Class
End Namespace
