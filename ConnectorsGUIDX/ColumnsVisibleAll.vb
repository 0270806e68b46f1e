''' <summary>
''' Makes every column visible, whatever name IsColumnVisible is asked about.
''' </summary>
Public Class ColumnsVisibleAll
    Implements IColVisibleStrategy

    Public Function IsColumnVisible(colName As String) As Boolean Implements IColVisibleStrategy.IsColumnVisible
        Return True
    End Function
End Class
