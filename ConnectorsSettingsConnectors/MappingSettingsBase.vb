' Holds the state shared by mapping settings: the mapping root element, the selected destination
' object name, the language key and the owning ConnectorSettings. DestinationObjectPattern finds
' the destination-object child under the root on every call, while
' DestinationObjectPatternElementIsMappedIn caches that element. FromXML and the
' DestinationObjectName setter clear the cache, so the root and the name should only be changed
' through them. ObjectsList and ObjectsListLng list the root's children by tag name and by
' localized label, in the same order.
Imports System.Xml
Imports System.Collections.Generic

Public Class MappingSettingsBase
    Private _dest_object_name As String = String.Empty
    Private _assigmentBindingList As CConnectorsBindingList = New CConnectorsBindingList
    Private _xml_root As XmlElement
    Private _lng As String
    ''' <summary>
    ''' Protected so that subclasses can reach the owner's templates; MappingSettings uses it to
    ''' find the master template.
    ''' </summary>
    Protected _ownerSettings As ConnectorSettings

    Public Sub New(ByVal ownerSettings As ConnectorSettings, _
                   ByVal this_template_mapping_root As XmlElement, _
                   ByVal destination_object_name As String, _
                   ByVal language As String)
        _ownerSettings = ownerSettings
        _xml_root = this_template_mapping_root
        _dest_object_name = destination_object_name
        _lng = language
    End Sub

    ''' <summary>
    ''' Replaces the root and drops the pattern cached by DestinationObjectPatternElementIsMappedIn.
    ''' </summary>
    Friend Sub FromXML(ByVal xmlElem As XmlElement)

        _xml_root = xmlElem
        _destObjPattern = Nothing
    End Sub
    Dim _destObjPattern As XmlElement
    ''' <summary>
    ''' Not cached, and looked up again on each read. It returns Nothing when there is no root, no
    ''' name, no matching child, or any exception.
    ''' </summary>
    Public ReadOnly Property DestinationObjectPattern() As XmlElement
        Get
            Try
                If _xml_root Is Nothing Then
                    Return Nothing
                End If
                If _dest_object_name.Length = 0 Then
                    Return Nothing
                End If
                ' The name is used as an XPath with no prefix, so it selects a direct child; a
                ' name that is not a valid XPath throws and is caught.
                Return CType(_xml_root.SelectSingleNode(_dest_object_name), XmlElement)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' True when any child's text equals name, e.g. "CustNo" when some destination element is
    ''' mapped from "CustNo". The pattern is cached on first use until FromXML or the
    ''' DestinationObjectName setter drops it. Without a pattern nothing is mapped.
    ''' </summary>
    Public Function DestinationObjectPatternElementIsMappedIn(ByVal name As String) As Boolean
        If _destObjPattern Is Nothing Then
            _destObjPattern = Me.DestinationObjectPattern
        End If
        If _destObjPattern Is Nothing Then Return False
        Dim l As XmlNodeList
        ' Only direct element children are tested, and each child's whole InnerText, including
        ' nested text, must equal the name exactly.
        l = _destObjPattern.SelectNodes("*")
        Return l.Cast(Of XmlNode).Any(Function(n) n.InnerText = name)
    End Function

    Friend Property DestinationObjectName() As String
        Get
            Return _dest_object_name
        End Get
        Set(ByVal Value As String)
            _dest_object_name = Value
            _destObjPattern = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Changing the language clears no cache, because every lookup reads the language again.
    ''' </summary>
    Friend Property Language() As String
        Get
            Return _lng
        End Get
        Set(ByVal Value As String)
            _lng = Value
        End Set
    End Property

    Public ReadOnly Property Root() As XmlElement
        Get
            Return _xml_root
        End Get
    End Property

    ''' <summary>
    ''' One entry per child of the root in document order, so index i here matches index i in
    ''' ObjectsListLng.
    ''' </summary>
    Public ReadOnly Property ObjectsList() As IList(Of String)
        Get
            Dim l As IList(Of String) = New List(Of String)
            Dim el As XmlElement
            For Each el In _xml_root.ChildNodes()
                l.Add(el.Name)
            Next
            Return l
        End Get
    End Property
    Public ReadOnly Property ObjectsListLng() As IList(Of String)
        Get
            Dim l As IList(Of String) = New List(Of String)
            Dim el As XmlElement
            For Each el In _xml_root.ChildNodes()
                l.Add(Help.XML.GetAttribValue(el, _lng))
            Next
            Return l
        End Get
    End Property

End Class
