Imports SolmeNo

''' <summary>
''' The program's log. Every message goes to the Logger that the program sets at start, at the
''' level the method names; nothing is logged while no Logger is set.
''' </summary>
Public Module mLog
    Public Property Logger As SolmeNo.Logger

    Public Sub LogInfo(msg As String)
        Log(Level.Info, Nothing, msg)
    End Sub

    Public Sub LogWarn(msg As String)
        Log(Level.Warn, Nothing, msg)
    End Sub

    Public Sub LogErr(msg As String)
        Log(Level.Error, Nothing, msg)
    End Sub

    Public Sub LogEx(ex As Exception, msg As String)
        Log(Level.Error, ex, msg)
    End Sub

    Private Sub Log(lvl As Level, ex As Exception, msg As String)
        Logger?.Log(lvl, Target.Developer, 0, ex, msg)
    End Sub
End Module
