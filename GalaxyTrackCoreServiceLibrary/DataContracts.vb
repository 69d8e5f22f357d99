Imports System.Runtime.Serialization

''' <summary>
''' One row of the StationMaster table. A record that could not be read carries ErrCode/ErrMsg.
''' </summary>
<DataContract>
Public Class StationMaster
  ''' <summary>
  ''' Rows read by LoadAllStations fill LineNumber, Name, IPAddress, AuthToken and AuthTimestamp;
  ''' ErrCode and ErrMsg are not columns of that query.
  ''' </summary>
  <DataMember> Public Property LineNumber As String
  <DataMember> Public Property Name As String
  <DataMember> Public Property IPAddress As String
  <DataMember> Public Property AuthToken As String
  <DataMember> Public Property AuthTimestamp As Date
  ''' <summary>
  ''' Defaults to no error, so only the two-argument constructor produces a record that reports a
  ''' failure.
  ''' </summary>
  <DataMember> Public Property ErrCode As ErrorCode = ErrorCode.NoError
  <DataMember> Public Property ErrMsg As String = ""

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Builds an error-only record with every station field left empty, so a failure can travel where
  ''' a station record is expected.
  ''' </summary>
  Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
    Me.ErrCode = ErrCode
    Me.ErrMsg = ErrMsg
  End Sub

  ''' <summary>
  ''' Any code other than NoError counts as an error, whatever ErrMsg holds.
  ''' </summary>
  Public ReadOnly Property HasError As Boolean
    Get
      Return ErrCode <> ErrorCode.NoError
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' Gives the line number followed by the name and IP address in parentheses; String.Format
    ' prints a Nothing field as empty text.
    Return String.Format("{0} ({1}, {2})", LineNumber, Name, IPAddress)
  End Function
End Class

''' <summary>
''' The three flags a station reports about itself.
''' </summary>
<DataContract>
Public Class StationStatus
  <DataMember> Public Property IsOnLine As Boolean
  <DataMember> Public Property IsEnabled As Boolean
  <DataMember> Public Property IsRunning As Boolean

  ''' <summary>
  ''' Copies the values instead of replacing the object, so everything holding this instance, such
  ''' as a StationInfo's StnStatus, sees the new flags. A Source of Nothing throws.
  ''' </summary>
  Public Sub CopyFrom(Source As StationStatus)
    IsOnLine = Source.IsOnLine
    IsEnabled = Source.IsEnabled
    IsRunning = Source.IsRunning
  End Sub
End Class

''' <summary>
''' Compares a station's old and new status when it is built; the old status object may change
''' afterwards without changing the flags.
''' </summary>
Public Class StationStatusEvent
  Public ReadOnly StnMaster As StationMaster
  Public ReadOnly NewStatus As StationStatus
  Public ReadOnly IsOnLineChanged As Boolean
  Public ReadOnly IsEnabledChanged As Boolean
  Public ReadOnly IsRunningChanged As Boolean

  ''' <summary>
  ''' OldStatus is only compared, never kept. For example, old (online, enabled, not running)
  ''' against new (online, disabled, not running) sets only IsEnabledChanged.
  ''' </summary>
  Public Sub New(StnMaster As StationMaster, OldStatus As StationStatus, NewStatus As StationStatus)
    Me.StnMaster = StnMaster
    Me.NewStatus = NewStatus
    IsOnLineChanged = OldStatus.IsOnLine <> NewStatus.IsOnLine
    IsEnabledChanged = OldStatus.IsEnabled <> NewStatus.IsEnabled
    IsRunningChanged = OldStatus.IsRunning <> NewStatus.IsRunning
  End Sub

  ''' <summary>
  ''' False when all three flags are unchanged, which lets a caller skip raising anything.
  ''' </summary>
  Public ReadOnly Property IsEventRaised As Boolean
    Get
      Return IsOnLineChanged OrElse IsEnabledChanged OrElse IsRunningChanged
    End Get
  End Property
End Class

