' Separates fields for %newfield by writing the closing limiter, the separator and the opening
' limiter: a quote, a tab and a quote with BuildConfig's settings. Without a CsvTextWriter it
' writes only the separator.
Imports System.IO
Imports log4net.Util

Public Class NewFieldConverter
    Inherits PatternConverter

    Public Sub New()
    End Sub

    Protected Overrides Sub Convert(writer As TextWriter, state As Object)
        Dim csvWriter As CsvTextWriter = TryCast(writer, CsvTextWriter)
        If csvWriter IsNot Nothing Then
            csvWriter.WriteLimiter()
        End If
        writer.Write(CsvPatternLayout.Separator)
        If csvWriter IsNot Nothing Then
            csvWriter.WriteLimiter()
        End If
    End Sub

End Class
