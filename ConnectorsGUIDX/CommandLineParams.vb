Imports Common

''' <summary>
''' The program's arguments, read from its command line by the parser it is given. A missing
''' argument is an empty string.
''' </summary>
Public Class CommandLineParams
    Private ReadOnly _values As Dictionary(Of String, String)

    Public Sub New(parser As ICommandLineParser)
        _values = parser.Parse(Command())
    End Sub

    Public ReadOnly Property SettingsFilePath As String
        Get
            Return Value("settings")
        End Get
    End Property

    Public ReadOnly Property TemplateKey As String
        Get
            Return Value("template")
        End Get
    End Property

    Public ReadOnly Property DestinationObject As String
        Get
            Return Value("object")
        End Get
    End Property

    Public ReadOnly Property ResultFilePath As String
        Get
            Return Value("result")
        End Get
    End Property

    Private Function Value(key As String) As String
        Dim text As String = Nothing
        Return If(_values.TryGetValue(key, text), text, String.Empty)
    End Function
End Class
