Imports log4net.Appender

Public Class CsvAppender
    Inherits RollingFileAppender

    Public Sub New()
    End Sub

    Protected Overrides Sub WriteHeader()
        ' The header is written only into an empty file, so appending to an existing log never
        ' repeats it. The lock taken to read the length is released again before that.
        Dim length As Long = MyBase.LockingModel.AcquireLock().Length
        MyBase.LockingModel.ReleaseLock()
        If length = 0L Then
            MyBase.WriteHeader()
        End If
    End Sub

End Class
