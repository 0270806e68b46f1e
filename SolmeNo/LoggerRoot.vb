' Base for the top logger. The first instance builds the log4net configuration from ConfigurePath
' or a given file plus ConfigureReplacements, and creates a shared LogWrapper. Every later
' instance only reuses that wrapper, so its own path and replacements go unused.
Imports System.IO
Imports log4net
Imports log4net.Config
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Xml


Public MustInherit Class LoggerRoot
    Inherits Logger

    Private configRaw As String

    Private Shared rootLogImpl As LogWrapper = Nothing

    Protected Sub New(ByVal name As String)
        Me.Name = name
        ' ConfigurePath and ConfigureReplacements run during base construction, before the derived
        ' constructor body.
        ConfigureLog(Me.ConfigurePath())
    End Sub

    Protected Sub New(name As String, logfilepath As FileInfo)
        Me.Name = name
        ConfigureLog(logfilepath)
    End Sub

    Private Sub ConfigureLog(path As FileInfo)
        If rootLogImpl Is Nothing Then

            Me.configRaw = LogConfiguration.BuildConfig(path, Me.ConfigureReplacements())

            rootLogImpl = New LogWrapper(Me.Name, LogConfiguration.GetDefaultFields())

            MyBase.Log4NetLogger = rootLogImpl
        Else
            MyBase.Log4NetLogger = rootLogImpl
        End If
    End Sub

    ''' <summary>
    ''' Returns the full path!
    ''' </summary>
    Protected MustOverride Function ConfigurePath() As FileInfo

    Protected MustOverride Function ConfigureReplacements() As Tuple(Of String, String)()

    Protected Sub SaveRawConfig()
        ' Writes only if the file is absent, and the Config folder must already exist.
        Dim outputFile = Path.Combine(My.Application.Info.DirectoryPath, "Config", String.Format("Config_{0}.xml", Me.Name))
        If Not File.Exists(outputFile) Then
            File.WriteAllText(outputFile, Me.configRaw)
        End If
    End Sub
End Class