''' <summary>
''' A station as the service tracks it: its master record, its last reported status and when it was
''' last heard from. A connected station counts as online.
''' </summary>
<DataContract>
Public Class StationInfo
  <DataMember> Public Property StnMaster As StationMaster
  ''' <summary>
  ''' Starts as a fresh status with all three flags False.
  ''' </summary>
  <DataMember> Public Property StnStatus As New StationStatus
  ''' <summary>
  ''' Private fields marked DataMember still travel with the object, even though IsConnected and
  ''' LastTxTime are read-only and mLastMessage has no getter here.
  ''' </summary>
  <DataMember> Private mIsConnected As Boolean
  <DataMember> Private mLastTxTime As Date
  <DataMember> Private mLastMessage As String

  Public Sub New(StnMaster As StationMaster)
    Me.StnMaster = StnMaster
  End Sub

  Public ReadOnly Property LineNumber As String
    Get
      ' Throws if StnMaster is Nothing.
      Return StnMaster.LineNumber
    End Get
  End Property

  Public ReadOnly Property IsConnected As Boolean
    Get
      Return mIsConnected
    End Get
  End Property

  ''' <summary>Online, as the UI grid shows it.</summary>
  Public ReadOnly Property IsEnabled As Boolean
    Get
      Return StnStatus.IsOnLine
    End Get
  End Property

  Public ReadOnly Property LastTxTime As Date
    Get
      Return mLastTxTime
    End Get
  End Property

  ''' <summary>
  ''' Connecting both marks the station online and stamps the time it was last heard from.
  ''' </summary>
  Public Sub SetConnected()
    mIsConnected = True
    StnStatus.IsOnLine = True
    mLastTxTime = Date.Now
  End Sub

  Public Sub SetDisconnected()
    ' LastTxTime is left alone, so it keeps the time the station was last heard from before it
    ' went offline.
    mIsConnected = False
    StnStatus.IsOnLine = False
  End Sub

  ''' <summary>Records the last message from the station; hearing from it resets its idle time.</summary>
  Public Sub SetLastErrorMsg(Message As String)
    mLastMessage = Message
    mLastTxTime = Date.Now
  End Sub

  ''' <summary>The text of the Enabled column.</summary>
  Public Function GetValue() As String
    ' Reads the reported IsEnabled flag, not the IsOnLine flag that the IsEnabled property above
    ' returns.
    Return If(StnStatus.IsEnabled, "Enabled", "Disabled")
  End Function
End Class

<DataContract>
Public Class DatabaseStatus
  <DataMember> Public Property Database As String
  <DataMember> Public Property IsOpen As Boolean
  <DataMember> Public Property ErrMsg As String

  ''' <summary>
  ''' The only constructor, so every status is built with its database name, open flag and message.
  ''' </summary>
  Public Sub New(Database As String, IsOpen As Boolean, ErrMsg As String)
    Me.Database = Database
    Me.IsOpen = IsOpen
    Me.ErrMsg = ErrMsg
  End Sub
End Class

''' <summary>
''' A product label as spGetProductLabel returns it, and as a wrapper station logs it back.
''' </summary>
<DataContract>
Public Class ProductLabel
  ''' <summary>
  ''' Every field is text, including quantity and serial number, except MfgDate and ProductionDate,
  ''' which are dates.
  ''' </summary>
  <DataMember> Public Property MfgLine As String
  <DataMember> Public Property MfgDate As Date
  <DataMember> Public Property MfgTime As String
  <DataMember> Public Property ProductionDate As Date
  <DataMember> Public Property Plant As String
  <DataMember> Public Property Name As String
  <DataMember> Public Property Address As String
  <DataMember> Public Property Material As String
  <DataMember> Public Property Description As String
  <DataMember> Public Property Mdate As String
  <DataMember> Public Property Shift As String
  <DataMember> Public Property SerialNbr As String
  <DataMember> Public Property Qty As String
  <DataMember> Public Property Mline As String
  <DataMember> Public Property Stunit As String
  <DataMember> Public Property Spunit As String
  <DataMember> Public Property Units As String
  <DataMember> Public Property CustItem As String
  <DataMember> Public Property Lot As String
  <DataMember> Public Property Misc As String
  <DataMember> Public Property PO As String
  <DataMember> Public Property POrder As String
  <DataMember> Public Property ReturnCode As String
  <DataMember> Public Property TagID As String
  <DataMember> Public Property LabelText As String
End Class

<DataContract>
Public Class StationReply
  <DataMember> Public Property ErrCode As ErrorCode
  <DataMember> Public Property ErrMsg As String
  ''' <summary>
  ''' Neither constructor sets CurrentTime; it stays the default date unless the sender assigns it.
  ''' </summary>
  <DataMember> Public Property CurrentTime As Date

  Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
    Me.ErrCode = ErrCode
    Me.ErrMsg = ErrMsg
  End Sub

  ''' <summary>Passes on the error of a station record.</summary>
  Public Sub New(Stn As StationMaster)
    ' Mirrors the record's error, so a record without an error gives a NoError reply.
    Me.New(Stn.ErrCode, Stn.ErrMsg)
  End Sub
End Class

''' <summary>
''' Three ways to build it: from an error, from a station record's error, or as a success carrying
''' the station name and token.
''' </summary>
<DataContract>
Public Class StationLogOnReply
  Inherits StationReply
  <DataMember> Public Property StationName As String
  <DataMember> Public Property AuthToken As String

  Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
    MyBase.New(ErrCode, ErrMsg)
  End Sub

  Public Sub New(Stn As StationMaster)
    MyBase.New(Stn)
  End Sub

  ''' <summary>
  ''' Only this success form fills StationName and AuthToken.
  ''' </summary>
  Public Sub New(StationName As String, AuthToken As String)
    MyBase.New(ErrorCode.NoError, "")
    Me.StationName = StationName
    Me.AuthToken = AuthToken
  End Sub
End Class

<DataContract>
Public Class ProductLabelReply
  Inherits StationReply
  ''' <summary>
  ''' Not set by either constructor; the sender assigns it after a successful lookup.
  ''' </summary>
  <DataMember> Public Property LabelData As ProductLabel

  Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
    MyBase.New(ErrCode, ErrMsg)
  End Sub

  Public Sub New(Stn As StationMaster)
    MyBase.New(Stn)
  End Sub
End Class
