Imports CoreService = GalaxyTrack_Core_Beldatra.GalaxyTrackCoreService

''' <summary>
''' The tests share one process, so one data folder (XDG_DATA_HOME, set by the test command).
''' </summary>
Friend Module TestData
  ''' <summary>Deletes the station database and lets the service's EnsureDatabase make it anew.</summary>
  Friend Sub ResetStationDatabase()
    IO.File.Delete(Holders.DatabaseHelper.GetSqlCeDatabasePath())
    Assert.True(CoreService.EnsureDatabase())
  End Sub

  ''' <summary>Waits up to TimeoutMS for Condition, letting forms handle their messages meanwhile.</summary>
  Friend Sub WaitFor(Condition As Func(Of Boolean), Optional TimeoutMS As Integer = 20000)
    Dim watch As Stopwatch = Stopwatch.StartNew()
    Do Until Condition()
      If watch.ElapsedMilliseconds > TimeoutMS Then Throw New TimeoutException("Condition not met in time")
      Application.DoEvents()
      Threading.Thread.Sleep(50)
    Loop
  End Sub
End Module
