' Answers display questions about mapping elements from the master template's MappingSettings XML.
' In that XML each destination object is a child of the root, and each element is a child of its
' object. Private Element resolves the object key and then the element name, and the public
' getters read attributes from the result: the language attribute for the visible name, "tt_" plus
' the language for the tooltip, "type" for a code translated through the master's MappingTypes,
' and "list/elem" children for pick lists. GetElementName reverses the visible-name lookup. All
' lookups use the master's root, not this instance's own Root.
Imports System.Collections.Generic
Imports System.Xml

Public Class MappingSettingMasterTemplate
    Inherits MappingSettingsBase

    ''' <summary>
    ''' Supplies the MappingSettings root that every lookup searches and the MappingTypes table used
    ''' by GetElementType.
    ''' </summary>
    Private _master_template As ConnectorSettingsTemplateMaster
    Public Sub New(ByVal ownerSettings As ConnectorSettings, _
                   ByVal this_template_root As XmlElement, _
                   ByVal master_template As ConnectorSettingsTemplateMaster, _
                   ByVal destination_object_name As String, _
                   ByVal language As String)
        MyBase.New(ownerSettings, this_template_root, destination_object_name, language)
        _master_template = master_template
    End Sub

    ''' <summary>
    ''' Falls back to the XML tag name when the language attribute is empty; for example, element
    ''' CustNo with no label for the current language shows as "CustNo".
    ''' </summary>
    Public Function GetElementVisibleName(ByVal destination_object_key As String, ByVal elementName As String) As String
        Dim elem As XmlElement = Element(destination_object_key, elementName)
        Dim name As String = Help.XML.GetAttribValue(elem, Language)
        If name.Length = 0 Then
            Return elem.Name
        Else
            Return name
        End If
    End Function

    Public Function GetElementToolTip(ByVal destination_object_key As String, ByVal elementName As String) As String
        Try
            Dim tt As String
            Dim elem As XmlElement = Element(destination_object_key, elementName)
            ' For language "de" the tooltip attribute is "tt_de". Each "&#" in the stored text
            ' becomes a line break, so "a&#b" is shown on two lines. Any failure returns an empty
            ' string.
            tt = Help.XML.GetAttribValue(elem, "tt_" + Language)

            'Chr(38)+Chr(35) = &#
            tt = tt.Replace("&#", vbNewLine)
            Return tt
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function GetElementType(ByVal destination_object_key As String, ByVal elementName As String) As String
        Dim elem As XmlElement = Element(destination_object_key, elementName)
        Dim tp As String = Help.XML.GetAttribValue(elem, "type")
        ' A numeric attribute is translated through MappingTypes, so "3" reads element T3. A
        ' missing or non-numeric attribute returns the literal "2".
        If IsNumeric(tp) Then
            Return _master_template.MappingTypes.TypeToString(CType(tp, Integer))
        Else
            Return "2"
        End If
    End Function

    ''' <summary>
    ''' The reverse of GetElementVisibleName: it finds the child whose language attribute equals the
    ''' shown text. No match, or an error, returns the input unchanged.
    ''' </summary>
    Public Function GetElementName(ByVal destination_object_key As String, ByVal visibleElementName As String) As String
        Try
            ' Empty input returns empty at once instead of searching.
            If visibleElementName.Length = 0 Then
                Return String.Empty
            End If
            'get the node of the object
            Dim destination_object_node As XmlElement
            destination_object_node = Help.XML.SelectSingleNode(_master_template.MappingSettings.Root, destination_object_key)

            Dim res As XmlElement
            ' Searches child elements of any tag name ("*") under the object for one whose
            ' language attribute equals the shown text, and returns that element's tag name.
            res = Help.XML.FindNodeByAttribValue(destination_object_node, "*", Language, visibleElementName)

            If res Is Nothing Then
                Return visibleElementName
            Else
                Return res.Name
            End If
        Catch ex As Exception
            Return visibleElementName
        End Try
    End Function

    Public Function GetElementList(ByVal destination_object_key As String, ByVal elementName As String) As IList(Of MappingElementListItem)
        Dim listElems As IList(Of MappingElementListItem) = New List(Of MappingElementListItem)
        ' Each "elem" child of the element's "list" child becomes one item, in document order.
        Dim list As XmlElement = Help.XML.SelectSingleNode(Element(destination_object_key, elementName), "list")

        For Each elem As XmlElement In list.SelectNodes("elem")
            listElems.Add(New MappingElementListItem(elem, Language))

        Next

        Return listElems
    End Function
    ''' <summary>
    ''' Two-step lookup: the object key under the master mapping root, then the element name under
    ''' that object.
    ''' </summary>
    Private Function Element(ByVal destination_object_key As String, ByVal elementname As String) As XmlElement

        Dim destinationObjectElem As XmlElement = Help.XML.SelectSingleNode(_master_template.MappingSettings.Root, destination_object_key)
        Return Help.XML.SelectSingleNode(destinationObjectElem, elementname)
    End Function
End Class
