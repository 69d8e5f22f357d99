Imports System.IO
Imports System.ServiceModel
Imports GalaxyTrackCoreServiceLibrary

''' <summary>
''' The service started as a user starts it, under mono-service, each time in a new data folder
''' (jobs S1, S10).
''' </summary>
Public Class ServiceProcessTests
  Private ReadOnly mDataHome As String = Path.Combine(Path.GetTempPath(), "gt-service-" & Guid.NewGuid().ToString("N"))
  Private ReadOnly mLockFile As String = mDataHome & ".lock"

  Private ReadOnly Property DataFolder As String
    Get
      Return Path.Combine(mDataHome, "RenleTro", "GalaxyTrack Core - Beldatra")
    End Get
  End Property

  Private ReadOnly Property LogText As String
    Get
      Return File.ReadAllText(Path.Combine(mDataHome, "Logs", "GalaxyTrackCoreBeldatra.log"))
    End Get
  End Property

  Private Sub StartService()
    Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalaxyTrackCoreBeldatra.exe")
    Dim info As New ProcessStartInfo("bash", String.Format("-c ""mono-service -l:{0} {1} > {2}.out 2>&1""", mLockFile, exe, mDataHome)) With {.UseShellExecute = False}
    info.EnvironmentVariables("XDG_DATA_HOME") = mDataHome
    info.EnvironmentVariables("MONO_IOMAP") = "all"
    Process.Start(info).WaitForExit()
    ' Started once OnStart has opened the station endpoint.
    TestData.WaitFor(Function()
                       Try
                         Return RunningService.StationClient().StationLogOn("1") IsNot Nothing
                       Catch ex As Exception
                         Return False
                       End Try
                     End Function)
  End Sub

  Private Sub StopService()
    Process.Start("kill", File.ReadAllText(mLockFile).Trim()).WaitForExit()
    TestData.WaitFor(Function() Not File.Exists(mLockFile), 30000)
  End Sub

  <Fact>
  Public Sub StartsOnAnEmptyDataFolderServesBothEndpointsAndStops()
    StartService()
    Try
      Assert.Equal("Station not found", RunningService.StationClient().StationLogOn("1").ErrMsg)
      Dim ui As IGalaxyTrackCoreUIService = DuplexChannelFactory(Of IGalaxyTrackCoreUIService).CreateChannel(New InstanceContext(New GalaxyTrackCoreService()), New NetTcpBinding(SecurityMode.None), New EndpointAddress("net.tcp://127.0.0.1:14220/GalaxyTrackCoreUIService"))
      Assert.Empty(ui.GetStationList())
      ' Once the station manager runs (the shop-floor database is first given its 30 s), the first
      ' station is tracked as soon as the list is refreshed.
      TestData.WaitFor(Function() LogText.Contains("Initializing {0}"), 45000)
      Assert.True(ui.InsertStation(New StationMaster With {.LineNumber = "1", .Name = "LINE1", .IPAddress = "10.0.0.1"}))
      ui.UpdateStationList()
      TestData.WaitFor(Function() ui.GetAllStations().Count = 1)
      CType(ui, ICommunicationObject).Abort()
      Dim settings As String = File.ReadAllText(Path.Combine(DataFolder, "GalaxyTrackCore.json"))
      Assert.Contains("key=""SQLBeldatraPassword""", settings)
      Assert.DoesNotContain("<db-password>", settings.Replace("&lt;", "<").Replace("&gt;", ">"))
      Assert.Contains("GalaxyTrack Core - Beldatra starting", LogText)
    Finally
      StopService()
    End Try
    Assert.Contains("GalaxyTrack Core - Beldatra stopped", LogText)
    ' The station manager saw the stop and closed its stations itself.
    Assert.Contains("Closing LINE1", LogText)
  End Sub
End Class
