' Wraps a writer for one CSV row and doubles each double-quote character written through
' Write(Char). WriteLimiter writes straight to the inner writer, so the limiter itself is never
' doubled.
Imports System.IO

Public Class CsvTextWriter
    Inherits TextWriter

    Private ReadOnly innerWriter As TextWriter

    Public Sub New(textWriter As TextWriter)
        innerWriter = textWriter
    End Sub

    Public Overrides ReadOnly Property Encoding As System.Text.Encoding
        Get
            Return innerWriter.Encoding
        End Get
    End Property

    Public Overrides Sub Write(value As Char)
        innerWriter.Write(value)
        If value = """"c Then
            innerWriter.Write(value)
        End If
    End Sub

    Public Sub WriteLimiter()
        innerWriter.Write(CsvPatternLayout.Limiter)
    End Sub

End Class
