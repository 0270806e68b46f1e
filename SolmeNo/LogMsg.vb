''' <summary>
''' Carries the data of one log call for Logger.Log(LogMsg). That method adds the logger's own
''' verbosity to Verbosity, so a message's verbosity is relative to its logger.
''' </summary>
Public Class LogMsg

    Public Message1 As String
    Public Message2 As String
    Public Message3 As String
    Public Message4 As String
    Public Exception As System.Exception
    Public Level As SolmeNo.Level
    Public Target As SolmeNo.Target
    Public Verbosity As Integer

    Public Sub New()
        Me.Level = SolmeNo.Level.Debug
        Me.Target = SolmeNo.Target.Developer
        ' By default a message sits one below the logger's own verbosity.
        Me.Verbosity = -1
        Me.Exception = Nothing
        Me.Message1 = String.Empty
        Me.Message2 = String.Empty
        Me.Message3 = String.Empty
        Me.Message4 = String.Empty
    End Sub

    ''' <summary>
    ''' Gives the same result as the longer constructor called with five arguments, leaving Message2
    ''' to Message4 empty.
    ''' </summary>
    Public Sub New(level As Level, target As Target, verbosity As Integer, exception As Exception, message As String)
        Me.Level = level
        Me.Target = target
        Me.Verbosity = verbosity
        Me.Exception = exception
        Me.Message1 = message
        Me.Message2 = String.Empty
        Me.Message3 = String.Empty
        Me.Message4 = String.Empty
    End Sub

    ''' <summary>
    ''' Message2 to Message4 end up in the matching columns through LogWrapper.
    ''' </summary>
    Public Sub New(level As Level, target As Target, verbosity As Integer, exception As Exception, message As String, Optional message2 As String = "", Optional message3 As String = "", Optional message4 As String = "")
        Me.Level = level
        Me.Target = target
        Me.Verbosity = verbosity
        Me.Exception = exception
        Me.Message1 = message
        Me.Message2 = message2
        Me.Message3 = message3
        Me.Message4 = message4
    End Sub

End Class
