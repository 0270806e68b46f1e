Imports System.Xml

''' <summary>
''' One "group" element of the settings file. Its "key" attribute names the template; the
''' children "provider", "mapping" and, in the master, "mapping_types" hold its settings.
''' </summary>
Public MustInherit Class ConnectorSettingsTemplateBase

#Region " declarations "
    Protected Const XML_PROVIDER_ELEM_NAME As String = "provider"
    Protected Const XML_MAPPING_ELEM_NAME As String = "mapping"
    Protected Const XML_MAPPING_TYPES_ELEM_NAME As String = "mapping_types"
    Protected _ownerSettings As ConnectorSettings
    Protected _xmlElem As XmlElement
#End Region

    Public Sub New(ByVal ownerSettings As ConnectorSettings, _
                   ByVal templateElem As XmlElement)
        _ownerSettings = ownerSettings
        _xmlElem = templateElem
    End Sub

    Public ReadOnly Property GroupCommonKey() As String
        Get
            Return Help.XML.GetAttribValue(_xmlElem, "key")
        End Get
    End Property

    Public MustOverride ReadOnly Property IsMasterTemplate() As Boolean

    Public ReadOnly Property XMLElement() As XmlElement
        Get
            Return _xmlElem
        End Get
    End Property

    ''' <summary>
    ''' Writes the template's values back into its XML element. The master has nothing to write.
    ''' </summary>
    Public Overridable Sub Save()
    End Sub

    ''' <summary>
    ''' The "mapping" child, created when it is missing.
    ''' </summary>
    Protected Function MappingRoot() As XmlElement
        Return Help.XML.SelectSingleNode(_xmlElem, XML_MAPPING_ELEM_NAME)
    End Function
End Class

''' <summary>
''' The group with template="1": it holds the display texts, tooltips, types and option lists of
''' every destination element, and is the pattern that new templates are cloned from.
''' </summary>
Public Class ConnectorSettingsTemplateMaster
    Inherits ConnectorSettingsTemplateBase

    Private _mappingSettings As MappingSettingMasterTemplate
    Private _mappingTypes As MappingTypes

    Public Sub New(ByVal ownerSettings As ConnectorSettings, _
                   ByVal templateElem As XmlElement, _
                   ByVal language_key As String)
        MyBase.New(ownerSettings, templateElem)
        _mappingSettings = New MappingSettingMasterTemplate(ownerSettings, MappingRoot(), Me, String.Empty, language_key)
        _mappingTypes = New MappingTypes(Help.XML.SelectSingleNode(templateElem, XML_MAPPING_TYPES_ELEM_NAME), language_key)
    End Sub

    Public Overrides ReadOnly Property IsMasterTemplate() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property MappingSettings() As MappingSettingMasterTemplate
        Get
            Return _mappingSettings
        End Get
    End Property

    Public ReadOnly Property MappingTypes() As MappingTypes
        Get
            Return _mappingTypes
        End Get
    End Property

    ''' <summary>
    ''' A deep copy of the master's group element, not yet part of the document.
    ''' </summary>
    Public Function XMLCloneForNewTemplate() As XmlElement
        Return CType(_xmlElem.CloneNode(True), XmlElement)
    End Function
End Class

''' <summary>
''' Every group but the master: a data source (provider settings) and the source columns that
''' fill the elements of its destination object, named by the group's "destination" attribute.
''' </summary>
Public Class ConnectorSettingsTemplate
    Inherits ConnectorSettingsTemplateBase

    Private Const XML_DESTINATION_ATTR_NAME As String = "destination"
    Private _providerSettings As New ProviderSettings
    Private _mappingSettings As MappingSettings

    Public Sub New(ByVal ownerSettings As ConnectorSettings, _
                   ByVal templateElem As XmlElement, _
                   ByVal language_key As String)
        MyBase.New(ownerSettings, templateElem)
        _providerSettings.FromXML(Help.XML.SelectSingleNode(templateElem, XML_PROVIDER_ELEM_NAME))
        _mappingSettings = New MappingSettings(ownerSettings, MappingRoot(), MappingDestinationObjectName, language_key)
    End Sub

    Public Overrides ReadOnly Property IsMasterTemplate() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ProviderSettings() As ProviderSettings
        Get
            Return _providerSettings
        End Get
    End Property

    Public ReadOnly Property MappingSettings() As MappingSettings
        Get
            Return _mappingSettings
        End Get
    End Property

    Public ReadOnly Property MappingDestinationObjectName() As String
        Get
            Return Help.XML.GetAttribValue(_xmlElem, XML_DESTINATION_ATTR_NAME)
        End Get
    End Property

    ''' <summary>
    ''' The password is written encrypted by ProviderSettings.ToXML.
    ''' </summary>
    Public Overrides Sub Save()
        _providerSettings.ToXML()
        _mappingSettings.SaveFromAssignmentList()
    End Sub
End Class
