' Defines the application's settings, their built-in defaults and where they are stored. The
' constructor fills every property from the constants. Initialize, called from App, then loads
' values through the provider from OnCreateDefaultProvider. That provider targets a file in the
' per-user folder resolved by DatabaseHelper, which later reads these properties back through
' App.Configuration to build connection strings.
Imports Holders
Imports Westwind.Utilities.Configuration

Namespace GalaxyTrack_Core_Beldatra
''' <summary>
''' Settings are saved as GalaxyTrackCore.json in the per-user data folder, with SQLBeldatraPassword
''' stored encrypted.
''' </summary>
Public Class AppConfig
  Inherits AppConfiguration

  ''' <summary>
  ''' Names the settings file and, in App.vb, the corrupt-file backup.
  ''' </summary>
  Friend Const AppName As String = "GalaxyTrackCore"
  ''' <summary>
  ''' Relative to LocalApplicationData; GetDataFolder joins the two, and both the settings file and
  ''' the SQL CE database sit in this folder.
  ''' </summary>
  Friend Const DataFolderName As String = "RenleTro\GalaxyTrack Core - Beldatra"

  Private Const DefaultVerboseLogging As Boolean = False
  Private Const DefaultServiceProcedures As String = "spUpdate_SO_SalesOrderHeader,spUpdate_SO_SalesOrderDetails"
  Private Const DefaultSqlCeFile As String = "GalaxyTrack.sdf"
  Private Const DefaultBeldatraDataSource As String = "shopfloordb.example"
  Private Const DefaultBeldatraInitialCatalog As String = "SHOPFLRDB"
  Private Const DefaultBeldatraIntegratedSecurity As Boolean = False
  Private Const DefaultBeldatraUser As String = "ShopfloorUser"
  Private Const DefaultBeldatraPassword As String = "<db-password>"

  Public Property VerboseLoggingEnabled As Boolean
  Public Property SQLDataSource As String

  Public Property SQLBeldatraDataSource As String

  Public Property SQLBeldatraInitialCatalog As String

  Public Property SQLBeldatraIntegratedSecurity As Boolean

  Public Property SQLBeldatraUser As String

  Public Property SQLBeldatraPassword As String


  ''' <summary>
  ''' Defaults are set at construction, so every new instance already holds usable values, including
  ''' the one App builds after a failed load.
  ''' </summary>
  Public Sub New()
    SetDefaults()
  End Sub

  Public Sub SetDefaults()
    SQLDataSource = DefaultSqlCeFile
    SQLBeldatraDataSource = DefaultBeldatraDataSource
    SQLBeldatraInitialCatalog = DefaultBeldatraInitialCatalog
    SQLBeldatraIntegratedSecurity = DefaultBeldatraIntegratedSecurity
    SQLBeldatraUser = DefaultBeldatraUser
    SQLBeldatraPassword = DefaultBeldatraPassword
    VerboseLoggingEnabled = DefaultVerboseLogging
  End Sub



  ''' <summary>
  ''' The folder must exist before the provider writes, e.g.
  ''' LocalApplicationData\RenleTro\GalaxyTrack Core - Beldatra\GalaxyTrackCore.json.
  ''' </summary>
  Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As IConfigurationProvider
    ' GetDataFolder caches its result, so these repeated calls all return the same path.
    If Not IO.Directory.Exists(GetDataFolder()) Then
      IO.Directory.CreateDirectory(GetDataFolder())
    End If

    Dim provider = New ConfigurationFileConfigurationProvider(Of AppConfig)()
    provider.ConfigurationSection = sectionName
    With provider
      .ConfigurationFile = IO.Path.Combine(GetDataFolder(), $"{AppName}.json")
      ' With this key, the provider encrypts the listed property when it saves and decrypts it
      ' when it loads; the other properties are stored unencrypted.
      .EncryptionKey = "<encryption-key>"
      .PropertiesToEncrypt = "SQLBeldatraPassword"
    End With

    Return provider
  End Function


End Class
End Namespace
