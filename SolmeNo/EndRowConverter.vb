' Ends a row for %endrow: it writes the closing limiter, only when writing through a
' CsvTextWriter, then a line break.
Imports System.IO
Imports log4net.Util

Public Class EndRowConverter
    Inherits PatternConverter

    Public Sub New()
    End Sub

    Protected Overrides Sub Convert(writer As TextWriter, state As Object)
        Dim csvWriter As CsvTextWriter = TryCast(writer, CsvTextWriter)
        If csvWriter IsNot Nothing Then
            csvWriter.WriteLimiter()
        End If
        writer.WriteLine()
    End Sub

End Class
