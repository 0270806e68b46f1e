Imports System.Windows.Forms
Imports ConnectorsSettings.Connectors

Namespace Connectors

    ''' <summary>
    ''' What every connector shares: the manager with the source's settings, the ConnectionError
    ''' event, error reporting through the MsgHandler, and the DataSet and BindingSource built from
    ''' the connector's adapters.
    ''' </summary>
    Public MustInherit Class ConnectionSource
        Implements IConnectionSource

        ''' <summary>
        ''' The Boolean column that BindingSource adds to every row and the program's grid ticks.
        ''' </summary>
        Public Const SELECTION_COLUMN_NAME As String = "selection"

        Protected _manager As ConnectionSourceManager
        Private _msgHandler As IErrorHandler

        Public Event ConnectionError(ByVal connectionString As String, ByVal ex As Exception) Implements IConnectionSource.ConnectionError

        Public Sub New(ByVal manager As ConnectionSourceManager)
            _manager = manager
        End Sub

#Region "Properties"

        Public MustOverride ReadOnly Property ConnectionSourceType() As ConnectionSources Implements IConnectionSource.ConnectionSourceType

        Public MustOverride ReadOnly Property AllowedSettings() As ProviderSettingsElements Implements IConnectionSource.AllowedSettings

        Public MustOverride ReadOnly Property ObligatorySettings() As ProviderSettingsElements Implements IConnectionSource.ObligatorySettings

        ''' <summary>
        ''' Every ProviderSettingsElements bit together.
        ''' </summary>
        Protected ReadOnly Property AllSettingsValue() As Integer
            Get
                Dim all As Integer = 0
                For Each element As Integer In [Enum].GetValues(GetType(ProviderSettingsElements))
                    all = all Or element
                Next
                Return all
            End Get
        End Property

        ''' <summary>
        ''' The handler that ShowError reports to. Without one, errors are shown in a message box.
        ''' </summary>
        Public WriteOnly Property MsgHandler() As IErrorHandler Implements IConnectionSource.MsgHandler
            Set(ByVal value As IErrorHandler)
                _msgHandler = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public MustOverride Function Columns() As IList(Of String) Implements IConnectionSource.Columns

        Protected MustOverride Function ConnectionString() As String

        Public MustOverride Function CreateAndOpenConnection() As Boolean Implements IConnectionSource.CreateAndOpenConnection

        Protected MustOverride Sub UseAdapter(ByRef ds As DataSet)

        Protected MustOverride Sub UseAdapter(ByRef dt As DataTable)

        Public Function GetDataSet() As DataSet Implements IConnectionSource.GetDataSet
            Dim ds As DataSet = Nothing
            UseAdapter(ds)
            Return ds
        End Function

        ''' <summary>
        ''' The source's rows with a first column "selection", False in every row.
        ''' </summary>
        Public Function BindingSource() As BindingSource Implements IConnectionSource.BindingSource
            Dim dt As DataTable = Nothing
            UseAdapter(dt)
            If dt Is Nothing Then dt = New DataTable
            Dim selection As New DataColumn(SELECTION_COLUMN_NAME, GetType(Boolean)) With {.DefaultValue = False}
            dt.Columns.Add(selection)
            selection.SetOrdinal(0)
            Return New BindingSource(dt, Nothing)
        End Function

        Protected Sub RaiseConnectionError(ByVal connectionString As String, ByVal ex As Exception)
            RaiseEvent ConnectionError(connectionString, ex)
        End Sub

        Protected Sub ShowError(ByVal ex As Exception)
            Dim msg As New MessageBuilder(ex)
            Dim handler As IErrorHandler = _msgHandler
            If handler Is Nothing Then handler = New ErrHandlerMsgBox
            handler.ReportMessage(msg.Message, msg.Source)
        End Sub

#End Region

    End Class
End Namespace
