' Splash form kept repainted during startup work. AddAction runs an action at once and then
' repaints. A timer started in the constructor repaints on every tick until Closing stops it and
' cancels and disposes bw.
Imports System.ComponentModel

Public Class SplashScreen
    Private _queue As New Queue(Of ISplashAction)
    Public Sub New()
        InitializeComponent()

        Timer1.Enabled = True
        Timer1.Start()
    End Sub

    Public Sub AddAction(ByVal action As ISplashAction)
        action.Execute()
        Me.Refresh()
        ' DoEvents processes pending window messages, so the repaint shows even while the caller
        ' keeps the UI thread busy.
        Application.DoEvents()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub SplashScreen_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            Timer1.Stop()
            bw.CancelAsync()
            bw.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LblTimer_Click(sender As Object, e As EventArgs) Handles LblTimer.Click

    End Sub
End Class
