''' <summary>
''' One destination element of a template's destination object and the source column that fills it.
''' </summary>
Public Class CAssignment

    Public Sub New(ByVal destinationElemName As String, _
                   ByVal visibleName As String, _
                   ByVal sourceElem As String, _
                   ByVal elementType As String, _
                   ByVal defaultValue As String, _
                   ByVal overwrite As Boolean)
        Me.DestinationElemName = destinationElemName
        Me.VisibleName = visibleName
        Me.SourceElem = sourceElem
        Me.ElementType = elementType
        Me.DefaultValue = defaultValue
        Me.Overwrite = overwrite
    End Sub

    Public ReadOnly Property DestinationElemName As String
    Public ReadOnly Property VisibleName As String
    Public Property SourceElem As String
    Public ReadOnly Property ElementType As String
    Public Property DefaultValue As String
    Public Property Overwrite As Boolean
End Class

''' <summary>
''' The bindable list of a template's assignments, as MappingSettings.AssignmentsList gives it.
''' </summary>
Public Class CConnectorsBindingList
    Inherits System.ComponentModel.BindingList(Of CAssignment)
End Class
