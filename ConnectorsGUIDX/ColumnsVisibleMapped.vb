''' <summary>
''' Shows the mapped columns and the ones that always stay visible.
''' </summary>
Public Class ColumnsVisibleMapped
    Implements IColVisibleStrategy

    Private ReadOnly _mappedNames As HashSet(Of String)
    Private ReadOnly _alwaysVisibleNames As HashSet(Of String)

    Public Sub New(mappedNames As HashSet(Of String), alwaysVisibleNames As HashSet(Of String))
        _mappedNames = mappedNames
        _alwaysVisibleNames = alwaysVisibleNames
    End Sub

    Public Function IsColumnVisible(colName As String) As Boolean Implements IColVisibleStrategy.IsColumnVisible
        Return _mappedNames.Contains(colName) OrElse _alwaysVisibleNames.Contains(colName)
    End Function
End Class
