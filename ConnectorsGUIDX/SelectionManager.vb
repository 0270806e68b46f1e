' Keeps a running count of rows whose "selection" column is True and reports every change through
' an optional callback and the OnCountChange event. The count is adjusted by one on each
' False/True cell edit. Batch strategies call Suspend, write many cells, then Resume, which
' recounts the whole column.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid


Public Class SelectionManager
    Public Class CountChangeArgs
        Public Property Count As Integer
    End Class
    Public Delegate Sub OnCountChangeEventHandler(ByVal sender As Object, ByVal Args As CountChangeArgs)
    Public Event OnCountChange As OnCountChangeEventHandler
    Private _view As GridView

    Private _selectedCount As Integer
    Private _OnValueChanged As Action(Of Integer)
    Private _isSuspended As Boolean
    Public Sub New(view As GridView)
        _view = view
        _selectedCount = 0
    End Sub
    ''' <summary>
    ''' Only this constructor attaches the cell handler; with the other one, counting starts only
    ''' after a first Suspend/Resume pair.
    ''' </summary>
    Public Sub New(view As GridView, OnValueChanged As Action(Of Integer))
        _view = view
        _selectedCount = 0
        _OnValueChanged = OnValueChanged
        Me.SubscribeToValueChangedEvent()
    End Sub
    Private Sub SubscribeToValueChangedEvent()
        AddHandler _view.CellValueChanged, AddressOf OnViewCellValueChanged
    End Sub
    Private Sub UnSubscribeFromValueChangedEvent()
        RemoveHandler _view.CellValueChanged, AddressOf OnViewCellValueChanged

    End Sub
    ''' <summary>
    ''' Suspend and Resume are meant to be called in pairs, because Resume adds the handler back.
    ''' </summary>
    Public Sub Suspend()
        Me._isSuspended = True
        Me.UnSubscribeFromValueChangedEvent()
    End Sub
    Public Sub [Resume]()
        Me._isSuspended = False
        Me.SubscribeToValueChangedEvent()
        Me.ResetCounter()
    End Sub
    ''' <summary>
    ''' The full recount replaces whatever the running count was. For example, five rows of which
    ''' three hold True give a count of 3, and one event is raised.
    ''' </summary>
    Private Sub ResetCounter()
        _selectedCount = 0
        Dim col As DevExpress.XtraGrid.Columns.GridColumn = _view.Columns("selection")
        For i = 0 To _view.DataRowCount - 1
            If CType(_view.GetRowCellValue(i, col), Boolean) Then
                _selectedCount += 1
            End If
        Next
        Me.RaiseCountChangeEvent()
    End Sub
    Private Sub OnViewCellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        If e.Column.FieldName = "selection" Then
            ' Only real transitions change the count. Writing True into a cell that is already
            ' True leaves it unchanged, and so does writing to any other column.
            If e.OldValue = False AndAlso e.Value = True Then
                Me._selectedCount += 1
                Me.RaiseCountChangeEvent()
            ElseIf e.OldValue = True AndAlso e.Value = False Then
                Me._selectedCount -= 1
                Me.RaiseCountChangeEvent()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The callback is invoked first, and then the event is raised, both with the same current
    ''' count.
    ''' </summary>
    Private Sub RaiseCountChangeEvent()
        _OnValueChanged?.Invoke(_selectedCount)
        RaiseEvent OnCountChange(Me, New CountChangeArgs With {.Count = _selectedCount})
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _selectedCount
        End Get
    End Property
End Class
