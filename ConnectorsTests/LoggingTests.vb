Imports SolmeNo

''' <summary>
''' Tests that logging writes tab-separated, quoted rows whose columns follow the header, that
''' CsvAppender leaves an existing non-empty file alone, that sub-loggers add up verbosities, and
''' that CollectAllMessages joins nested exception messages. All log tests share one lazily built
''' root logger. It runs over a copy of the shipped config whose log path is redirected into a temp
''' folder. LogText reads that file while the logger may still hold it, and RowOf parses it and
''' picks a row by message text. Because rows from every test pile up in the same file, tests find
''' their rows by unique message text, never by position.
''' </summary>
Public Class LoggingTests

    ''' <summary>
    ''' A root logger over a copy of the program's log configuration that writes into a folder of
    ''' the tests. log4net is configured once a process, so every test here shares it.
    ''' </summary>
    Private Class TestLoggerRoot
        Inherits LoggerRoot

        Public Sub New(config As FileInfo)
            MyBase.New("ConnectorsTests", config)
        End Sub

        Protected Overrides Function ConfigurePath() As FileInfo
            Return Nothing
        End Function

        ''' <summary>
        ''' The one pair swaps the $(UDP_PORT) placeholder in the config text for a fixed value.
        ''' </summary>
        Protected Overrides Function ConfigureReplacements() As Tuple(Of String, String)()
            Return {Tuple.Create("$(UDP_PORT)", "9302")}
        End Function
    End Class

    ''' <summary>
    ''' Shared, so it is computed once per test run; the config copy below points the appender at
    ''' this path.
    ''' </summary>
    Private Shared ReadOnly LogFile As String = Path.Combine(NewFolder(), "log.csv")
    ''' <summary>
    ''' Lazy, so the config is written and log4net set up only when a test first uses Root.Value,
    ''' and every later test reuses that logger.
    ''' </summary>
    Private Shared ReadOnly Root As New Lazy(Of Logger)(
        Function()
            Dim config As String = Path.Combine(NewFolder(), "Logger.config")
            ' Needs the shipped config copied into a Log folder beside the test assembly;
            ' otherwise ReadAllText throws and every test using Root fails.
            Dim shipped As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log", "ConnectorsGUIDX.Logger.config"))
            ' A plain text replace; if the shipped config names its log file differently, nothing
            ' is replaced and rows never reach LogFile.
            File.WriteAllText(config, shipped.Replace("Log/ConnectorsGUIDX.Log.csv", LogFile))
            Return New TestLoggerRoot(New FileInfo(config))
        End Function)

    Private Shared Function LogText() As String
        ' FileShare.ReadWrite lets the read open the file while the appender may still hold it
        ' open for writing.
        Using reader As New StreamReader(New FileStream(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' The fields of the last row that holds the message, by the header's column names.
    ''' </summary>
    Private Shared Function RowOf(message As String) As Dictionary(Of String, String)
        Dim rows As New List(Of String())
        ' With quoted fields on, a field such as "Datei ""a.xml"" fehlt" comes back as Datei
        ' "a.xml" fehlt.
        Using parser As New FileIO.TextFieldParser(New StringReader(LogText())) With {.HasFieldsEnclosedInQuotes = True}
            parser.SetDelimiters(vbTab)
            While Not parser.EndOfData
                rows.Add(parser.ReadFields())
            End While
        End Using
        ' Row 0 is taken as the header, which holds only while the header is the first line
        ' written to the file.
        Dim header As String() = rows(0)
        ' Last, because earlier tests may have logged the same text; it throws
        ' InvalidOperationException if no field contains the message.
        Dim fields As String() = rows.Last(Function(r) r.Any(Function(f) f.Contains(message)))
        ' Checked first because Zip would silently drop the surplus on either side.
        Assert.Equal(header.Length, fields.Length)
        ' ToDictionary would throw on a repeated header name.
        Return header.Zip(fields, Function(h, f) New KeyValuePair(Of String, String)(h, f.TrimEnd())).ToDictionary(Function(p) p.Key, Function(p) p.Value)
    End Function

    <Fact>
    Public Sub AnEventIsOneQuotedRowInTheColumnsOfTheHeader()
        ' Verbosity 2 with no exception; the three trailing texts fill Message2 to Message4.
        Root.Value.Log(Level.Warn, Target.Admin, 2, Nothing, "Datei ""a.xml"" fehlt", "zwei", "drei", "vier")

        ' The raw file shows the field wrapped in quotes with its inner quotes doubled.
        Assert.Contains("""Datei """"a.xml"""" fehlt", LogText())
        Dim row As Dictionary(Of String, String) = RowOf("a.xml")
        Assert.Equal({"Date", "Day", "Unix", "Config", "Target", "Verbosity", "Level", "Message", "Message2", "Message3", "Message4"}, row.Keys)
        Assert.Equal("WARN", row("Level"))
        Assert.Equal("Datei ""a.xml"" fehlt", row("Message"))
        ' The target is written as its integer value, not its name.
        Assert.Equal(CInt(Target.Admin).ToString(), row("Target"))
        Assert.Equal("2", row("Verbosity"))
        Assert.Equal({"zwei", "drei", "vier"}, {row("Message2"), row("Message3"), row("Message4")})
        Assert.Equal(Date.Today.ToString("yyyy-MM-dd"), row("Day"))
    End Sub

    <Fact>
    Public Sub TheAppenderLeavesAFullFileWithoutHeaderAndReleasesIt()
        Dim existing As String = Path.Combine(NewFolder(), "log.csv")
        File.WriteAllText(existing, "alt" & vbLf)
        ' The header "Kopf" must not appear, since the file already has content.
        Dim layout As New log4net.Layout.PatternLayout("%message") With {.Header = "Kopf"}
        layout.ActivateOptions()
        ' MinimalLock opens the file only around each write.
        Dim appender As New CsvAppender With {.File = existing, .Layout = layout, .LockingModel = New log4net.Appender.FileAppender.MinimalLock}
        appender.ActivateOptions()

        ' Opening with FileShare.None throws if the appender still holds a handle, so getting past
        ' this line shows the file was released.
        Using exclusive As New FileStream(existing, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
        appender.Close()
        ' The old content is unchanged and no header was added.
        Assert.Equal("alt" & vbLf, File.ReadAllText(existing))
    End Sub

    <Fact>
    Public Sub ASubLoggerAddsItsVerbosityToItsParents()
        Dim child As Logger = Root.Value.CreateSubLogger("Kind", 2)
        Dim grandchild As Logger = child.CreateSubLogger("Enkel", 3)

        child.Log(Level.Info, Target.Developer, 1, Nothing, "vom Kind")
        grandchild.Log(New LogMsg(Level.Error, Target.Developer, 1, New InvalidOperationException("kaputt"), "vom Enkel"))

        ' The message verbosity 1 plus the child's 2 gives 3, so the root adds nothing.
        Assert.Equal("3", RowOf("vom Kind")("Verbosity"))
        Dim fromGrandchild As Dictionary(Of String, String) = RowOf("vom Enkel")
        ' 1 from the message plus 3 from the grandchild plus 2 from the child gives 6.
        Assert.Equal("6", fromGrandchild("Verbosity"))
        Assert.Equal("ERROR", fromGrandchild("Level"))
        Assert.Contains("InvalidOperationException: kaputt", fromGrandchild("Message"))
    End Sub

    <Fact>
    Public Sub CollectAllMessagesJoinsTheNestedMessagesWithThePrefix()
        Dim nested As New Exception("außen", New Exception("mitte", New Exception("innen")))

        ' The prefix appears only before "mitte", not before the outermost or innermost message.
        Assert.Equal("außen" & Environment.NewLine & "-> mitte" & Environment.NewLine & "innen", CollectAllMessages(nested, "-> "))
        Assert.Equal("allein", CollectAllMessages(New Exception("allein"), "-> "))
        ' Nothing gives an empty string, and the prefix argument may be left out.
        Assert.Equal(String.Empty, CollectAllMessages(Nothing))
    End Sub
End Class
