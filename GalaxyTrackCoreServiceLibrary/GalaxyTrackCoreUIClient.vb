Imports System.ServiceModel
Imports RenleTro.Threading

''' <summary>
''' The UI side's proxy of IGalaxyTrackCoreUIService, for one call at a time.
''' </summary>
Public Class GalaxyTrackCoreUIClient
  Inherits DuplexClientBase(Of IGalaxyTrackCoreUIService)

  Public Sub New(CallbackInstance As InstanceContext, EndpointConfigurationName As String)
    MyBase.New(CallbackInstance, EndpointConfigurationName)
  End Sub

  Public Function GetStationList() As List(Of StationMaster)
    Return Channel.GetStationList()
  End Function

  Public Function InsertStationMaster(StnMaster As StationMaster) As Boolean
    Return Channel.InsertStation(StnMaster)
  End Function

  Public Function UpdateStationMaster(StnMaster As StationMaster) As Boolean
    Return Channel.UpdateStation(StnMaster)
  End Function

  Public Function DeleteStationMaster(LineNumber As String) As Boolean
    Return Channel.DeleteStation(LineNumber)
  End Function

  ''' <summary>
  ''' Mono never completes the close of a duplex channel, so the channel is ended with Abort; the
  ''' reply of the call has already arrived.
  ''' </summary>
  Public Shadows Sub Close()
    Abort()
  End Sub
End Class

''' <summary>
''' The UI side's callback object: relays the service's callbacks as the shared events of
''' GalaxyTrackCoreUIClientControl.
''' </summary>
<CallbackBehavior(UseSynchronizationContext:=False, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class GalaxyTrackCoreService
  Implements IGalaxyTrackCoreUIServiceEvents

  Public Sub GalaxyTrackStationChanged(EventType As StationEventType, StationDetails As StationInfo) Implements IGalaxyTrackCoreUIServiceEvents.GalaxyTrackStationChanged
    GalaxyTrackCoreUIClientControl.OnStationChanged(EventType, StationDetails)
  End Sub

  Public Sub GalaxyTrackCoreDatabaseStateChanged(State As DatabaseStatus) Implements IGalaxyTrackCoreUIServiceEvents.GalaxyTrackCoreDatabaseStateChanged
    GalaxyTrackCoreUIClientControl.OnDatabaseStateChanged(State)
  End Sub
End Class

''' <summary>
''' Keeps one subscribed duplex connection to the UI service at Address on its own thread: it
''' connects, raises ConnectionStatusChanged on connect and on loss, and retries until stopped.
''' </summary>
Public Class GalaxyTrackCoreUIClientControl
  Inherits ThreadManager

  Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, connected As Boolean)
  Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
  Public Shared Event StationChanged As StationChangedDelegate
  Public Shared Event DatabaseStateChanged As DatabaseStateChangedDelegate

  ''' <summary>How often the connection is checked, or a new one tried.</summary>
  Private Const CheckIntervalMS As Integer = 2000
  Private ReadOnly mAddress As String
  Private mFactory As DuplexChannelFactory(Of IGalaxyTrackCoreUIService)
  Private mChannel As IGalaxyTrackCoreUIService
  Private mConnected As Boolean

  Public Sub New(Address As String)
    mAddress = Address
  End Sub

  Public Overrides ReadOnly Property Name As String
    Get
      Return "GalaxyTrackCoreUIClient"
    End Get
  End Property

  Public Sub StartMonitor()
    Start()
  End Sub

  ''' <summary>Asks the service to reload its station list from the database.</summary>
  Public Sub Requery()
    mChannel.UpdateStationList()
  End Sub

  ''' <summary>An empty list while the service cannot be reached.</summary>
  Public Function GetAllStationsAsList() As List(Of StationInfo)
    Try
      Return mChannel.GetAllStations()
    Catch ex As Exception When TypeOf ex Is CommunicationException OrElse TypeOf ex Is NullReferenceException OrElse TypeOf ex Is TimeoutException
      Return New List(Of StationInfo)
    End Try
  End Function

  ''' <summary>Nothing while the service cannot be reached.</summary>
  Public Function GetAllDatabaseStatusAsList() As List(Of DatabaseStatus)
    Try
      Return mChannel.GetDatabaseStatus()
    Catch ex As Exception When TypeOf ex Is CommunicationException OrElse TypeOf ex Is NullReferenceException OrElse TypeOf ex Is TimeoutException
      Return Nothing
    End Try
  End Function

  Friend Shared Sub OnStationChanged(EventType As StationEventType, StnInfo As StationInfo)
    RaiseEvent StationChanged(EventType, StnInfo)
  End Sub

  Friend Shared Sub OnDatabaseStateChanged(State As DatabaseStatus)
    RaiseEvent DatabaseStateChanged(State)
  End Sub

  Protected Overrides Sub ThreadMain()
    Do
      Try
        If mChannel Is Nothing Then
          mFactory = New DuplexChannelFactory(Of IGalaxyTrackCoreUIService)(New InstanceContext(New GalaxyTrackCoreService()),
                                                                          New NetTcpBinding(SecurityMode.None), New EndpointAddress(mAddress))
          mChannel = mFactory.CreateChannel()
          mChannel.Subscribe()
          mConnected = True
          RaiseEvent ConnectionStatusChanged(Me, True)
        Else
          mChannel.GetVersion()
        End If
      Catch ex As Exception When TypeOf ex Is CommunicationException OrElse TypeOf ex Is TimeoutException OrElse TypeOf ex Is Net.Sockets.SocketException
        Dim wasConnected As Boolean = mConnected
        Disconnect()
        If wasConnected Then RaiseEvent ConnectionStatusChanged(Me, False)
      End Try
    Loop Until mExitThreadEvent.WaitOne(CheckIntervalMS)
    ' Unsubscribed, the service sends no more callbacks to a channel that is going away.
    If mConnected Then
      Try
        mChannel.Unsubscribe()
      Catch ex As Exception When TypeOf ex Is CommunicationException OrElse TypeOf ex Is TimeoutException
      End Try
    End If
    Disconnect()
  End Sub

  ''' <summary>Under Mono a duplex channel can only be ended with Abort.</summary>
  Private Sub Disconnect()
    If mChannel IsNot Nothing Then CType(mChannel, ICommunicationObject).Abort()
    If mFactory IsNot Nothing Then mFactory.Abort()
    mChannel = Nothing
    mFactory = Nothing
    mConnected = False
  End Sub
End Class
