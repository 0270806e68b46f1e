' Loads the owner settings' "group" elements into template objects and keeps that list in step
' with the XML. ReadTemplate builds a master template when the element's template attribute is "1"
' and an ordinary template otherwise. Add clones the master's XML, names the clone, appends it to
' the settings root and reads it back into the list. Delete removes the element from the XML and
' the object from the list. AddCheck and DeleteCheck run the same checks the mutators rely on, and
' every failure is reported as an enum value instead of an exception. Key lookups compare
' GroupCommonKey without regard to letter case.
Option Explicit On
Imports System.Collections.Generic
Imports System.Xml

Public Class ConnectorSettingsTemplates
    Implements IEnumerable

#Region " declarations "
    ''' <summary>
    ''' Element name passed to SelectNodes under the settings root; a bare name in XPath matches
    ''' direct children only.
    ''' </summary>
    Private Const XML_TEMPLATE_ELEM_NAME As String = "group"
    Private _ownerSettings As ConnectorSettings
    ''' <summary>
    ''' Captured once at construction; Add appends new template elements here and Delete removes
    ''' them from here.
    ''' </summary>
    Private _settingsRoot As XmlElement
    ''' <summary>
    ''' Holds master and ordinary templates together, first in the order of the group elements read,
    ''' then with added templates at the end.
    ''' </summary>
    Private _templates As ArrayList = New ArrayList
    ''' <summary>
    ''' Language key handed to every template; Add also uses it as the attribute that receives a new
    ''' template's display text.
    ''' </summary>
    Private _language_key As String = "de"
#End Region

