''' <summary>
''' Services that the libraries call and the program provides: MsgBoxService shows a message to
''' the user and is registered by the program at start (MsgBoxServiceWinForms.Create).
''' </summary>
Public Module mServices
    Public Property MsgBoxService As IMsgBoxService
End Module
