' Sets a Boolean grid column to True on every data row as one batch, so that the SelectionManager
' does not count each cell change separately.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Public Class SelectionAll
    Implements ISelectionStrategy


    Private _manager As SelectionManager
    Public Sub New(manager As SelectionManager)
        _manager = manager
    End Sub
    Public Sub ApplySelection(ByRef view As GridView, ByRef col As GridColumn) Implements ISelectionStrategy.ApplySelection
        Try
            ' Suspending detaches the manager's per-cell handler; Resume in Finally reattaches it
            ' and recounts the column once, and runs even if a cell write throws.
            _manager.Suspend()
            view.BeginDataUpdate()

            For row = 0 To view.DataRowCount - 1
                ' Cells that are already True are not written again.
                If view.GetRowCellValue(row, col) <> True Then
                    view.SetRowCellValue(row, col, True)
                End If
            Next
        Catch ex As Exception
        Finally
            view.EndDataUpdate()
            _manager.Resume()
        End Try
    End Sub
End Class