#Region " Enumerator "
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' The enumerator is given the live list, not a copy, so adding or deleting during a For
        ' Each changes what the loop sees.
        Return New TemplatesEnumerator(_templates)
    End Function

    Private Class TemplatesEnumerator
        Implements IEnumerator
        Dim _templates As ArrayList
        ''' <summary>
        ''' Starts before the first entry, so MoveNext must be called before Current is read.
        ''' </summary>
        Private _position As Integer = -1

        Public Sub New(ByVal list As ArrayList)
            _templates = list
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                ' Reading before the first MoveNext or past the end fails inside ArrayList, and
                ' that failure is turned into InvalidOperationException.
                Try
                    Return _templates.Item(_position)
                Catch
                    Throw (New InvalidOperationException)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            _position += 1
            ' With 3 templates, MoveNext yields positions 0, 1 and 2 as True, then 3 as False.
            Return (_position < (_templates.Count))
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _position = -1
        End Sub

    End Class
#End Region

#Region " new "
    Public Sub New(ByVal ownerSettings As ConnectorSettings, _
                   ByVal language_key As String)
        _ownerSettings = ownerSettings
        _settingsRoot = _ownerSettings.RootElement
        _language_key = language_key

        ' Fills the list right away so Item, Count and MasterTemplate can be used as soon as
        ' construction finishes.
        ReadTemplates()
    End Sub

    Public Sub New(ByVal ownerSettings As ConnectorSettings)
        ' Without a language key, "de" is used.
        Me.New(ownerSettings, "de")
    End Sub
#End Region

#Region " methods "
    Private Sub ReadTemplates()
        ' Clearing first means that reading again does not duplicate entries.
        _templates.Clear()

        For Each node As XmlElement In _ownerSettings.RootElement.SelectNodes(XML_TEMPLATE_ELEM_NAME)
            ReadTemplate(node)
        Next
    End Sub

    Private Sub ReadTemplate(ByVal templateElem As XmlElement)
        ' Only the exact value "1" marks a master; any other value, or no attribute, gives an
        ' ordinary template.
        If Help.XML.GetAttribValue(templateElem, "template") = "1" Then
            _templates.Add(New ConnectorSettingsTemplateMaster(_ownerSettings, templateElem, _language_key))
        Else
            _templates.Add(New ConnectorSettingsTemplate(_ownerSettings, templateElem, _language_key))
        End If
    End Sub

    Public Enum TEMPLATES_ADD_RESULT
        OK
        NoName
        InvalidName
        ProtectedName
        SettingsFileError
        AlreadyExists
        MasterTemplateIsMissing
        Unknown
    End Enum

    Public Enum TEMPLATES_DELETE_RESULT
        OK
        NotFound
        MasterTemplate
        Unknown
    End Enum

    ''' <summary>
    ''' AddCheck must pass before anything changes. Any exception after that point, including one
    ''' raised after the node was appended, returns Unknown.
    ''' </summary>
    Public Function Add(ByVal new_template_name As String) As TEMPLATES_ADD_RESULT
        Try
            'try to add
            'check template name
            Dim check As TEMPLATES_ADD_RESULT
            check = AddCheck(new_template_name)
            If check <> TEMPLATES_ADD_RESULT.OK Then
                Return check
            End If

            'get main_template
            Dim master As ConnectorSettingsTemplateMaster
            ' AddCheck has already returned Nothing-safe OK here, so a master exists.
            master = MasterTemplate()

            'clone main tempalte node 
            Dim newXmlTemplNode As XmlElement
            ' A new template starts as a copy of the master's XML.
            newXmlTemplNode = master.XMLCloneForNewTemplate()

            'set template name
            Help.XML.SetAttribValue(newXmlTemplNode, "key", new_template_name, True)
            ' The display text is written under the language this collection was built with.
            Help.XML.SetAttribValue(newXmlTemplNode, _language_key, new_template_name, True)
            ' The clone still carries the master's template="1" marker, and removing it keeps the
            ' new element from being read as a second master. If the removal throws, the value is
            ' set to empty instead, which ReadTemplate also treats as an ordinary template.
            Try
                newXmlTemplNode.Attributes.RemoveNamedItem("template")
            Catch ex As Exception
                Help.XML.SetAttribValue(newXmlTemplNode, "template", "", True)
            End Try

            'insert the template into the settings file
            _settingsRoot.AppendChild(newXmlTemplNode)

            'create Template-instenc a read the new conn_template
            ReadTemplate(newXmlTemplNode)

            Return TEMPLATES_ADD_RESULT.OK
        Catch ex As Exception
            Return TEMPLATES_ADD_RESULT.Unknown
        End Try
    End Function

    ''' <summary>
    ''' The checks run in order and the first failure is returned: empty name, text not valid as an
    ''' attribute, the reserved name, an existing key, then no master. A Nothing name throws on
    ''' Length and gives Unknown.
    ''' </summary>
    Public Function AddCheck(ByVal new_template_name As String) As TEMPLATES_ADD_RESULT
        Try
            If new_template_name.Length = 0 Then
                Return TEMPLATES_ADD_RESULT.NoName
            End If
            If Help.XML.ValidAttribText(new_template_name) = False Then
                'name is not valid -> it can't be the name of xmlNode
                Return TEMPLATES_ADD_RESULT.InvalidName
            End If
            ' Because the name is lowered first, "New_Template" is refused as well.
            If new_template_name.ToLower = "new_template" Then
                Return TEMPLATES_ADD_RESULT.ProtectedName
            End If

            ' Uses the string overload of Item, so "SALES" counts as a duplicate of an existing
            ' "Sales".
            If Me.Item(new_template_name) IsNot Nothing Then
                Return TEMPLATES_ADD_RESULT.AlreadyExists
            End If

            If MasterTemplate() Is Nothing Then
                Return TEMPLATES_ADD_RESULT.MasterTemplateIsMissing
            End If

            Return TEMPLATES_ADD_RESULT.OK
        Catch ex As Exception
            Return TEMPLATES_ADD_RESULT.Unknown
        End Try
    End Function

    Public Function DeleteCheck(ByVal template_to_delete As String) As TEMPLATES_DELETE_RESULT
        Try
            'try to get the selected template
            Dim templ As ConnectorSettingsTemplateBase = Item(template_to_delete)
            If templ Is Nothing Then
                Return TEMPLATES_DELETE_RESULT.NotFound
            End If

            'if it is master - break
            If templ.IsMasterTemplate Then
                ' The master is the source Add clones from, so it cannot be deleted.
                Return TEMPLATES_DELETE_RESULT.MasterTemplate
            End If

            Return TEMPLATES_DELETE_RESULT.OK

        Catch ex As Exception
            Return TEMPLATES_DELETE_RESULT.Unknown
        End Try
    End Function

    ''' <summary>
    ''' Repeats the lookup after DeleteCheck passes, then removes the XML element before the list
    ''' entry, so the settings document and the list agree again.
    ''' </summary>
    Public Function Delete(ByVal template_to_delete As String) As TEMPLATES_DELETE_RESULT
        Try
            Dim result As TEMPLATES_DELETE_RESULT
            result = DeleteCheck(template_to_delete)
            If result <> TEMPLATES_DELETE_RESULT.OK Then
                Return result
            End If
            'try to get the selected template
            Dim templ As ConnectorSettingsTemplateBase = Item(template_to_delete)

            'delete xml content
            _settingsRoot.RemoveChild(templ.XMLElement)

            'remove it from the arraylist
            _templates.Remove(templ)

            Return TEMPLATES_DELETE_RESULT.OK

        Catch ex As Exception
            Return TEMPLATES_DELETE_RESULT.Unknown
        End Try
    End Function

