''' <summary>
''' Writes the given template name into the splash screen's template caption, then makes both the
''' template label and that caption visible.
''' </summary>
Public Class SplashActionTemplate
    Implements ISplashAction

    Private _sc As SplashScreen
    Private _templateName As String
    Public Sub New(screen As SplashScreen, templateName As String)
        _sc = screen
        _templateName = templateName
    End Sub

    Public Sub Execute() Implements ISplashAction.Execute

        _sc.LblTemplateCaption.Text = _templateName

        _sc.LblTemplate.Visible = True
        _sc.LblTemplateCaption.Visible = True

    End Sub
End Class
