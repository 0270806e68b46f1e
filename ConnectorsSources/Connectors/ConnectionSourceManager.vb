' Holds the connection settings and creates the matching connector, passing itself so the
' connector reads the settings through the Friend fields. The connector type comes either from the
' provider name given to the constructor, matched against the ConnectionSources names, or from an
' explicit value. ParseConnectionType can infer that value from stored settings. For ADO and
' Excel, the path's extension then chooses between two connector classes.
Imports System.IO

Namespace Connectors

    Public Class ConnectionSourceManager

        ''' <summary>
        ''' These are Friend so that the connector classes can read them directly. The constructor
        ''' replaces these empty defaults with whatever values are passed in.
        ''' </summary>
        Friend _userName As String = String.Empty
        Friend _userPass As String = String.Empty
        Friend _host As String = String.Empty
        Friend _path As String = String.Empty
        Friend _db_name As String = String.Empty
        Friend _table_name As String = String.Empty
        Friend _header As String = String.Empty

        ''' <summary>
        ''' Only the parameterless CreateConnectionSource reads the provider name.
        ''' </summary>
        Private ReadOnly _provider As String = String.Empty

        Public Sub New(ByVal provider As String, userName As String, userPass As String, host As String, path As String, db_name As String, table_name As String, header As String)
            _provider = provider
            _userName = userName
            _userPass = userPass
            _host = host
            _path = path
            _db_name = db_name
            _header = header
            _table_name = table_name
        End Sub

        ''' <summary>
        ''' Order matters. No path but both table and database names gives SQL. An existing file is
        ''' chosen by extension in any letter case, so ".CSV" gives CSV. A path that is
        ''' not an existing file still gives SQL when both names are set. Everything else gives
        ''' UNKNOWN.
        ''' </summary>
        Public Shared Function ParseConnectionType(ByVal providerSettings As ConnectorsSettings.Connectors.ProviderSettings) As ConnectionSources
            Try
                ' And evaluates both lengths. A Nothing setting throws here, and the Catch turns
                ' that into UNKNOWN.
                Dim _db_table_name As Boolean = providerSettings.table_name.Length > 0 And providerSettings.db_name.Length > 0
                If providerSettings.db_path.Length = 0 AndAlso _db_table_name Then Return ConnectionSources.SQL

                ' An empty path reaches this line only when a name is missing. FileInfo then
                ' throws, which also ends in UNKNOWN.
                Dim _info As New FileInfo(providerSettings.db_path)
                If _info.Exists Then
                    ' An existing file with another extension, such as .txt, falls through to
                    ' UNKNOWN even when both names are set.
                    Select Case _info.Extension.ToLower
                        Case ".csv"
                            Return ConnectionSources.CSV
                        Case ".xls", ".xlsx", ".xlsm"
                            Return ConnectionSources.Excel
                        Case ".mdb"
                            Return ConnectionSources.ADO
                        Case Else
                    End Select
                Else
                    If _db_table_name Then
                        Return ConnectionSources.SQL
                    End If

                End If
            Catch ex As Exception

            End Try
            Return ConnectionSources.UNKNOWN
        End Function

        ''' <summary>
        ''' Matches the provider name to an enum name without regard to letter case, so "csv" or
        ''' "Csv" yields CSV. A name that matches nothing returns Nothing.
        ''' </summary>
        Public Function CreateConnectionSource() As IConnectionSource
            For Each _name As String In [Enum].GetNames(GetType(ConnectionSources))
                If _name.ToLower = _provider.ToLower Then
                    Dim value = [Enum].Parse(GetType(ConnectionSources), _name)
                    Return Me.CreateConnectionSource(DirectCast(value, ConnectionSources))
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns Nothing in three cases: OLE, which only shows a message; values not listed; and
        ''' a connector constructor that throws. ADO without a path is the one case stored in
        ''' _connectionSource and returned after the Select.
        ''' </summary>
        Public Function CreateConnectionSource(connectionSourceType As ConnectionSources) As IConnectionSource
            Try
                Dim _connectionSource As ConnectionSource = Nothing
                Select Case connectionSourceType
                    Case ConnectionSources.ADO
                        If Me._path.Length > 0 Then
                            Dim _fileInfo As FileInfo = New System.IO.FileInfo(_path)
                            Select Case _fileInfo.Extension.ToLower
                                ' Only the extension ".mdb", in any letter case, selects ADOOld.
                                ' Any other extension gets ADO.
                                Case ".mdb" : Return New ConnectionSourceADOOld(Me)
                                Case Else : Return New ConnectionSourceADO(Me)
                            End Select
                        Else
                            _connectionSource = New ConnectionSourceADO(Me)
                        End If
                    Case ConnectionSources.CSV
                        Return New ConnectionSourceCSV(Me)
                    Case ConnectionSources.Excel
                        If Me._path.Length > 0 Then
                            Dim _fileInfo As FileInfo = New System.IO.FileInfo(_path)
                            Select Case _fileInfo.Extension.ToLower
                                ' Only ".xls", in any letter case, gets the Excel 8.0 connector.
                                ' ".xlsx", ".xlsm" and others get the Excel 12.0 one.
                                Case ".xls" : Return New ConnectionSourceExcelOld(Me)
                                Case Else : Return New ConnectionSourceExcel(Me)
                            End Select
                        Else
                            ' With no path, the Excel 12.0 connector is used.
                            Return New ConnectionSourceExcel(Me)
                        End If

                    Case ConnectionSources.ODBC : Return New ConnectionSourceODBC(Me)
                    Case ConnectionSources.OLE : System.Windows.Forms.MessageBox.Show("NICHT IMPLEMENTIERT: " & connectionSourceType.ToString)
                    Case ConnectionSources.SQL : Return New ConnectionSourceSQL(Me)
                    Case Else

                End Select
                Return _connectionSource
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Gives code in the assembly read access to the stored password.
        ''' </summary>
        Friend Function UserPass() As String
            Return Me._userPass
        End Function
    End Class
End Namespace
