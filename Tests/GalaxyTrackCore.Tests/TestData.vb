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
End Module
