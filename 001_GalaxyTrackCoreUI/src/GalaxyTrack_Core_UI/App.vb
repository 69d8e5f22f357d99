Imports NorthernApex.Logging.LoggingControler
Imports System.IO
Imports Westwind.Utilities.Configuration

Namespace GalaxyTrack_Core_UI
Public Class App

    ''' <summary>
    ''' Configuration Application Settings
    ''' </summary>
    Public Shared Configuration As AppConfig = New AppConfig()


    ''' <summary>
    ''' Runs once, before the first use of App, so Configuration is loaded before any caller reads
    ''' it.
    ''' </summary>
    Shared Sub New()
        ' Safely try to load up the configuration
        ' settings.
        Try
            ' must explicitly load the configuration
            ' Or first reference will fail
            Configuration.Initialize()
        Catch ex As Exception

            ' *** Move the unreadable configuration file aside
            Dim configFile As String = CType(Configuration.Provider, ConfigurationFileConfigurationProvider(Of AppConfig)).ConfigurationFile
            Dim configFolder As String = Path.GetDirectoryName(configFile)
            Dim backupFile As String = Path.Combine(configFolder, String.Format("BACKUP_FILE_FORMAT", "BACKUP_FILE_PREFIX", DateTime.Now.ToString("TIMESTAMP_FORMAT")))
            ' File.Move throws if a file with the backup name already exists.
            File.Move(configFile, backupFile)

            ' Load configuration again
            Configuration = New AppConfig()
            ' This second load is outside the Try, so an exception here escapes the type
            ' initializer.
            Configuration.Initialize()

            Log(NorthernApex.Logger.LogLevel.Error, "Failed to save configuration", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the settings file again, so changes written since the start are in force.
    ''' </summary>
    Public Shared Sub LoadConfiguration()
        Configuration.Read()
    End Sub

    ''' <summary>
    ''' The settings hold no log level, so the given one is used.
    ''' </summary>
    Public Shared Function GetLogLevel(ByVal DefaultLevel As RenleTro.Logger.LogLevel) As RenleTro.Logger.LogLevel
        Return DefaultLevel
    End Function
End Class
End Namespace
