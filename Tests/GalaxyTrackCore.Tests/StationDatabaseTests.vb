' Checks that a station inserted through the service's shared routines comes back with its fields
' and no AuthToken. It runs in the "Running service" collection, so it uses the database the
' fixture rebuilt.
Imports GalaxyTrackCoreServiceLibrary
Imports CoreService = GalaxyTrack_Core_Beldatra.GalaxyTrackCoreService

<Collection("Running service")>
Public Class StationDatabaseTests
  <Fact>
  Public Sub TheStationDatabaseThatEnsureDatabaseCreatedKeepsInsertedStations()
    Assert.True(IO.File.Exists(Holders.DatabaseHelper.GetSqlCeDatabasePath()))
    Assert.True(CoreService.InsertStation(New StationMaster With {.LineNumber = "7", .Name = "LINE7", .IPAddress = "10.0.0.7"}))
    Try
      Dim stations As List(Of StationMaster) = Nothing
      Assert.True(CoreService.LoadAllStations(stations))
      ' Single throws when there is no station "7" or more than one, so the insert must have added
      ' exactly one row.
      Dim station As StationMaster = stations.Single(Function(stn) stn.LineNumber = "7")
      Assert.Equal("LINE7", station.Name)
      Assert.Equal("10.0.0.7", station.IPAddress)
      Assert.Null(station.AuthToken)
    Finally
      ' Deleted in Finally so that station "7" does not stay in the shared database, which the
      ' fixture seeded with only stations 1 and 2.
      CoreService.DeleteStation("7")
    End Try
  End Sub
End Class
