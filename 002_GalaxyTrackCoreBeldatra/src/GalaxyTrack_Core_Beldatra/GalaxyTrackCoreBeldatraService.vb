Imports System.ServiceModel
Imports System.ServiceProcess
Imports NorthernApex.Logger

Namespace GalaxyTrack_Core_Beldatra
''' <summary>
''' The Windows service "GalaxyTrack Core - Beldatra": creates the station database when missing,
''' runs the SystemManager thread and hosts the station and UI services (endpoints in app.config).
''' </summary>
Public Class GalaxyTrackCoreBeldatraService
  Inherits ServiceBase

  Private mSystemManager As SystemManager
  Private mStationHost As ServiceHost
  Private mUIHost As ServiceHost

  Public Sub New()
    ServiceName = "GalaxyTrack Core - Beldatra"
  End Sub

  Public Shared Sub Main()
    ServiceBase.Run(New GalaxyTrackCoreBeldatraService())
  End Sub

  Protected Overrides Sub OnStart(args() As String)
    Logger.WriteLog(LogLevel.Information, "{0} starting, version {1}", ServiceName, My.Application.Info.Version)
    GalaxyTrackCoreService.EnsureDatabase()
    mSystemManager = New SystemManager()
    mSystemManager.Start()
    mStationHost = New ServiceHost(GetType(GalaxyTrackCoreService))
    mStationHost.Open()
    mUIHost = New ServiceHost(GetType(GalaxyTrackCoreUIService))
    mUIHost.Open()
  End Sub

  Protected Overrides Sub OnStop()
    mUIHost.Abort()
    mStationHost.Close()
    SystemManager.StopThreads(5000, {mSystemManager})
    Logger.WriteLog(LogLevel.Information, "{0} stopped", ServiceName)
  End Sub
End Class
End Namespace
