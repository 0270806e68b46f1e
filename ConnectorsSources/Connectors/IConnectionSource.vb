Imports System.Data
Imports ConnectorsSettings.Connectors
Imports System.Windows.Forms

Namespace Connectors
    ''' <summary>
    ''' The numbers are explicit, so renumbering a member changes any value stored or compared as an
    ''' integer.
    ''' </summary>
    Public Enum ConnectionSources
        ADO = 0
        CSV = 1
        Excel = 2
        ODBC = 3
        OLE = 4
        SQL = 5
        SQL_CE_35 = 6
        UNKNOWN = 7
    End Enum

    ''' <summary>
    ''' In the SQL implementation, failures come back as False, empty strings or empty lists plus a
    ''' message or event, not as thrown exceptions.
    ''' </summary>
    Public Interface IConnectionSource

        ''' <summary>
        ''' If a error occures during the connection process this event is raised and signal conditions.
        ''' </summary>
        ''' <param name="connectionString">Connectionstring with which the event is raised.</param>
        ''' <param name="ex">exception contains detail informations about the problem</param>
        Event ConnectionError(ByVal connectionString As String, ByVal ex As Exception)

        ''' <summary>
        ''' The type of the connectionsource
        ''' </summary>
        ReadOnly Property ConnectionSourceType() As ConnectionSources

        ''' <summary>
        ''' The datasource gives back this settings
        ''' </summary>
        ReadOnly Property AllowedSettings() As ProviderSettingsElements

        ''' <summary>
        ''' This settings are obligatory and need to be set
        ''' </summary>
        ReadOnly Property ObligatorySettings() As ProviderSettingsElements

        ''' <summary>
        ''' Returns a dataset filled with the result of the 'select * from ...' statement
        ''' </summary>
        ''' <returns>The result of the 'select * from Tablename' statement or <c>nothing</c> (nullref)</returns>
        Function GetDataSet() As DataSet

        ''' <summary>
        ''' Returns all cloumns of the Connection as string list
        ''' </summary>
        Function Columns() As IList(Of String)

        ''' <summary>
        ''' The SQL and compact sources shown here do not override this, so they return whatever the
        ''' base class returns.
        ''' </summary>
        Function BindingSource() As BindingSource

        ''' <summary>
        ''' Creates a connection and opens it
        ''' </summary>
        ''' <returns>If an error occured it will return false.</returns>
        Function CreateAndOpenConnection() As Boolean

        ''' <summary>
        ''' Write-only: a handler can be assigned but never read back through this interface.
        ''' </summary>
        WriteOnly Property MsgHandler() As IErrorHandler

    End Interface
End Namespace
