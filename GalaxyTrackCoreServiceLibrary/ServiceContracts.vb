Imports System.ServiceModel

''' <summary>
''' The station-facing service: log-on with a line number, then calls with the token it returned.
''' </summary>
<ServiceContract>
Public Interface IGalaxyTrackCoreService
  ''' <summary>
  ''' The only call without a token; the other station calls take the AuthToken from its reply.
  ''' </summary>
  <OperationContract> Function StationLogOn(LineNumber As String) As StationLogOnReply
  <OperationContract> Sub StationLogOff(AuthToken As String)
  ''' <summary>
  ''' Takes both the token and a line number, plus the manufacturing date the label is for.
  ''' </summary>
  <OperationContract> Function GetProducLabel(AuthToken As String, LineNumber As String, MfgDate As Date) As ProductLabelReply
  <OperationContract> Function LogScannerObservation(AuthToken As String, TagID As String) As StationReply
  <OperationContract> Function LogWrapperObservation(AuthToken As String, LabelData As ProductLabel) As StationReply
  <OperationContract> Function SetStationStatus(AuthToken As String, Status As StationStatus) As StationReply
End Interface

''' <summary>
''' The UI-facing duplex service; subscribers get IGalaxyTrackCoreUIServiceEvents callbacks.
''' </summary>
<ServiceContract(CallbackContract:=GetType(IGalaxyTrackCoreUIServiceEvents))>
Public Interface IGalaxyTrackCoreUIService
  ''' <summary>
  ''' The UI client calls Subscribe once per new channel and Unsubscribe before aborting it, so
  ''' callbacks stop before the channel goes away.
  ''' </summary>
  <OperationContract> Sub Subscribe()
  <OperationContract> Sub Unsubscribe()
  <OperationContract> Sub UpdateStationList()
  <OperationContract> Function GetAllStations() As List(Of StationInfo)
  <OperationContract> Function GetDatabaseStatus() As List(Of DatabaseStatus)
  ''' <summary>
  ''' GalaxyTrackCoreUIClientControl calls this every two seconds on an open channel as its liveness
  ''' check.
  ''' </summary>
  <OperationContract> Function GetVersion() As String
  <OperationContract> Function GetStationList() As List(Of StationMaster)
  <OperationContract> Function UpdateStation(StnMaster As StationMaster) As Boolean
  <OperationContract> Function InsertStation(StnMaster As StationMaster) As Boolean
  <OperationContract> Function DeleteStation(LineNumber As String) As Boolean
End Interface

''' <summary>
''' The callbacks are one-way, so the service does not wait for the UI to handle them.
''' </summary>
Public Interface IGalaxyTrackCoreUIServiceEvents
  <OperationContract(IsOneWay:=True)> Sub GalaxyTrackStationChanged(EventType As StationEventType, StationDetails As StationInfo)
  <OperationContract(IsOneWay:=True)> Sub GalaxyTrackCoreDatabaseStateChanged(State As DatabaseStatus)
End Interface
