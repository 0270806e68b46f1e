''' <summary>
''' Translates a numeric mapping type into its label by reading the language attribute of child
''' element "T" plus the number under the types root; for example, 3 reads T3. A missing element
''' returns an empty string.
''' </summary>
Public Class MappingTypes
    Private _mapping_types_root As Xml.XmlElement
    Private _lng As String
    Public Sub New(ByRef mapping_types_root As Xml.XmlElement, _
                   ByVal lng As String)
        _mapping_types_root = mapping_types_root
        _lng = lng
    End Sub

    Default Public ReadOnly Property TypeToString(ByVal type_value As Integer) As String
        Get
            Dim elem As Xml.XmlElement
            elem = _mapping_types_root.SelectSingleNode("T" + type_value.ToString)
            If elem Is Nothing Then
                Return ""
            End If
            Return Help.XML.GetAttribValue(elem, _lng)
        End Get
    End Property
End Class
