' Hierarchical loggers: a sub-logger's name is its parent's name, a dot and its own name, and its
' verbosity is the parent's plus a distance. Each call adds the logger's verbosity to the
' message's before passing the call to its LogWrapper.
Imports log4net

Public Class Logger

    Friend Log4NetLogger As LogWrapper = Nothing
    Protected Name As String = String.Empty
    Protected Verbosity As Integer = 0
    Private Shared ReadOnly NameSep As Char = "."c

    Protected Sub New()
    End Sub

    Public Function CreateSubLogger(name As String, verbosityDistance As Integer) As Logger
        Dim SubLogger As New Logger()
        SubLogger.Name = String.Format("{0}{1}{2}", Me.Name, Logger.NameSep, name)
        ' For example, a parent at 1 with distance 2 gives 3, and a later Log with verbosity 1
        ' records 4.
        SubLogger.Verbosity = Me.Verbosity + verbosityDistance

        SubLogger.Log4NetLogger = New LogWrapper(SubLogger.Name, LogConfiguration.GetDefaultFields())

        Return SubLogger
    End Function

    Public Sub Log(logMsg As LogMsg)
        Log(logMsg.Level, logMsg.Target, logMsg.Verbosity, logMsg.Exception, logMsg.Message1, logMsg.Message2, logMsg.Message3, logMsg.Message4)
    End Sub

    Public Sub Log(level As Level, target As Target, verbosity As Integer, exception As Exception, message1 As String, Optional message2 As String = "", Optional message3 As String = "", Optional message4 As String = "")
        Me.Log4NetLogger.Log(level, target, Me.Verbosity + verbosity, exception, message1, message2, message3, message4)
    End Sub

End Class
