''' <summary>
''' Switches the splash screen from "loading" to "done" by hiding the progress bar and timer label,
''' stopping Timer1, and showing the picture plus a caption such as "120 Datensätze geladen" for 120
''' rows.
''' </summary>
Public Class SplashActionAfterLoadData
    Implements ISplashAction

    Private _sc As SplashScreen
    Private _rowsCount As Integer
    Public Sub New(screen As SplashScreen, rowsCount As Integer)
        _sc = screen
        _rowsCount = rowsCount
    End Sub

    Public Sub Execute() Implements ISplashAction.Execute

        _sc.LblReadDataCaption.Visible = True
        _sc.PBReadData.Visible = False
        _sc.Timer1.Enabled = False
        _sc.LblTimer.Visible = False
        _sc.LblReadDataCaption.Text = $"{_rowsCount} Datensätze geladen"
        _sc.picReadData.Visible = True

    End Sub
End Class
