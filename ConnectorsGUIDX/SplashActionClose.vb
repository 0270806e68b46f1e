''' <summary>
''' Blocks the calling thread for 500 milliseconds, then closes the splash screen.
''' </summary>
Public Class SplashActionClose
    Implements ISplashAction

    Private _sc As SplashScreen
    Public Sub New(screen As SplashScreen)
        _sc = screen
    End Sub

    Public Sub Execute() Implements ISplashAction.Execute
        Threading.Thread.Sleep(500)
        _sc.Close()
    End Sub
End Class
