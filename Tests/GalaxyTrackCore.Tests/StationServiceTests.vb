Imports System.Reflection
Imports GalaxyTrackCoreServiceLibrary
Imports CoreService = GalaxyTrack_Core_Beldatra.GalaxyTrackCoreService

''' <summary>
''' The station service's calls (jobs S2-S4, S8), made over its HTTP endpoint to the service that
''' RunningService started.
''' </summary>
<Collection("Running service")>
Public Class StationServiceTests
  ''' <summary>
  ''' A new HTTP client to the running service for each test instance.
  ''' </summary>
  Private ReadOnly mStation As IGalaxyTrackCoreService = RunningService.StationClient()

  ''' <summary>
  ''' The stored row, read from the database, is compared with the StationManager's in-memory entry
  ''' read by TrackedStation. Both views must agree after each call.
  ''' </summary>
  Private Shared Function StoredStation(LineNumber As String) As StationMaster
    Dim stations As List(Of StationMaster) = Nothing
    CoreService.LoadAllStations(stations)
    Return stations.Single(Function(stn) stn.LineNumber = LineNumber)
  End Function

  Private Shared Function TrackedStation(LineNumber As String) As StationInfo
    Return RunningService.StationManager.GetStationList().Single(Function(info) info.LineNumber = LineNumber)
  End Function

  <Fact>
  Public Sub LogOnGivesATokenOnceAndRefusesUnknownStations()
    ' Logged off in Finally so other tests can log station 1 on again.
    Dim reply As StationLogOnReply = mStation.StationLogOn("1")
    Try
      Assert.Equal(ErrorCode.NoError, reply.ErrCode)
      Assert.Equal("LINE1", reply.StationName)
      Assert.Equal(reply.AuthToken, StoredStation("1").AuthToken)
      Assert.True(TrackedStation("1").IsConnected)

      ' A second logon while the first is active is refused with StationMasterError and no token.
      Dim again As StationLogOnReply = mStation.StationLogOn("1")
      Assert.Equal(ErrorCode.StationMasterError, again.ErrCode)
      Assert.Equal("Station is already logged on", again.ErrMsg)
      Assert.Null(again.AuthToken)
      Assert.Equal("Station not found", mStation.StationLogOn("9").ErrMsg)
    Finally
      mStation.StationLogOff(reply.AuthToken)
    End Try
  End Sub

  <Fact>
  Public Sub LogOffClearsTheTokenAndDisconnectsTheStation()
    Dim token As String = mStation.StationLogOn("1").AuthToken
    mStation.StationLogOff(token)

    Assert.Null(StoredStation("1").AuthToken)
    Assert.False(TrackedStation("1").IsConnected)
    ' After logoff the old token is refused, while a fresh logon still succeeds.
    Assert.Equal("Invalid authentication token", mStation.SetStationStatus(token, New StationStatus).ErrMsg)
    Dim relogon As StationLogOnReply = mStation.StationLogOn("1")
    Assert.Equal(ErrorCode.NoError, relogon.ErrCode)
    mStation.StationLogOff(relogon.AuthToken)
  End Sub

  <Fact>
  Public Sub SetStationStatusNeedsAValidTokenAndUpdatesTheTrackedStation()
    Dim token As String = mStation.StationLogOn("1").AuthToken
    Try
      ' A valid token updates the tracked station, which is also shown as online.
      Dim reply As StationReply = mStation.SetStationStatus(token, New StationStatus With {.IsEnabled = True, .IsRunning = True})
      Assert.Equal(ErrorCode.NoError, reply.ErrCode)
      Dim status As StationStatus = TrackedStation("1").StnStatus
      Assert.True(status.IsEnabled AndAlso status.IsRunning AndAlso status.IsOnLine)

      Dim refused As StationReply = mStation.SetStationStatus("no-such-token", New StationStatus)
      Assert.Equal(ErrorCode.StationMasterError, refused.ErrCode)
      Assert.Equal("Invalid authentication token", refused.ErrMsg)
    Finally
      mStation.StationLogOff(token)
    End Try
  End Sub

  <Fact>
  Public Sub AnIdleStationLosesItsTokenAndGoesOffline()
    Dim token As String = mStation.StationLogOn("1").AuthToken
    Dim info As StationInfo = TrackedStation("1")
    Assert.True(info.IsEnabled)
    ' Silent for 46 s, then the check that the manager's idle timer triggers.
    GetType(StationInfo).GetField("mLastTxTime", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(info, Date.Now.AddSeconds(-46))
    GetType(GalaxyTrack_Core_Beldatra.StationManager).GetMethod("CheckForIdleStations", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(RunningService.StationManager, Nothing)

    Assert.Null(StoredStation("1").AuthToken)
    Assert.False(TrackedStation("1").IsEnabled)
    Assert.Equal("Invalid authentication token", mStation.SetStationStatus(token, New StationStatus).ErrMsg)
    ' Logs station 1 on again and straight off, so no token is left in place for later tests.
    mStation.StationLogOff(mStation.StationLogOn("1").AuthToken)
  End Sub
End Class
