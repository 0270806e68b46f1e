Imports ConnectorsSettings.Connectors
Imports ConnectorsSources.Connectors

''' <summary>
''' The template that the program was started with, read from the settings file, and the data
''' source that its provider settings name.
''' </summary>
Public Class DataSourceFacade

    Public Sub New(settingsFilePath As String, templateKey As String)
        Template = CType(New ConnectorSettings(settingsFilePath).Templates(templateKey), ConnectorSettingsTemplate)
    End Sub

    Public ReadOnly Property Template As ConnectorSettingsTemplate

    Public Function GetDataSource() As IConnectionSource
        Dim ps As ProviderSettings = Template.ProviderSettings
        Dim manager As New ConnectionSourceManager(ps.provider_name, ps.user, ps.pass, ps.host, ps.db_path, ps.db_name, ps.table_name, ps.header)
        Return manager.CreateConnectionSource()
    End Function
End Class
