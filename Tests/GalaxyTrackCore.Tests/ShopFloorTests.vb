Imports Mono.Data.Sqlite
Imports GalaxyTrackCoreServiceLibrary
Imports Beldatra = GalaxyTrack_Core_Beldatra

''' <summary>
''' The station calls that reach the shop-floor database (jobs S5-S7), answered by the stand-in
''' that RunningService started.
''' </summary>
<Collection("Running service")>
Public Class ShopFloorTests
  Implements IDisposable

  ''' <summary>
  ''' Each test instance logs station 2 on and uses its token for every call, and Dispose logs it
  ''' off again. StationServiceTests shows a second logon is refused until logoff.
  ''' </summary>
  Private ReadOnly mStation As IGalaxyTrackCoreService = RunningService.StationClient()
  Private ReadOnly mToken As String = mStation.StationLogOn("2").AuthToken

  Public Sub Dispose() Implements IDisposable.Dispose
    mStation.StationLogOff(mToken)
  End Sub

  Private Shared Function ShopFloorRows(Sql As String) As List(Of Object())
    Dim rows As New List(Of Object())
    Using conn As New SqliteConnection("Data Source=" & RunningService.ShopFloorDatabaseFile)
      conn.Open()
      Using rdr As SqliteDataReader = New SqliteCommand(Sql, conn).ExecuteReader()
        While rdr.Read()
          Dim row(rdr.FieldCount - 1) As Object
          rdr.GetValues(row)
          rows.Add(row)
        End While
      End Using
    End Using
    Return rows
  End Function

  <Fact>
  Public Sub GetProducLabelAnswersTheLabelOfTheWindowThatHoldsTheTime()
    Dim reply As ProductLabelReply = mStation.GetProducLabel(mToken, "2", Date.Today.AddHours(7.5))
    Assert.Equal(ErrorCode.NoError, reply.ErrCode)
    Assert.Equal("PLANT-A", reply.LabelData.Plant)
    Assert.Equal("Muesli 750 g", reply.LabelData.Description)
    Assert.Equal("12", reply.LabelData.Spunit)
    Assert.Equal("07:30:00", reply.LabelData.MfgTime)
    Assert.Equal("0", reply.LabelData.ReturnCode)
    Dim serial As Long = CLng(reply.LabelData.SerialNbr)
    Assert.Equal(10, reply.LabelData.SerialNbr.Length)
    Assert.Equal((serial + 1).ToString("0000000000"), mStation.GetProducLabel(mToken, "2", Date.Today.AddHours(8)).LabelData.SerialNbr)

    ' At 19:00 no window holds the time. The call still succeeds, but ReturnCode is "1" and the
    ' label fields are empty.
    Dim outside As ProductLabelReply = mStation.GetProducLabel(mToken, "2", Date.Today.AddHours(19))
    Assert.Equal(ErrorCode.NoError, outside.ErrCode)
    Assert.Equal("1", outside.LabelData.ReturnCode)
    Assert.Equal("", outside.LabelData.Plant)
    Assert.Equal("Invalid authentication token", mStation.GetProducLabel("no-such-token", "2", Date.Now).ErrMsg)
  End Sub

  <Fact>
  Public Sub ScannerObservationsAreLoggedWithTheTagSent()
    Dim tag As String = "TAG-" & Guid.NewGuid().ToString("N")
    Assert.Equal(ErrorCode.NoError, mStation.LogScannerObservation(mToken, tag).ErrCode)
    ' A GUID makes the tag unique across runs, so exactly one row proves a single insert with this
    ' tag.
    Assert.Single(ShopFloorRows(String.Format("SELECT * FROM ScannerObservation WHERE TagID = '{0}'", tag)))
  End Sub

  <Fact>
  Public Sub WrapperObservationsAreLoggedWithTheLabelSent()
    Dim label As New ProductLabel With {.TagID = "WRAP-" & Guid.NewGuid().ToString("N"), .LabelText = "label", .MfgDate = Date.Today, .ProductionDate = Date.Today,
      .Plant = "PLANT-A", .Name = "Beldatra Foods", .Address = "1 Mill Road", .MfgLine = "2", .Material = "MAT-200", .Description = "Muesli 750 g",
      .Qty = "12", .CustItem = "CUST-200", .Lot = "LOT-A2", .Shift = "A", .Units = "1", .Misc = "", .POrder = "ORD-6000", .PO = "PO-2000"}
    Assert.Equal(ErrorCode.NoError, mStation.LogWrapperObservation(mToken, label).ErrCode)
    ' Only some columns are read back. Qty is stored as Quantity, CustItem as CustomerItem, and
    ' the other label fields are not checked.
    Dim row As Object() = Assert.Single(ShopFloorRows(String.Format("SELECT MfgLine, Material, Quantity, CustomerItem, POrder FROM WrapperObservation WHERE TagID = '{0}'", label.TagID)))
    Assert.Equal(New Object() {"2", "MAT-200", "12", "CUST-200", "ORD-6000"}, row)
  End Sub

  <Fact>
  Public Sub ARefusedLoginClosesTheTrackingDatabaseUntilItOpensAgain()
    ' The password is restored in Finally. The next observation must then succeed, and the first
    ' database status entry must read open again without any other call.
    Dim password As String = Beldatra.App.Configuration.SQLBeldatraPassword
    Beldatra.App.Configuration.SQLBeldatraPassword = "wrong"
    Try
      Assert.Equal("Error opening database", mStation.LogScannerObservation(mToken, "TAG-REFUSED").ErrMsg)
      Assert.False(Beldatra.SystemManager.GetDatabaseStatus()(0).IsOpen)
    Finally
      Beldatra.App.Configuration.SQLBeldatraPassword = password
    End Try
    Assert.Equal(ErrorCode.NoError, mStation.LogScannerObservation(mToken, "TAG-ACCEPTED").ErrCode)
    Assert.True(Beldatra.SystemManager.GetDatabaseStatus()(0).IsOpen)
  End Sub
End Class
