' Adds the SQL_CE_35 source type to the connection framework by declaring which provider settings
' it accepts and which it requires. It also lists column names read from its SqlConnection's
' schema.
Imports ConnectorsSettings.Connectors
Imports System.Data.SqlClient

Public Class ConnectionSourceSQLCE : Inherits ConnectorsSources.Connectors.ConnectionSource

    Private _dbConn As SqlConnection

#Region " Constructor "

    Public Sub New(ByVal manager As ConnectorsSources.Connectors.ConnectionSourceManager)
        MyBase.New(manager)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Five settings are combined with Or into one flag value: a path, a database name and a table
    ''' name, plus user and password.
    ''' </summary>
    Public Overrides ReadOnly Property AllowedSettings() As ConnectorsSettings.Connectors.ProviderSettingsElements
        Get
            Return ProviderSettingsElements.db_path Or ProviderSettingsElements.db_name Or ProviderSettingsElements.table_name Or
                   ProviderSettingsElements.user Or ProviderSettingsElements.pass
        End Get
    End Property

    ''' <summary>
    ''' The required flags are a subset of AllowedSettings: path, database name and table name must
    ''' be set, while user and pass stay optional.
    ''' </summary>
    Public Overrides ReadOnly Property ObligatorySettings() As ConnectorsSettings.Connectors.ProviderSettingsElements
        Get
            Return ProviderSettingsElements.db_path Or ProviderSettingsElements.db_name Or ProviderSettingsElements.table_name
        End Get
    End Property

    Public Overrides Function Columns() As System.Collections.Generic.IList(Of String)
        Const METHODNAME As String = "Columns"
        Try
            ' GetSchema without arguments returns the connection's collection of schema metadata,
            ' and each row's COLUMN_NAME entry is converted to a string.
            Dim schemaTable As DataTable = Me._dbConn.GetSchema
            Dim ret As IList(Of String) = New List(Of String)
            For Each row As DataRow In schemaTable.Rows
                ret.Add(row("COLUMN_NAME").ToString)
            Next
            Return ret
        Catch ex As Exception

        End Try
        ' Any exception in the block above is swallowed, so the caller gets an empty list instead
        ' of an error.
        Return New List(Of String)
    End Function
#End Region

#Region "Methods"

    Public Overrides ReadOnly Property ConnectionSourceType() As ConnectorsSources.Connectors.ConnectionSources
        Get
            Return ConnectorsSources.Connectors.ConnectionSources.SQL_CE_35
        End Get
    End Property

    Protected Overrides Function ConnectionString() As String
        Return String.Empty
    End Function

    Public Overrides Function CreateAndOpenConnection() As Boolean
        Return False
    End Function

    Protected Overrides Sub UseAdapter(ByRef ds As DataSet)
    End Sub

    Protected Overrides Sub UseAdapter(ByRef dt As DataTable)
    End Sub

#End Region

End Class
