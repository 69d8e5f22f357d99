' Builds the settings folder path under the machine-wide common application data folder.
Imports GalaxyTrack_Core_UI

Namespace EmbeddedAssemblies
Friend Module AppDataPaths
    ''' <summary>Gets the application data folder</summary>
    Friend Function GetAppDataFolder() As String
        ' The Static local keeps the path, so it is only computed on the first call.
        Static folder As String = Nothing
        If folder Is Nothing Then
            folder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            folder = IO.Path.Combine(folder, AppConfig.SettingsFolder)
        End If
        Return folder
    End Function

End Module
End Namespace
