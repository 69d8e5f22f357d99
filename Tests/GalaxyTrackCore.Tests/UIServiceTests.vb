Imports System.ServiceModel
Imports GalaxyTrackCoreServiceLibrary

''' <summary>
''' The UI service (job S9), reached through the UI side's clients from GalaxyTrackCoreServiceLibrary.
''' </summary>
<Collection("Running service")>
Public Class UIServiceTests
  Private Const UIServiceAddress As String = "net.tcp://127.0.0.1:14220/GalaxyTrackCoreUIService"

  <Fact>
  Public Sub ASubscriberReceivesStationAndDatabaseCallbacks()
    Dim events As New Concurrent.ConcurrentQueue(Of String)
    ' Each station callback becomes "kind line enabled" text, for example "Updated 2 True", so the
    ' order of events can be checked as a list of strings.
    Dim onStation As StationChangedDelegate = Sub(kind, info) events.Enqueue(String.Format("{0} {1} {2}", kind, info.LineNumber, info.IsEnabled))
    Dim onDatabase As DatabaseStateChangedDelegate = Sub(state) events.Enqueue(state.Database)
    Dim client As New GalaxyTrackCoreUIClientControl(UIServiceAddress)
    Dim connected As Boolean
    AddHandler client.ConnectionStatusChanged, Sub(sender, isConnected) connected = isConnected
    ' StationChanged and DatabaseStateChanged are Shared events, so these handlers stay attached
    ' across tests until the Finally block removes them.
    AddHandler GalaxyTrackCoreUIClientControl.StationChanged, onStation
    AddHandler GalaxyTrackCoreUIClientControl.DatabaseStateChanged, onDatabase
    Try
      client.StartMonitor()
      TestData.WaitFor(Function() connected)
      Assert.Equal(2, client.GetAllStationsAsList().Count)
      ' The database states must arrive in this order, RECS before CORE.
      Assert.Equal({DatabaseNames.RECS, DatabaseNames.CORE}, client.GetAllDatabaseStatusAsList().Select(Function(state) state.Database))

      Dim station As IGalaxyTrackCoreService = RunningService.StationClient()
      Dim token As String = station.StationLogOn("2").AuthToken
      station.SetStationStatus(token, New StationStatus With {.IsRunning = True})
      station.StationLogOff(token)
      TestData.WaitFor(Function() events.Contains("Updated 2 False"))
      ' Only events ending in "2 True" or "2 False" are compared, so callbacks for other stations
      ' and database states do not affect the order checked.
      Assert.Equal({"Updated 2 True", "StatusUpdated 2 True", "Updated 2 False"}, events.Where(Function(text) text.EndsWith("2 True") OrElse text.EndsWith("2 False")))

      ' A closed station database reaches the subscriber as a state change.
      GalaxyTrack_Core_Beldatra.GalaxyTrackCoreService.TryOpenConnection(New SqlServerCe.SqlCeConnection("Data Source=/nonexistent/GalaxyTrack.sdf"))
      GalaxyTrack_Core_Beldatra.GalaxyTrackCoreService.CanOpenSqlCeConnection()
      ' The count includes every CORE callback in the queue, including any that arrived before
      ' these two calls.
      TestData.WaitFor(Function() events.Where(Function(text) text = DatabaseNames.CORE).Count() = 2)
    Finally
      RemoveHandler GalaxyTrackCoreUIClientControl.StationChanged, onStation
      RemoveHandler GalaxyTrackCoreUIClientControl.DatabaseStateChanged, onDatabase
      ' The Shared handlers are removed before the client's thread is stopped, with 1000 ms
      ' allowed for it to end.
      GalaxyTrackCoreUIClientControl.StopThreads(1000, {client})
    End Try
  End Sub

  <Fact>
  Public Sub AClientKeepsTryingWhereNothingListens()
    Dim reports As New Concurrent.ConcurrentQueue(Of Boolean)
    ' Nothing listens on port 14299 when the monitor starts, so each attempt to connect fails.
    Dim client As New GalaxyTrackCoreUIClientControl("net.tcp://127.0.0.1:14299/GalaxyTrackCoreUIService")
    AddHandler client.ConnectionStatusChanged, Sub(sender, isConnected) reports.Enqueue(isConnected)
    Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 14299)
    Try
      client.StartMonitor()
      Threading.Thread.Sleep(5000)
      ' Five seconds of failed attempts raise no ConnectionStatusChanged at all, neither True nor
      ' False.
      Assert.Empty(reports)
      ' Its thread still runs: a port that opens later is tried at one of the next intervals.
      listener.Start()
      Dim accepted As Threading.Tasks.Task(Of Net.Sockets.TcpClient) = listener.AcceptTcpClientAsync()
      ' A connection accepted within 5 seconds of opening the port shows that the client's thread
      ' kept retrying after its failures.
      Assert.True(accepted.Wait(5000))
      accepted.Result.Close()
    Finally
      listener.Stop()
      GalaxyTrackCoreUIClientControl.StopThreads(1000, {client})
    End Try
  End Sub

  <Fact>
  Public Sub StationListCallsInsertUpdateAndDeleteStations()
    ' The InstanceContext provides the callback object a duplex channel needs, and the endpoint
    ' settings come from configuration by that name.
    Dim client As New GalaxyTrackCoreUIClient(New InstanceContext(New GalaxyTrackCoreService()), "NetTcpBinding_IGalaxyTrackCoreUIService")
    Try
      Assert.True(client.InsertStationMaster(New StationMaster With {.LineNumber = "5", .Name = "LINE5", .IPAddress = "10.0.0.5"}))
      ' A second insert with an existing line number returns False, and the row stays as first
      ' inserted until the update below.
      Assert.False(client.InsertStationMaster(New StationMaster With {.LineNumber = "5", .Name = "AGAIN", .IPAddress = "10.0.0.6"}))
      Assert.True(client.UpdateStationMaster(New StationMaster With {.LineNumber = "5", .Name = "RENAMED", .IPAddress = "10.0.0.55"}))
      Dim stored As StationMaster = client.GetStationList().Single(Function(stn) stn.LineNumber = "5")
      Assert.Equal("RENAMED", stored.Name)
      Assert.Equal("10.0.0.55", stored.IPAddress)
      Assert.True(client.DeleteStationMaster("5"))
      ' Deleting a line number that is no longer stored returns False.
      Assert.False(client.DeleteStationMaster("5"))
      Assert.DoesNotContain(client.GetStationList(), Function(stn) stn.LineNumber = "5")
    Finally
      client.Close()
    End Try
  End Sub
End Class