#End Region

#Region " properties "
    Default Public ReadOnly Property Item(ByVal index As Int32) As ConnectorSettingsTemplateBase
        Get
            Try
                Return _templates.Item(index)
            Catch ex As Exception
                ' An out-of-range index from ArrayList is rethrown as IndexOutOfRangeException.
                Throw New IndexOutOfRangeException
            End Try
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal template_key As String) As ConnectorSettingsTemplateBase
        Get
            ' Linear scan returning the first key that matches without regard to case. An unknown
            ' key returns Nothing, and a Nothing key throws on ToLower.
            For Each tmpl As ConnectorSettingsTemplateBase In _templates
                If tmpl.GroupCommonKey.ToLower = template_key.ToLower Then
                    Return tmpl
                End If
            Next

            ' nothing hase been found
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _templates.Count
        End Get
    End Property
    Public ReadOnly Property Count(ByVal includeMasterTemplate As Boolean) As Integer
        Get
            ' False subtracts exactly one for the master, so 4 entries give 3.
            If includeMasterTemplate = False Then
                Return _templates.Count - 1
            Else
                Return _templates.Count
            End If
        End Get
    End Property
    Public ReadOnly Property Count(ByVal destinationObjectName As String) As Integer
        Get
            ' Counts only ordinary templates whose destination matches, as collected by
            ' ItemsByDestination.
            Return ItemsByDestination(destinationObjectName).Count
        End Get
    End Property

    Public ReadOnly Property ItemsByDestination(ByVal destinationObjectName As String) As IList(Of ConnectorSettingsTemplate)
        Get
            Dim retList As IList(Of ConnectorSettingsTemplate) = New List(Of ConnectorSettingsTemplate)
            For Each tmpl As ConnectorSettingsTemplateBase In _templates
                ' Master entries are skipped before the cast to ConnectorSettingsTemplate.
                ' Destination names are compared with plain string equality, unlike the key
                ' lookups.
                If tmpl.IsMasterTemplate = False Then
                    Dim curTmp As ConnectorSettingsTemplate = CType(tmpl, ConnectorSettingsTemplate)
                    If curTmp.MappingDestinationObjectName = destinationObjectName Then
                        retList.Add(curTmp)
                    End If
                End If
            Next
            Return retList
        End Get
    End Property

    ''' <summary>
    ''' Uses the same case-insensitive key match as Item(String) and returns a position that
    ''' Item(Int32) accepts, or -1 when there is no match.
    ''' </summary>
    Public ReadOnly Property IndexOf(ByVal templateKey As String) As Integer
        Get
            Dim i As Integer
            For i = 0 To _templates.Count - 1
                Dim t As ConnectorSettingsTemplateBase
                t = CType(_templates.Item(i), ConnectorSettingsTemplateBase)
                If t.GroupCommonKey.ToLower = templateKey.ToLower Then
                    Return i
                End If
            Next
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Returns the first entry flagged IsMasterTemplate, or Nothing; AddCheck turns Nothing into
    ''' MasterTemplateIsMissing.
    ''' </summary>
    Public Function MasterTemplate() As ConnectorSettingsTemplateMaster
        For Each conn As ConnectorSettingsTemplateBase In _templates
            If conn.IsMasterTemplate Then
                Return CType(conn, ConnectorSettingsTemplateMaster)
            End If
        Next

        Return Nothing
    End Function

#End Region

End Class

''' <summary>
''' One entry of a mapping element's pick list. The display name comes from the attribute named by
''' the language key, and the stored value comes from the "value" attribute.
''' </summary>
Public Class MappingElementListItem
    Private _value As String
    Private _name As String

    Public Sub New(ByVal list_element_node As XmlElement, ByVal lng As String)
        _name = Help.XML.GetAttribValue(list_element_node, lng)
        _value = Help.XML.GetAttribValue(list_element_node, "value")
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
End Class
