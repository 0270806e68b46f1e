' Binds one GridView to one file path so its layout can be written to XML with Save and read back
' from the same file with Load.
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Public Class GridLayout
    Private _gv As GridView
    Private _filePath As String
    Public Sub New(gv As GridView, filePath As String)
        _gv = gv
        _filePath = filePath
    End Sub
    Public Sub Save()
        _gv.SaveLayoutToXml(_filePath)
    End Sub
    Public Sub Load()
        _gv.RestoreLayoutFromXml(_filePath)
    End Sub
End Class
