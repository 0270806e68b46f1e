' Extends the log4net pattern layout so that each event is written as a row of quoted fields. It
' registers the newfield and endrow converters, wraps the output in a CsvTextWriter and writes the
' opening limiter before the pattern runs. Separator and limiter are shared by every instance.
Imports System.IO
Imports log4net.Core
Imports log4net.Layout

Public Class CsvPatternLayout
    Inherits PatternLayout

    Private Shared separatorChar As Char = ";"c
    Private Shared limiterChar As Char = """"c

    Public Sub New()
    End Sub

    Public Shared Property Separator As Char
        Get
            Return separatorChar
        End Get
        Set(value As Char)
            separatorChar = value
        End Set
    End Property

    Public Shared ReadOnly Property SeparatorCode As String
        Get
            ' Gives the separator as an XML character reference, so a tab (code 9) becomes "&#9;",
            ' which can be placed into the XML configuration text.
            Return String.Format("&#{0};", AscW(separatorChar))
        End Get
    End Property

    Public Shared Property Limiter As Char
        Get
            Return limiterChar
        End Get
        Set(value As Char)
            limiterChar = value
        End Set
    End Property

    Public Shared ReadOnly Property LimiterCode As String
        Get
            Return String.Format("&#{0};", AscW(limiterChar))
        End Get
    End Property

    Public Overrides Sub ActivateOptions()
        ' The converters are added before the base call, because that call parses the pattern and
        ' must already know these names.
        MyBase.AddConverter("newfield", GetType(NewFieldConverter))
        MyBase.AddConverter("endrow", GetType(EndRowConverter))
        MyBase.ActivateOptions()
    End Sub

    Public Overrides Sub Format(writer As TextWriter, loggingEvent As LoggingEvent)
        Dim csvWriter As New CsvTextWriter(writer)
        csvWriter.WriteLimiter()
        MyBase.Format(csvWriter, loggingEvent)
    End Sub

End Class
