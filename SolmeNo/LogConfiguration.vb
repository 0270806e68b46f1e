' Turns a log4net XML file into the active configuration. It replaces placeholder tokens in the
' file's text, namely the caller's plus ESCAPE_CSVSEPARATOR, HEADERLINE and EXAMPLELINE, then
' configures log4net from the result and returns that text. Along the way it sets the shared CSV
' separator to tab and the limiter to double quote.
Imports System.IO
Imports System.Text
Imports log4net.Config

Friend Module LogConfiguration

    ''' <summary>
    ''' A False default marks the columns LogWrapper fills per event: Target, Verbosity and Message2
    ''' to Message4, in that order, which must match the value array built in LogWrapper.Log.
    ''' </summary>
    Private DefaultFields As ConfigField() = {
        New ConfigField("Date", GetType(DateTime), "Timestamp", True),
        New ConfigField("Day", GetType(DateTime), "Timestamp_Day", True),
        New ConfigField("Unix", GetType(Integer), "Timestamp_Unix", True),
        New ConfigField("Config", GetType(String), "UserPc", True),
        New ConfigField("Target", GetType(Integer), "SessionId", False),
        New ConfigField("Verbosity", GetType(Integer), "", False),
        New ConfigField("Level", GetType(String), "", True),
        New ConfigField("Message", GetType(String), "", True),
        New ConfigField("Message2", GetType(String), "", False),
        New ConfigField("Message3", GetType(String), "", False),
        New ConfigField("Message4", GetType(String), "", False)
    }

    Friend Function GetDefaultFields() As ConfigField()
        Return LogConfiguration.DefaultFields
    End Function

    Private Function PerformReplacements(ByVal configRaw As String, ByVal replacements() As Tuple(Of String, String)) As String
        If replacements IsNot Nothing Then
            For Each replacementPair In replacements
                configRaw = configRaw.Replace(replacementPair.Item1, replacementPair.Item2)
            Next
        End If
        Return configRaw
    End Function

    Friend Function BuildConfig(ByVal path As FileInfo, ByVal replacements() As Tuple(Of String, String)) As String
        If Not path.Exists Then
            Throw New IOException(String.Format("File not found: {0}", path.FullName))
        End If

        ' Adds three slots at the end for the tokens below. Replacements must not be Nothing, and
        ' the caller's entries keep their order and run first.
        ReDim Preserve replacements(replacements.Length - 1 + 3)
        CsvPatternLayout.Separator = CChar(vbTab)
        CsvPatternLayout.Limiter = """"c
        replacements(replacements.Length - 3) = New Tuple(Of String, String)("ESCAPE_CSVSEPARATOR", String.Format("[{0}]", CsvPatternLayout.SeparatorCode))

        Dim header As New StringBuilder()
        Dim example As New StringBuilder()
        ' Names are joined by the separator reference with no trailing one, giving
        ' "Date&#9;Day&#9;...&#9;Message4%newline". The example line concatenates the
        ' descriptions.
        For i = 0 To DefaultFields.Length - 2
            header.Append(DefaultFields(i).GetName())
            header.Append(CsvPatternLayout.SeparatorCode)
            example.Append(DefaultFields(i).GetDescription())
        Next
        header.Append(DefaultFields(DefaultFields.Length - 1).GetName())
        example.Append(DefaultFields(DefaultFields.Length - 1).GetDescription())
        header.Append("%newline")
        example.AppendLine()

        replacements(replacements.Length - 2) = New Tuple(Of String, String)("HEADERLINE", header.ToString())
        replacements(replacements.Length - 1) = New Tuple(Of String, String)("EXAMPLELINE", example.ToString())

        Dim xmlDoc As New Xml.XmlDocument()
        ' External resources referenced by the file are not resolved while loading.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(path.FullName)

        ' Plain text replacement is applied in array order to the re-serialized XML. Inserted
        ' references such as &#9; are decoded when log4net parses the text.
        Dim result = PerformReplacements(xmlDoc.OuterXml, replacements)
        Using config = New MemoryStream(Encoding.UTF8.GetBytes(result))
            XmlConfigurator.Configure(config)
        End Using

        Return result
    End Function
End Module
