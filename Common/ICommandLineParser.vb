''' <summary>
''' Contract that parses one input string into a dictionary of string keys and values.
''' </summary>
Public Interface ICommandLineParser
    Function Parse(input As String) As Dictionary(Of String, String)
End Interface
