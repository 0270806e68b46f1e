Imports Common

''' <summary>
''' Shows the libraries' messages in a message box with the icon of their level.
''' </summary>
Public Class MsgBoxServiceWinForms
    Implements IMsgBoxService

    ''' <summary>
    ''' Registers this service as the one that Common's MsgBoxService calls.
    ''' </summary>
    Public Shared Sub Create()
        MsgBoxService = New MsgBoxServiceWinForms()
    End Sub

    Public Sub Show(msg As String, title As String, lvl As IMsgBoxService.MsgBoxLevel) Implements IMsgBoxService.Show
        Dim icon As MessageBoxIcon = MessageBoxIcon.Information
        If lvl = IMsgBoxService.MsgBoxLevel.Warning Then icon = MessageBoxIcon.Warning
        If lvl = IMsgBoxService.MsgBoxLevel.Error Then icon = MessageBoxIcon.Error
        MessageBox.Show(msg, title, MessageBoxButtons.OK, icon)
    End Sub
End Class
