''' <summary>
''' Decides from a column's name whether that grid column should be shown.
''' </summary>
Public Interface IColVisibleStrategy
    Function IsColumnVisible(ByVal colName As String) As Boolean
End Interface
