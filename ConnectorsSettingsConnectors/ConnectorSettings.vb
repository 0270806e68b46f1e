Imports System.Xml

''' <summary>
''' Wraps one XML settings file held in _doc: it is loaded when the object is built and written back
''' to the same path by Save.
''' </summary>
Public Class ConnectorSettings
#Region "Members"
    Private _filePath As String
    Private _doc As New System.Xml.XmlDocument
    Private _templates As ConnectorSettingsTemplates
    Private Const XML_ROOT_ELEM_NAME As String = "settings"
    Private _settings_language As String
#End Region

#Region "CTOR"
    Public Sub New(ByVal filePath As String, ByVal settings_language As String)
        _filePath = filePath
        _settings_language = settings_language
        ' Loading runs inside the constructor, so an unreadable or malformed file makes New throw.
        LoadSettings()
    End Sub
    Public Sub New(ByVal filePath As String)
        Me.New(filePath, "de")
    End Sub
#End Region


#Region "PROCEDURES"

#Region "XML"
    Private Sub LoadSettings()
        Try
            _doc.Load(_filePath)
            ' Templates are built only after the document has loaded, and they receive this
            ' instance rather than the document itself.
            _templates = New ConnectorSettingsTemplates(Me, _settings_language)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub Save()
        For Each item As ConnectorSettingsTemplateBase In _templates
            ' Master templates are skipped; every other template saves first so its changes are in
            ' _doc before the file is written.
            If Not item.IsMasterTemplate Then
                item.Save()
            End If
        Next

        'settings_doc in Datei speichern.

        _doc.Save(_filePath)

    End Sub
#End Region

#End Region

#Region "PROPERTIES"
    Public ReadOnly Property Templates() As ConnectorSettingsTemplates
        Get
            Return _templates
        End Get
    End Property

    Public ReadOnly Property RootElement As XmlElement
        Get
            ' The XPath is relative to the document, so only a top-level element named settings
            ' matches; otherwise the result is Nothing.
            Return DirectCast(_doc.SelectSingleNode(XML_ROOT_ELEM_NAME), XmlElement)
        End Get
    End Property
#End Region

End Class
