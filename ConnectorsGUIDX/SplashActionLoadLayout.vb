''' <summary>
''' Signals that layout loading has started by making LblLoadLayout visible on the splash screen.
''' </summary>
Public Class SplashActionLoadLayout
    Implements ISplashAction

    Private _sc As SplashScreen
    Public Sub New(screen As SplashScreen)
        _sc = screen
    End Sub

    Public Sub Execute() Implements ISplashAction.Execute

        _sc.LblLoadLayout.Visible = True
    End Sub
End Class
