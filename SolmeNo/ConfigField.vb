''' <summary>
''' Describes one log column: its name and value type, a description that LogWrapper uses as a
''' composite format string when it is non-empty, and a default value that LogWrapper uses for a
''' Nothing entry. In LogConfiguration's table the default holds a Boolean, which LogWrapper reads
''' to decide whether the column gets a value slot.
''' </summary>
Friend Structure ConfigField

    Private _name As String
    Private _valueType As Type
    Private _description As String
    Private _defaultValue As Object

    Public Sub New(name As String, valueType As Type, Optional description As String = "", Optional defaultValue As Object = Nothing)
        _name = name
        _valueType = valueType
        SetDescription(description)
        If defaultValue IsNot Nothing Then
            SetDefaultValue(defaultValue)
        End If
    End Sub

    Public Function GetName() As String
        Return _name
    End Function

    Public Function GetValueType() As Type
        Return _valueType
    End Function

    Public Function GetDescription() As String
        Return _description
    End Function

    Public Sub SetDescription(value As String)
        _description = value
    End Sub

    Public Function GetDefaultValue() As Object
        Return _defaultValue
    End Function

    Public Sub SetDefaultValue(value As Object)
        _defaultValue = value
    End Sub

End Structure
