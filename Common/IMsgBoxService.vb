''' <summary>
''' Contract for showing a titled message at Info, Warning or Error level.
''' </summary>
Public Interface IMsgBoxService
    Sub Show(msg As String, title As String, lvl As MsgBoxLevel)
    Enum MsgBoxLevel
        Info = 0
        Warning = 1
        [Error] = 2
    End Enum
End Interface
