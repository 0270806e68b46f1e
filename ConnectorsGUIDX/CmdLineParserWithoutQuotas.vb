Imports System.Text.RegularExpressions
Imports Common

''' <summary>
''' Reads a command line of "/name=value" pairs, e.g. "/settings=C:\My Settings\s.xml /template=A1".
''' Values need no quotes and may hold spaces: a value runs to the next " /name=" or to the end.
''' Names are compared in any case.
''' </summary>
Public Class CmdLineParserWithoutQuotas
    Implements ICommandLineParser

    Private Shared ReadOnly Pair As New Regex("/(\w+)=(.*?)(?=\s+/\w+=|\s*$)", RegexOptions.Singleline)

    Public Function Parse(input As String) As Dictionary(Of String, String) Implements ICommandLineParser.Parse
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each m As Match In Pair.Matches(input)
            result(m.Groups(1).Value) = m.Groups(2).Value
        Next
        Return result
    End Function
End Class
