' Runs the system manager as a background thread: it hooks database connection notifications,
' calls the service's two connection checks, creates a station manager and loads its stations,
' then idles until shutdown is requested and tears down in reverse. The station manager and both
' database statuses are kept in shared fields, so the shared station and status methods serve
' callers on any thread or instance. Before the thread has built the station manager, those
' methods read straight from the database or report failure. Database connection changes and
' station changes are relayed outward as events. ShutdownManager relies on InitManager having run
' first, because it uses the station manager without a null check.
Imports GalaxyTrackCoreServiceLibrary
Imports NorthernApex.Logger
Imports NorthernApex.Threading
Imports NorthernApex.Utility

Namespace GalaxyTrack_Core_Beldatra
  Public Class SystemManager
    Inherits ThreadManager

#Region "Members"

    ''' <summary>
    ''' Timeout for each wait in the main loop; a timeout only starts another wait, so it sets how
    ''' often the thread wakes, not when it stops.
    ''' </summary>
    Protected Const WakeUpInterval_ms As Integer = 5000
    ''' <summary>
    ''' Shared so the shared station methods can reach it; it stays Nothing until InitManager runs.
    ''' </summary>
    Protected Shared mStnMgr As StationManager
    Private mReaderRunState As RunState = RunState.Startup
    Private mDIORunState As RunState = RunState.Startup
    Private mStateBox As RunStateBox = Nothing
    Private mStatusMessage As FormattedMessage = Nothing
    Private mEventQueue As BlockingQueue(Of SysEvent)
    ''' <summary>
    ''' Both statuses start as not open with "Not Connected" until a connection notification updates
    ''' them.
    ''' </summary>
    Private Shared mRecsStatus As DatabaseStatus = New DatabaseStatus(DatabaseNames.RECS, False,
                                                                    "Not Connected")
    Private Shared mCoreStatus As DatabaseStatus = New DatabaseStatus(DatabaseNames.CORE, False,
                                                                    "Not Connected")

#End Region

#Region "RunState Property"

    ''' <summary>
    ''' Event used to signal that the RunState has changed.
    ''' </summary>
    Public Event StateChanged As StateChangedDelegate

    ''' <summary>
    ''' Event used to signal that the Database Status has changed.
    ''' </summary>
    Public Shared Event DatabaseConnectionStateChanged As DatabaseStateChangedDelegate

    Public Shared Event StationChanged As StationChangedDelegate

    Public Overrides ReadOnly Property Name As String
      Get
        Return "System"
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Main thread loop.
    ''' </summary>
    Protected Overrides Sub ThreadMain()
      InitManager()
      Dim EventHandle(0 To 0) As System.Threading.WaitHandle
      ' Only one handle is waited on, so WaitAny returns 0 only when ShutdownRequest is signalled
      ' and returns WaitTimeout otherwise.
      EventHandle(0) = ShutdownRequest

      ' Each timeout (every 5000 ms) re-enters the wait; the loop exits only when shutdown is
      ' signalled.
      While System.Threading.WaitHandle.WaitAny(EventHandle, WakeUpInterval_ms) <> 0
      End While

      ShutdownManager()
    End Sub

    Protected Sub InitManager()
      Logger.WriteLog(LogLevel.Debug, "Initializing System Manager...")
      ' Set initial conditions.
      AddHandler GalaxyTrackCoreService.DBConnectionStateChange, AddressOf OnDatabaseConnectionStateChanged

      ' The handler is attached before these checks, so any connection state change they report is
      ' recorded and forwarded.
      GalaxyTrackCoreService.CanOpenSqlCeConnection()
      GalaxyTrackCoreService.CanOpenSqlConnection()
      mStnMgr = New StationManager()
      ' Subscribe before DBInit and UpdateStationList so station changes raised during the initial load
      ' reach listeners.
      AddHandler mStnMgr.StationChanged, AddressOf mStnMgr_StationChanged
      mStnMgr.DBInit()
      mStnMgr.UpdateStationList()

    End Sub


    ''' <summary>
    ''' Copies the reported state into the matching shared status; a database other than RECS or
    ''' CORE is not stored but is still forwarded to listeners.
    ''' </summary>
    Private Sub OnDatabaseConnectionStateChanged(DatabaseStatus As DatabaseStatus)
      Select Case DatabaseStatus.Database
        Case DatabaseNames.RECS
          SetProperty(mRecsStatus, DatabaseStatus.IsOpen, DatabaseStatus.ErrMsg)
        Case DatabaseNames.CORE
          SetProperty(mCoreStatus, DatabaseStatus.IsOpen, DatabaseStatus.ErrMsg)
      End Select

      RaiseEvent DatabaseConnectionStateChanged(DatabaseStatus)
    End Sub

    Private Shared Sub SetProperty(Status As DatabaseStatus, IsOpen As Boolean, ErrMsg As String)
      Status.IsOpen = IsOpen
      Status.ErrMsg = ErrMsg
    End Sub

