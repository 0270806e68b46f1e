''' <summary>
''' Actions that run against a splash screen; the class below fills in and reveals the version
''' labels on the screen it is given.
''' </summary>
Public Interface ISplashAction
    Sub Execute()
End Interface
Public Class SplashActionVersion
    Implements ISplashAction

    Private _sc As SplashScreen
    Public Sub New(ByVal screen As SplashScreen)
        _sc = screen
    End Sub

    Public Sub Execute() Implements ISplashAction.Execute
        ' Any exception from the label updates is caught here, so Execute does not throw.
        Try
            _sc.LblVersionCaption.Text = Application.ProductVersion
            _sc.LblVersion.Visible = True
            _sc.LblVersionCaption.Visible = True
        Catch ex As Exception

        End Try
    End Sub
End Class
