''' <summary>
''' Shows the data-loading progress bar and labels and starts Timer1. Each tick adds the timer's
''' interval in milliseconds to a running total and shows it in seconds with one decimal, so three
''' ticks at 100 ms show 0.3.
''' </summary>
Public Class SplashActionBeforeLoadData
    Implements ISplashAction

    Private _sc As SplashScreen
    Private _elapsed As Decimal
    Public Sub New(screen As SplashScreen)
        _sc = screen
    End Sub

    Public Sub Execute() Implements ISplashAction.Execute

        _sc.PBReadData.Visible = True
        _sc.LblReadData.Visible = True
        _sc.LblTimer.Visible = True
        _sc.Timer1.Enabled = True
        _sc.Timer1.Start()
        AddHandler _sc.Timer1.Tick, AddressOf OnTick
    End Sub

    Private Sub OnTick(sender As Object, e As EventArgs)
        _elapsed += _sc.Timer1.Interval
        _sc.LblTimer.Text = $"{(_elapsed / 1000).ToString("F1")} Sek."
    End Sub

End Class
