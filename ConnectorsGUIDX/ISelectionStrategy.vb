''' <summary>
''' Applies a selection behaviour to a given DevExpress grid view and column.
''' </summary>
Public Interface ISelectionStrategy


    Sub ApplySelection(ByRef view As DevExpress.XtraGrid.Views.Grid.GridView, ByRef col As DevExpress.XtraGrid.Columns.GridColumn)
End Interface
