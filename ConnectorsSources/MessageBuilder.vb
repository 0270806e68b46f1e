' Builds a report text from an exception once, in the constructor: an optional prefix line, the
' exception message, then three blank lines and a block with the file, line and column of the top
' stack frame, and finally an optional postfix line. Message returns that stored text, while
' Source reads the exception's Source on each call.
Imports System.Text

Public Class MessageBuilder

    Private _ex As Exception
    Private _msg_prefix As String = ""
    Private _msg_postfix As String = ""
    Private _Message As String = ""

    Public Sub New(ByVal ex As Exception)
        MyClass.New(ex, "", "")
    End Sub

    Public Sub New(ByVal ex As Exception, _
                   ByVal msg_prefix As String, _
                   ByVal msg_postfix As String)
        Me._ex = ex
        Me._msg_prefix = msg_prefix
        Me._msg_postfix = msg_postfix
        BuildMessage()
    End Sub

    Private Sub BuildMessage()
        ' Passing True requests file information; without debug symbols the file name is Nothing,
        ' and line and column read 0.
        Dim strace As New StackTrace(Me._ex, True)
        Dim msg As New StringBuilder

        msg.AppendLine.AppendLine.AppendLine()
        msg.AppendLine("***********************************************")
        msg.AppendLine("Dateiname:" & strace.GetFrame(0).GetFileName)
        msg.AppendLine("Zeile in der Datei:" & strace.GetFrame(0).GetFileLineNumber)
        msg.AppendLine("Spalte:" & strace.GetFrame(0).GetFileColumnNumber)
        msg.AppendLine("***********************************************")

        Dim message As New StringBuilder
        If _msg_prefix.Length > 0 Then message.AppendLine(_msg_prefix)
        message.AppendLine(Me._ex.Message)
        message.AppendLine(msg.ToString)
        If _msg_postfix.Length > 0 Then message.AppendLine(_msg_postfix)
        Me._Message = message.ToString
    End Sub

    Public ReadOnly Property Message() As String
        Get
            Return Me._Message
        End Get
    End Property

    Public ReadOnly Property Source() As String
        Get
            Return Me._ex.Source
        End Get
    End Property

End Class
