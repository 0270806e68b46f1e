Imports System.Threading

''' <summary>
''' The tests' own settings file and table, and the SQL Server stand-in that serves the table.
''' </summary>
Friend Module TestData

    Public Const TABLE_CSV As String =
        "ArtNr,Bezeichnung,Preis,Lager" & vbLf &
        "1001,Mauerziegel,0.89,Halle 1" & vbLf &
        "1002,""Mörtel, Kalkzement"",7.45,Hof" & vbLf &
        "1003,Dämmplatte,12.60,Halle 2" & vbLf

    Private ReadOnly _sqlPort As New Lazy(Of Integer)(
        Function()
            Dim folder As String = NewFolder()
            File.WriteAllText(Path.Combine(folder, "Artikel.csv"), TABLE_CSV)
            Return New SqlServerStandIn.TdsServer(folder).Start(0)
        End Function, LazyThreadSafetyMode.ExecutionAndPublication)

    ''' <summary>
    ''' The port of the stand-in, started at the first call.
    ''' </summary>
    Public Function SqlPort() As Integer
        Return _sqlPort.Value
    End Function

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ConnectorsTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' A master with the destination object "Artikel" and the template "Artikel SQL", which reads
    ''' the stand-in's table and maps three of its four columns.
    ''' </summary>
    Public Function WriteSettingsFile() As String
        Dim file As String = Path.Combine(NewFolder(), "settings.xml")
        IO.File.WriteAllText(file,
            "<settings>
  <group key=""Master"" de=""Vorlage"" template=""1"">
    <mapping>
      <Artikel de=""Artikel"">
        <ArtikelNr de=""Artikelnummer"" tt_de=""Nummer&amp;#des Artikels"" type=""2"" />
        <Kurztext de=""Kurztext"" type=""2"" />
        <Einheit de=""Einheit"" type=""3""><list><elem de=""Stück"" value=""Stk"" /><elem de=""Meter"" value=""m"" /></list></Einheit>
        <Preis de=""Einheitspreis"" type=""1"" />
      </Artikel>
    </mapping>
    <mapping_types><T1 de=""Zahl"" /><T2 de=""Text"" /><T3 de=""Auswahl"" /></mapping_types>
  </group>
  <group key=""Artikel SQL"" de=""Artikel SQL"" destination=""Artikel"">
    <provider>
      <name>SQL</name><db_path /><db_name>Demo</db_name><table_name>dbo.Artikel</table_name>
      <user>demo</user><pass /><host>127.0.0.1," & SqlPort() & "</host><header />
    </provider>
    <mapping>
      <Artikel>
        <ArtikelNr default="""" overwrite=""1"">ArtNr</ArtikelNr>
        <Kurztext default="""" overwrite=""1"">Bezeichnung</Kurztext>
        <Einheit default=""Stk"" overwrite=""0""></Einheit>
        <Preis default=""0"" overwrite=""0"">Preis</Preis>
      </Artikel>
    </mapping>
  </group>
</settings>")
        Return file
    End Function
End Module