#Region "Station Methods"

    ''' <summary>
    ''' If the thread has not yet created the station manager, it reads the stations from the
    ''' database directly.
    ''' </summary>
    Public Shared Function GetAllStations() As List(Of StationInfo)
      If mStnMgr IsNot Nothing Then
        Return mStnMgr.GetStationList
      Else
        Return StationManager.GetAllStationsFromDb
      End If
    End Function

    ''' <summary>
    ''' Returns False and does nothing when no station manager exists yet, for example before the
    ''' thread has started.
    ''' </summary>
    Public Shared Function UpdateStationList() As Boolean
      If mStnMgr IsNot Nothing Then
        mStnMgr.UpdateStationList()
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Forwards the station manager's change to the shared StationChanged event so listeners need
    ''' no reference to the station manager.
    ''' </summary>
    Public Sub mStnMgr_StationChanged(EventType As StationEventType, StnInfo As StationInfo)
      RaiseEvent StationChanged(EventType, StnInfo)
    End Sub

#End Region

    ''' <summary>
    ''' Builds a new two-item list on each call, with RECS first and CORE second.
    ''' </summary>
    Public Shared Function GetDatabaseStatus() As List(Of DatabaseStatus)
      Return New List(Of DatabaseStatus)(New DatabaseStatus() {mRecsStatus, mCoreStatus})
    End Function

    ''' <summary>
    ''' Unhooks the connection handler first so no status updates arrive during teardown. It then
    ''' shuts down RFID before unloading the station info.
    ''' </summary>
    Protected Sub ShutdownManager()
      Logger.WriteLog(LogLevel.Debug, "Shutting down System Manager...")
      RemoveHandler GalaxyTrackCoreService.DBConnectionStateChange, AddressOf OnDatabaseConnectionStateChanged

      ' Destroy the station manager.
      mStnMgr.ShutdownRfid()
      mStnMgr.UnloadStationInfo(True)
    End Sub

    Private NotInheritable Class RunStateBox
      Private mState As RunState

      Public Sub New(State As RunState)
        mState = State
      End Sub

      Public ReadOnly Property State As RunState
        Get
          Return mState
        End Get
      End Property

      Public Overrides Function ToString() As String
        Return mState.ToString()
      End Function
    End Class

    Private NotInheritable Class FormattedMessage
      Private mMessage As String

      ''' <summary>
      ''' Formats once at construction; String.Format throws a FormatException if Text refers to
      ''' more arguments than Args supplies.
      ''' </summary>
      Public Sub New(Text As String, ParamArray Args() As Object)
        mMessage = String.Format(Text, Args)
      End Sub

      Public ReadOnly Property Message As String
        Get
          Return mMessage
        End Get
      End Property

      Public Overrides Function ToString() As String
        Return mMessage
      End Function
    End Class

    Protected Class SysEvent
      Private mEventCode As SysEventCode
      Private mData As Object

      Public Sub New(EventCode As SysEventCode, Data As Object)
        mEventCode = EventCode
        mData = Data
      End Sub

      Public ReadOnly Property EventCode As SysEventCode
        Get
          Return mEventCode
        End Get
      End Property

      Public ReadOnly Property Data As Object
        Get
          Return mData
        End Get
      End Property

      ''' <summary>
      ''' With data present, the data is appended directly after the code with no separator, e.g.
      ''' "StationLogOn" followed by the data's text.
      ''' </summary>
      Public Overrides Function ToString() As String
        If mData Is Nothing Then
          Return mEventCode.ToString()
        Else
          Return mEventCode.ToString() & mData
        End If
      End Function
    End Class

    ''' <summary>
    ''' The values are fixed explicitly from Startup = 0 to Stopped = 4, so code that stores or
    ''' compares the numbers stays consistent.
    ''' </summary>
    Public Enum RunState As Integer
      Startup = 0
      Idle = 1
      Running = 2
      Faulted = 3
      Stopped = 4
    End Enum

    ''' <summary>
    ''' Signature of StateChanged: the manager raising it, then the state before and after the
    ''' change.
    ''' </summary>
    Public Delegate Sub StateChangedDelegate(SysMgr As SystemManager, OldState As RunState, NewState As RunState)

    ''' <summary>
    ''' The codes are numbered explicitly and in sequence, from Initialize = 0 through ResetFault =
    ''' 20.
    ''' </summary>
    Protected Enum SysEventCode As Integer
      Initialize = 0
      ReInitialize = 1
      ReaderStartupTimerExpired = 2
      StationLogOn = 3
      StationLogOff = 4
      StartLoad = 5
      StopLoad = 6
      ItemScanned = 7
      TagObserved = 8
      SensorChange = 9
      AntennaAlert = 10
      StopSystem = 11
      StationManagerInitialized = 12
      RFIDStatusChanged = 13
      RFIDConnectionChanged = 14
      DigitalIOConnectionChanged = 15
      HostStatusChanged = 16
      HostIPAddressChanged = 17
      NetworkSettingsChanged = 18
      ReaderSettingsChanged = 19
      ResetFault = 20
    End Enum

  End Class
End Namespace
