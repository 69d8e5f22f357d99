Imports CoreService = GalaxyTrack_Core_Beldatra.GalaxyTrackCoreService
Imports GalaxyTrackCoreServiceLibrary

Public Class StationDatabaseTests
  <Fact>
  Public Sub EnsureDatabaseCreatesTheStationTableThatInsertAndLoadUse()
    TestData.ResetStationDatabase()
    Assert.True(IO.File.Exists(Holders.DatabaseHelper.GetSqlCeDatabasePath()))

    Assert.True(CoreService.InsertStation(New StationMaster With {.LineNumber = "7", .Name = "LINE7", .IPAddress = "10.0.0.7"}))
    Dim stations As List(Of StationMaster) = Nothing
    Assert.True(CoreService.LoadAllStations(stations))
    Dim station As StationMaster = Assert.Single(stations)
    Assert.Equal("LINE7", station.Name)
    Assert.Equal("10.0.0.7", station.IPAddress)
    Assert.Null(station.AuthToken)
  End Sub
End Class
