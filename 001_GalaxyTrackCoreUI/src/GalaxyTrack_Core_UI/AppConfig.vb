Imports System.Drawing
Imports System.Windows.Forms
Imports Westwind.Utilities.Configuration
Imports EmbeddedAssemblies

Namespace GalaxyTrack_Core_UI
''' <summary>
''' Holds the user-interface preferences and stores them in an XML file under the shared
''' application-data folder.
''' </summary>
Public Class AppConfig
    Inherits AppConfiguration

    ''' <summary>
    ''' Default filename used by the configuration
    ''' if not overridden
    ''' </summary>
    Friend Const ApplicationName As String = "GalaxyTrackCoreUI"

    ''' <summary>
    ''' The folder used as application data folder
    ''' </summary>
    Friend Const SettingsFolder As String = "Northern Apex\GalaxyTrack Core - Beldatra"

    Public Sub New()
        ' A new instance starts from the defaults, including the one built after a damaged file is
        ' moved aside.
        SetDefaults()
    End Sub

    ''' <summary>
    ''' Sets the default values of the properties
    ''' </summary>
    Public Sub SetDefaults()
        StationViewOrder = DefaultStationViewOrder
        Bounds = DefaultBounds
        WindowState = DefaultWindowState
        KeepWindowOnTop = DefaultKeepOnTop
        MinimizeToSysTray = DefaultMinimizeToSysTray
        BaseEndpointName = DefaultBaseEndpointName
    End Sub

    ''' <remarks>
    ''' Order of the StationListView
    ''' </remarks>
    Public Property StationViewOrder As String

    Private Const DefaultStationViewOrder As String = ""

    ''' <summary>The Size and position of the application</summary>
    Public Property Bounds As Rectangle

    ''' <summary>
    ''' Rectangle is a structure and can't be a Const, so a ReadOnly field holds it instead.
    ''' </summary>
    Private ReadOnly DefaultBounds As Rectangle = Rectangle.Empty

    ''' <summary>The window state of the application</summary>
    Public Property WindowState As FormWindowState

    Private Const DefaultWindowState As FormWindowState = FormWindowState.Normal

    ''' <remarks>True = Yes, False = No</remarks>
    Public Property KeepWindowOnTop As Boolean

    Private Const DefaultKeepOnTop As Boolean = False

    ''' <remarks>True = Yes, False = No</remarks>
    Public Property MinimizeToSysTray As Boolean

    Private Const DefaultMinimizeToSysTray As Boolean = False

#Region "Advanced Configuration"

    Private Const DefaultBaseEndpointName As String = "NetTcpBinding_IGalaxyTrackCoreUIService"

    Private Const DefaultServerAddress As String = "127.0.0.1"

    Private Const DefaultServerPort As Integer = 14220

    Private Const DefaultServerName As String = ""

    Public Property BaseEndpointName As String

    ''' <summary>
    ''' The UI service's address on the host named by the defaults above; a function, not a
    ''' property, so that it is not stored in the settings file.
    ''' </summary>
    Public Function ServiceAddress() As String
        Return String.Format("net.tcp://{0}:{1}/GalaxyTrackCoreUIService{2}", DefaultServerAddress, DefaultServerPort, DefaultServerName)
    End Function

#End Region

    ''' <summary>
    ''' Important: 
    ''' If you want a configuration file SEPARATE to the app
    ''' you have to specify the location here or else Application
    ''' settings will be used instead.
    ''' </summary>
    Protected Overrides Function OnCreateDefaultProvider(ByVal sectionName As String, ByVal configData As Object) As IConfigurationProvider
        ' The folder must exist before the provider can write the settings file into it.
        If Not IO.Directory.Exists(AppDataPaths.GetAppDataFolder()) Then
            IO.Directory.CreateDirectory(AppDataPaths.GetAppDataFolder())
        End If

        ' *** Assign a new Configuration Provider
        Dim provider = New ConfigurationFileConfigurationProvider(Of AppConfig)() With {
            .ConfigurationSection = sectionName,
            .ConfigurationFile = IO.Path.Combine(AppDataPaths.GetAppDataFolder(), ApplicationName & ".xml"),
            .EncryptionKey = "ENCRYPTION_KEY_PLACEHOLDER"
}
        ' The file name always comes from ApplicationName, while sectionName only sets the
        ' provider's AppName.
        Return provider
    End Function

End Class
End Namespace
