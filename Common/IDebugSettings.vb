''' <summary>
''' Contract that exposes a debug command line, returned as an untyped Object.
''' </summary>
Public Interface IDebugSettings
    Function GetDebugCommandLine() As Object
End Interface
