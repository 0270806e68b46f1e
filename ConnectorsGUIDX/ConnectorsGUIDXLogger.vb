' Supplies the base LoggerRoot with the logger name "ConnectorsGUI", its configuration file and
' one placeholder replacement that maps $(UDP_PORT) to 9302.
Imports System.IO
Imports SolmeNo

Public Class ConnectorsGUIDXLogger
    Inherits LoggerRoot
    Const _Name As String = "ConnectorsGUI"


    Public Sub New()
        MyBase.New(_Name)
    End Sub

    Protected Overrides Function ConfigurePath() As FileInfo
        ' The path is built from the application's install folder, not the current directory, so
        ' it is Log\ConnectorsGUIDX.Logger.config beside the executable.
        Return New System.IO.FileInfo(Path.Combine(My.Application.Info.DirectoryPath, "Log", "ConnectorsGUIDX.Logger.config"))
    End Function

    Private Shared Function GetReplacements() As Tuple(Of String, String)()
        Return {New Tuple(Of String, String)("$(UDP_PORT)", "9302")}
    End Function

    Protected Overrides Function ConfigureReplacements() As Tuple(Of String, String)()
        Return GetReplacements()
    End Function

End Class
