Imports System.Reflection
Imports System.ServiceModel
Imports GalaxyTrackCoreServiceLibrary
Imports Beldatra = GalaxyTrack_Core_Beldatra

''' <summary>
''' The service started in this process through its own OnStart, with stations 1 and 2 in its
''' database and the shop-floor stand-in running, and the mono-service lock file naming this
''' process so the UI's ServiceMonitor sees it running. Shared by every test of the "Running service" collection.
''' </summary>
Public Class RunningService
  Implements IDisposable

  Friend Const LockFile As String = "/tmp/GalaxyTrackCore-Beldatra.lock"
  Friend Const StationServiceAddress As String = "http://127.0.0.1:14221/GalaxyTrackCoreService"
  Friend Shared ReadOnly ShopFloorDatabaseFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "gt-shopfloor-" & Guid.NewGuid().ToString("N") & ".db")
  Private ReadOnly mService As New TestableService()
  Private ReadOnly mShopFloor As Process

  Public Sub New()
    ' The shop-floor SQL Server stand-in on a free port, named in the service's settings.
    Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    probe.Start()
    Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
    probe.Stop()
    mShopFloor = Process.Start(New ProcessStartInfo("mono", String.Format("ShopFloorSqlServer.exe {0} {1}", port, ShopFloorDatabaseFile)) With {
      .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
    mShopFloor.StandardOutput.ReadLine()
    Beldatra.App.Configuration.SQLBeldatraDataSource = "127.0.0.1," & port
    ' The stations are written past the service's own routines, which would record the database as
    ' open before the service starts watching it.
    TestData.ResetStationDatabase()
    Using conn As New SqlServerCe.SqlCeConnection(Holders.DatabaseHelper.GetSqlCeConnectionString())
      conn.Open()
      Using cmd As New SqlServerCe.SqlCeCommand("INSERT INTO StationMaster (LineNumber, Name, IPAddress) VALUES ('1', 'LINE1', '10.0.0.1'), ('2', 'LINE2', '10.0.0.2')", conn)
        cmd.ExecuteNonQuery()
      End Using
    End Using
    ' Started on a thread of its own, as the service control manager starts it: hosts opened on
    ' a test's thread would run every call through that thread's synchronization context.
    Dim starter As New Threading.Thread(AddressOf mService.StartService)
    starter.Start()
    starter.Join()
    IO.File.WriteAllText(LockFile, Process.GetCurrentProcess().Id.ToString())
    TestData.WaitFor(Function() StationManager IsNot Nothing AndAlso StationManager.IsInitialized)
  End Sub

  ''' <summary>The running StationManager that SystemManager created.</summary>
  Friend Shared ReadOnly Property StationManager As Beldatra.StationManager
    Get
      Return CType(GetType(Beldatra.SystemManager).GetField("mStnMgr", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Beldatra.StationManager)
    End Get
  End Property

  Friend Shared Function StationClient() As IGalaxyTrackCoreService
    Return New ChannelFactory(Of IGalaxyTrackCoreService)(New BasicHttpBinding(), StationServiceAddress).CreateChannel()
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    IO.File.Delete(LockFile)
    mShopFloor.Kill()
    ' Mono's WCF leaves a completed TransactionScope on the thread that closes a host, which SQLite
    ' then trips over: stop on a thread of its own.
    Dim stopper As New Threading.Thread(AddressOf mService.StopService)
    stopper.Start()
    stopper.Join()
  End Sub

  Private Class TestableService
    Inherits Beldatra.GalaxyTrackCoreBeldatraService

    Public Sub StartService()
      OnStart(Nothing)
    End Sub

    Public Sub StopService()
      OnStop()
    End Sub
  End Class
End Class

<CollectionDefinition("Running service")>
Public Class RunningServiceCollection
  Implements ICollectionFixture(Of RunningService)
End Class
