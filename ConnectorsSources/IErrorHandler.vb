' Defines one way to report a message with its source, plus two reporters: one appends a line of
' timestamp, message and source, separated by asterisks, to a file, and the other shows an error
' dialog captioned with the source.
Imports System.Windows.Forms

Public Interface IErrorHandler

    Sub ReportMessage(ByVal Msg As String, ByVal src As String)
End Interface


Public Class ErrHandlerLogFile : Implements IErrorHandler

    Private _file As IO.FileInfo

    Public Sub New(ByVal file As IO.FileInfo)
        _file = file
    End Sub

    Public Sub ReportMessage(ByVal Msg As String, ByVal src As String) Implements IErrorHandler.ReportMessage
        Try
            ' Write errors are swallowed, so logging never interrupts the caller.
            IO.File.AppendAllText(_file.FullName, Now.ToString & " * " & Msg & " * " & src & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub
End Class

Public Class ErrHandlerMsgBox : Implements IErrorHandler

    Public Sub ReportMessage(ByVal Msg As String, ByVal src As String) Implements IErrorHandler.ReportMessage
        MessageBox.Show(Msg, src, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class
