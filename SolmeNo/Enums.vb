''' <summary>
''' Severity levels from most severe (0) to least, and combinable audience flags.
''' </summary>
Public Enum Level As Integer
    Fatal = 0
    [Error] = 1
    Warn = 2
    Info = 3
    Debug = 4
    Trace = 5
End Enum

<Flags>
Public Enum Target As Integer
    Developer = 1
    Admin = 2
    Hotline = 4
    Sales = 8
    User = 255
End Enum
