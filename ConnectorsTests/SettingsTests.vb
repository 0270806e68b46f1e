Imports ConnectorsSettings.Connectors
Imports ADD_RESULT = ConnectorsSettings.Connectors.ConnectorSettingsTemplates.TEMPLATES_ADD_RESULT
Imports DELETE_RESULT = ConnectorsSettings.Connectors.ConnectorSettingsTemplates.TEMPLATES_DELETE_RESULT

''' <summary>
''' Tests ConnectorSettings and its template collection over a fresh settings file per test. It
''' covers lookup that ignores case, adding and deleting templates, and saving and reloading
''' provider and mapping settings. It also covers the master template's lookups of names, tooltips
''' and lists. _file and _settings are instance fields, so every test edits its own copy. Save
''' writes back to _file, and a new ConnectorSettings over the same file proves what reached disk.
''' The file puts the master first (index 0) and "Artikel SQL" second.
''' </summary>
Public Class SettingsTests

    Private ReadOnly _file As String = WriteSettingsFile()
    ''' <summary>
    ''' VB runs field initializers in declaration order, so _file is already written here.
    ''' </summary>
    Private ReadOnly _settings As New ConnectorSettings(_file)

    Private Function SqlTemplate(settings As ConnectorSettings) As ConnectorSettingsTemplate
        ' The indexer returns the base type; CType throws InvalidCastException if the key names a
        ' template of another class.
        Return CType(settings.Templates("Artikel SQL"), ConnectorSettingsTemplate)
    End Function

    <Fact>
    Public Sub TemplateIsFoundByKeyInAnyCase()
        Dim found As ConnectorSettingsTemplateBase = _settings.Templates("ARTIKEL sql")

        Assert.Equal("Artikel SQL", found.GroupCommonKey)
        Assert.False(found.IsMasterTemplate)
        ' Index 1 because the master group comes first in the file.
        Assert.Equal(1, _settings.Templates.IndexOf("artikel SQL"))
        ' An unknown key gives Nothing rather than throwing.
        Assert.Null(_settings.Templates("Unbekannt"))
        ' The overload taking text gives 1 for "Artikel"; the overload without arguments counts
        ' all templates.
        Assert.Equal(1, _settings.Templates.Count("Artikel"))
        ' The lambda wraps the constructor, which throws when the file is missing.
        Assert.Throws(Of FileNotFoundException)(Function() New ConnectorSettings(Path.Combine(NewFolder(), "fehlt.xml")))
    End Sub

    <Fact>
    Public Sub AddMakesATemplateFromTheMasterAndAddCheckRefusesBadNames()
        Dim templates As ConnectorSettingsTemplates = _settings.Templates

        Assert.Equal(ADD_RESULT.OK, templates.Add("Neu"))

        Dim added As ConnectorSettingsTemplateBase = templates("neu")
        Assert.False(added.IsMasterTemplate)
        ' The name goes into the attribute of the current language, "de" here and "en" for the
        ' English settings below.
        Assert.Equal("Neu", added.XMLElement.GetAttribute("de"))
        ' Only the master carries template="1", so the new group lacks that attribute.
        Assert.False(added.XMLElement.HasAttribute("template"))
        Assert.Same(_settings.RootElement, added.XMLElement.ParentNode)
        ' AddCheck validates without adding: an empty name, a control character and the reserved
        ' New_Template are refused.
        Assert.Equal(ADD_RESULT.NoName, templates.AddCheck(""))
        Assert.Equal(ADD_RESULT.InvalidName, templates.AddCheck("Neu" & ChrW(1)))
        Assert.Equal(ADD_RESULT.ProtectedName, templates.AddCheck("New_Template"))
        ' Add compares names ignoring case, so "artikel sql" clashes with "Artikel SQL".
        Assert.Equal(ADD_RESULT.AlreadyExists, templates.Add("artikel sql"))
        ' Master, Artikel SQL and Neu; the refused names added nothing.
        Assert.Equal(3, templates.Count)
        ' _settings has not saved, so this second instance reads the file without Neu.
        Dim english As ConnectorSettingsTemplates = New ConnectorSettings(_file, "en").Templates
        Assert.Equal(ADD_RESULT.OK, english.Add("New"))
        Assert.Equal("New", english("new").XMLElement.GetAttribute("en"))
    End Sub

    <Fact>
    Public Sub TheMasterCannotBeDeletedButATemplateCan()
        Dim templates As ConnectorSettingsTemplates = _settings.Templates

        ' Deleting by the master's key is refused, not reported as not found.
        Assert.Equal(DELETE_RESULT.MasterTemplate, templates.Delete("Master"))
        Assert.Equal(DELETE_RESULT.NotFound, templates.Delete("Unbekannt"))
        Assert.Equal(DELETE_RESULT.OK, templates.Delete("Artikel SQL"))

        ' Only the master is left.
        Assert.Equal(1, templates.Count)
        ' The group is removed from the in-memory XML even though nothing has been saved.
        Assert.Null(_settings.RootElement.SelectSingleNode("group[@key='Artikel SQL']"))
    End Sub

    <Fact>
    Public Sub SaveKeepsProviderSettingsWithTheEncryptedPassword()
        Dim provider As ProviderSettings = SqlTemplate(_settings).ProviderSettings
        provider.table_name = "dbo.Kunden"
        provider.pass = "geheim"
        _settings.Save()

        Dim reloaded As ProviderSettings = SqlTemplate(New ConnectorSettings(_file)).ProviderSettings
        Assert.Equal("dbo.Kunden", reloaded.table_name)
        ' The password reads back in plain text after reload, while the next checks show the file
        ' holds it in another form.
        Assert.Equal("geheim", reloaded.pass)
        ' provider_name comes from the provider's name element in the file.
        Assert.Equal("SQL", reloaded.provider_name)
        Assert.DoesNotContain("geheim", File.ReadAllText(_file))
    End Sub

    <Fact>
    Public Sub AssignmentsShowTheMastersNamesAndEditedSourcesAreSaved()
        Dim assignments As CConnectorsBindingList = SqlTemplate(_settings).MappingSettings.AssignmentsList

        ' Visible names come from the master's de attributes, not from the template.
        Assert.Equal({"Artikelnummer", "Kurztext", "Einheit", "Einheitspreis"}, assignments.Select(Function(a) a.VisibleName))
        ' Types come from each master element's type number looked up in mapping_types: ArtikelNr
        ' type 2 gives Text, Einheit 3 gives Auswahl, Preis 1 gives Zahl.
        Assert.Equal({"Text", "Text", "Auswahl", "Zahl"}, assignments.Select(Function(a) a.ElementType))
        Assert.Equal("Stk", assignments(2).DefaultValue)
        ' overwrite="1" reads as True and "0" as False.
        Assert.True(assignments(0).Overwrite)
        Assert.False(assignments(3).Overwrite)

        assignments(2).SourceElem = "Lager"
        assignments(3).Overwrite = True
        _settings.Save()

        Dim saved As CConnectorsBindingList = SqlTemplate(New ConnectorSettings(_file)).MappingSettings.AssignmentsList
        Assert.Equal("Lager", saved(2).SourceElem)
        Assert.True(saved(3).Overwrite)
        ' An untouched assignment survives the save unchanged.
        Assert.Equal("ArtNr", saved(0).SourceElem)
    End Sub

    <Fact>
    Public Sub TheMasterLooksUpNamesTooltipsAndLists()
        Dim master As MappingSettingMasterTemplate = _settings.Templates.MasterTemplate.MappingSettings

        Assert.Equal("Einheitspreis", master.GetElementVisibleName("Artikel", "Preis"))
        Assert.Equal("Preis", master.GetElementName("Artikel", "Einheitspreis"))
        ' An unknown visible name is returned as given rather than Nothing.
        Assert.Equal("Unbekannt", master.GetElementName("Artikel", "Unbekannt"))
        ' The attribute text "Nummer&amp;#des Artikels" parses to "Nummer&#des Artikels", and the
        ' "&#" there comes back as a line break.
        Assert.Equal("Nummer" & vbNewLine & "des Artikels", master.GetElementToolTip("Artikel", "ArtikelNr"))
        ' Item names come from each elem's de attribute and values from its value attribute.
        Assert.Equal({"Stück", "Meter"}, master.GetElementList("Artikel", "Einheit").Select(Function(i) i.Name))
        Assert.Equal("m", master.GetElementList("Artikel", "Einheit")(1).Value)
        ' Only the master's mapping children count as objects.
        Assert.Equal({"Artikel"}, master.ObjectsList)
    End Sub

    <Fact>
    Public Sub ATemplateKnowsWhichColumnsAreMapped()
        Dim mapping As MappingSettings = SqlTemplate(_settings).MappingSettings

        ' Preis has a source column in the template; "Lager" is a source column, not a destination
        ' element, so it counts as unmapped.
        Assert.True(mapping.DestinationObjectPatternElementIsMappedIn("Preis"))
        Assert.False(mapping.DestinationObjectPatternElementIsMappedIn("Lager"))
    End Sub
End Class
