' Loads the shared settings once, on first use of App; a settings file that fails to load is set
' aside and replaced by defaults.
Imports RenleTro
Imports Westwind.Utilities.Configuration

Namespace GalaxyTrack_Core_Beldatra
Public Class App
  Public Shared Configuration As AppConfig


  Shared Sub New()
    Configuration = New AppConfig()

    Try
      Configuration.Initialize()
    Catch ex As Exception
      Dim fname As String = CType(Configuration.Provider, ConfigurationFileConfigurationProvider(Of AppConfig)).ConfigurationFile
      Dim folder As String = IO.Path.GetDirectoryName(fname)
      ' The backup sits beside the settings file as
      ' GalaxyTrackCore_corrupt_yyyyMMdd_HHmmss.config, so the retry does not read the bad file.
      Dim backupFile As String = IO.Path.Combine(folder, String.Format("{0}_corrupt_{1}.config", AppConfig.AppName, DateTime.Now.ToString("yyyyMMdd_HHmmss")))
      IO.File.Move(fname, backupFile)

      Configuration = New AppConfig()
      Configuration.Initialize()

      Logger.Log(Logger.LogLevel.Error, "Attempting to recreate corrupted config", ex)
      Logger.Flush()
    End Try
  End Sub


End Class
End Namespace
