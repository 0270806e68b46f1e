''' <summary>
''' Marks the layout step on the splash screen as finished by making PicLoadLayout visible.
''' </summary>
Public Class SplashActionAfterLoadLayout
    Implements ISplashAction

    Private _sc As SplashScreen
    Public Sub New(screen As SplashScreen)
        _sc = screen
    End Sub

    Public Sub Execute() Implements ISplashAction.Execute
        _sc.PicLoadLayout.Visible = True
    End Sub
End Class
