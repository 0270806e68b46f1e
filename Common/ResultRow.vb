' Holds one result row as column-name-to-value strings. It is filled by AddValue and read by
' ResultFile through GetColumnValue. Adding an existing column logs a warning and the last value
' wins.
Imports SolmeNo.SolmeNo

Public Class ResultRow
    Private ReadOnly _values As IDictionary(Of String, String) = New Dictionary(Of String, String)
    Public Sub AddValue(columnName As String, value As String)
        If Not _values.ContainsKey(columnName) Then
            _values.Add(columnName, value)
        Else
            mLog.LogWarn($"Column '{columnName}' already exists. Overwriting value.")
            _values(columnName) = value
        End If
    End Sub

    Friend Function GetRowData() As IDictionary(Of String, String)
        Return _values
    End Function
    ''' <summary>
    ''' Lookup uses the default case-sensitive string key. An unknown column logs and throws, which
    ''' CreateXMLFromDataRow catches per column.
    ''' </summary>
    Friend Function GetColumnValue(columnName As String) As String
        If _values.ContainsKey(columnName) Then
            Return _values(columnName)
        Else
            mLog.LogErr($"Column '{columnName}' does not exist in the result row.")
            Throw New Exception($"Column '{columnName}' does not exist in the result row.")
        End If
    End Function

End Class
