''' <summary>
''' Result codes carried by every reply of the station service.
''' </summary>
Public Enum ErrorCode As Integer
  NoError = 0
  UnknownError = 1
  StationMasterError = 2
  OpenClientDbError = 3
  DatabaseUpdateError = 4
End Enum

''' <summary>
''' What happened to a station, as raised by the service's StationManager and shown by the UI grid.
''' </summary>
Public Enum StationEventType As Integer
  Added = 0
  Updated = 1
  Removed = 2
  ''' <summary>The enabled or running flag changed.</summary>
  StatusUpdated = 3
  ''' <summary>The online flag changed.</summary>
  Online = 4
End Enum

''' <summary>
''' The names under which the service reports its two databases (DatabaseStatus.Database).
''' </summary>
Public NotInheritable Class DatabaseNames
  ''' <summary>The local station database (SQL Server Compact).</summary>
  Public Const CORE As String = "CreateDB"
  ''' <summary>The shop-floor tracking database (SQL Server).</summary>
  Public Const RECS As String = "TrackingData"
End Class

''' <summary>
''' The UI's names for the same two databases.
''' </summary>
Public NotInheritable Class DatabaseType
  Public Const GalaxyTrack As String = DatabaseNames.CORE
  Public Const Beldatra As String = DatabaseNames.RECS
End Class

Public Delegate Sub StationChangedDelegate(EventType As StationEventType, StnInfo As StationInfo)
Public Delegate Sub DatabaseStateChangedDelegate(DatabaseStatus As DatabaseStatus)

''' <summary>
''' Log texts for station status changes; {0} is the station name.
''' </summary>
Public NotInheritable Class StringTable
  Public Const StnEnterService As String = "Station {0} is online"
  Public Const StnLeaveService As String = "Station {0} is offline"
  Public Const StnEnabled As String = "Station {0} is enabled"
  Public Const StnDisabled As String = "Station {0} is disabled"
  Public Const StnStarted As String = "Station {0} started"
  Public Const StnStopped As String = "Station {0} stopped"
  Public Const StnNameChanged As String = "Station name changed to {0}"
End Class
