' Edits one template's field assignments for one destination object. Reading AssignmentsList
' builds a fresh binding list with one CAssignment per child of the destination-object element.
' Each assignment combines this template's XML (source name as inner text, default and overwrite
' attributes) with the display name and type taken from the master template. The list is kept so
' that SaveFromAssignmentList can write edited values back into the same elements. Saving does
' nothing until AssignmentsList has been read at least once.
Imports System.Xml
Public Class MappingSettings
    Inherits MappingSettingsBase
    Sub New(ByVal ownerSettings As ConnectorSettings, _
            ByVal this_template_root As XmlElement, _
            ByVal destination_object_name As String, _
           ByVal language As String)
        MyBase.New(ownerSettings, this_template_root, destination_object_name, language)
    End Sub
    Private _default_value As String = String.Empty
    Private _overwrite As String = String.Empty
    ''' <summary>
    ''' Holds the list most recently returned by AssignmentsList. Saving writes from this instance,
    ''' so edits made on an older list are lost once the property is read again.
    ''' </summary>
    Private _assignmentsList As CConnectorsBindingList

    Public ReadOnly Property AssignmentsList() As CConnectorsBindingList
        Get
            Try
                Dim l As CConnectorsBindingList
                l = New CConnectorsBindingList

                Dim objectPattern As XmlElement
                ' Resolves to the same element as DestinationObjectPattern: the child of Root
                ' named after the destination object.
                objectPattern = Help.XML.SelectSingleNode(Me.Root, Me.DestinationObjectName)

                Dim mappings As MappingSettingMasterTemplate
                ' Display names and types always come from the master template, never from this
                ' template's XML.
                mappings = _ownerSettings.Templates.MasterTemplate.MappingSettings
                Dim elem As XmlElement
                For Each elem In objectPattern.SelectNodes("*")
                    Dim overwrite As Boolean
                    ' Only "1" counts as overwrite; "0" or a missing attribute gives False.
                    overwrite = (Me.GetOverwrite(elem.Name) = "1")
                    Dim a As CAssignment
                    ' The inner text of each destination element names the source element it is
                    ' mapped from.
                    a = New CAssignment(elem.Name, mappings.GetElementVisibleName(Me.DestinationObjectName, elem.Name), elem.InnerText, mappings.GetElementType(Me.DestinationObjectName, elem.Name), Me.GetDefaultValue(elem.Name), overwrite)
                    l.Add(a)
                Next
                _assignmentsList = l
                Return l
            Catch ex As Exception
                ' On any failure the debugger breaks if one is attached, and callers receive
                ' Nothing instead of an exception.
                If Debugger.IsAttached Then Debugger.Break()
                Return Nothing
            End Try
        End Get
    End Property
    Public Sub SaveFromAssignmentList()
        Try
            If _assignmentsList Is Nothing Then
                Return
            End If
            Dim a As CAssignment
            For Each a In _assignmentsList

                'change the text in XML file
                Dim map As XmlElement
                ' Each assignment is matched back to its XML element by DestinationElemName under
                ' the current pattern. Exceptions are swallowed, so a failure partway leaves
                ' earlier elements written and later ones unchanged.
                map = Help.XML.SelectSingleNode(MyBase.DestinationObjectPattern, a.DestinationElemName)
                map.InnerText = a.SourceElem

                Help.XML.SetAttribValue(map, "default", a.DefaultValue, True)
                If a.Overwrite = True Then
                    ' Stored as "1" or "0", which matches the "1" test that AssignmentsList
                    ' applies when reading.
                    Help.XML.SetAttribValue(map, "overwrite", "1", True)
                Else
                    Help.XML.SetAttribValue(map, "overwrite", "0", True)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    Private Function GetDefaultValue(ByVal elementName As String) As String
        Dim elem As XmlElement = Help.XML.SelectSingleNode(Me.DestinationObjectPattern, elementName)
        Return Help.XML.GetAttribValue(elem, "default")
    End Function
    Private Function GetOverwrite(ByVal elementName As String) As String
        Dim elem As XmlElement = Help.XML.SelectSingleNode(Me.DestinationObjectPattern, elementName)
        Return Help.XML.GetAttribValue(elem, "overwrite")
    End Function
End Class
