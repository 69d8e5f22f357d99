Imports GalaxyTrackCoreServiceLibrary
Imports NorthernApex
Imports NorthernApex.Logger
Imports System.Data.SqlServerCe
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Data.SqlClient
Imports Holders

Namespace GalaxyTrack_Core_Beldatra
    Partial Public Class GalaxyTrackCoreService
        Implements IGalaxyTrackCoreService

#Region "Structures"

#End Region

#Region "Events"

        ''' <summary>
        ''' Serves station clients through a service contract: a station logs on with its line
        ''' number and gets a GUID token, and each later call in the contract passes that token
        ''' back. The token lives in the StationMaster table of a local SQL Server Compact database.
        ''' Each call opens its own compact connection, finds the station by token, and disposes
        ''' that connection before doing any tracking work. Tracking work (product labels, scanner
        ''' and wrapper observations) runs through stored procedures on a separate SQL Server
        ''' connection. The helpers catch and log exceptions and report failure as error codes in
        ''' the reply, and shared events let the host follow logons, transactions and status
        ''' changes.
        ''' </summary>
        Public Delegate Sub ClientConnectionChangeDelegate(ByVal StnMaster As StationMaster, ByVal IsLoggedOn As Boolean)
        Public Delegate Sub ClientStatusUpdatedDelegate(ByVal StnMaster As StationMaster, ByVal StnStatus As StationStatus)
        Public Delegate Sub ClientTransactionReceivedDelegate(ByVal StnMaster As StationMaster, ByVal TransactionType As String)

        ''' <summary>
        ''' These events are Shared, so a host subscribes once and is notified from every call,
        ''' whichever service instance handles it; with no subscriber, RaiseEvent does nothing.
        ''' </summary>
        Public Shared Event ClientStatusUpdate As ClientStatusUpdatedDelegate
        Public Shared Event ClientTransactionReceived As ClientTransactionReceivedDelegate
        Public Shared Event ClientConnectionChanged As ClientConnectionChangeDelegate
        Public Shared Event DBConnectionStateChange As DatabaseStateChangedDelegate

#End Region

#Region "Constants"

        ''' <summary>
        ''' Schema for the table read and updated below. LineNumber is the primary key, so each
        ''' UPDATE keyed on it can touch at most one row. AuthToken holds the 36-character GUID text
        ''' issued at logon, and a non-empty value marks the station as logged on. IPAddress fits a
        ''' dotted IPv4 address of up to 15 characters.
        ''' </summary>
        Private Const CreateStationMasterSql As String =
   "CREATE TABLE StationMaster ( [LineNumber] nvarchar(10) NOT NULL, [Name] nvarchar(20) NULL, [IPAddress] nvarchar(15) NULL, [AuthToken] nvarchar(50) NULL, [AuthTimestamp] datetime NULL, " &
   "CONSTRAINT [PK_StationMaster] PRIMARY KEY ([LineNumber]) )"

#End Region

#Region "Declarations"

        Private Shared DBStatusDB As New DatabaseStatus(DatabaseNames.CORE, False, "")
        Private Shared DBStatusTrkData As New DatabaseStatus(DatabaseNames.RECS, False, "")


#End Region

        ''' <summary>
        ''' Logs a station on by line number. The steps are: read its row, reject it if it is
        ''' missing or already holds a token, then issue a new GUID token and store it with the
        ''' client address and the current time. The reply carries the station name and token on
        ''' success, or an error code otherwise.
        ''' </summary>
        Public Function StationLogOn(ByVal LineNumber As String) As StationLogOnReply Implements IGalaxyTrackCoreService.StationLogOn
            Dim Timer As Stopwatch = Stopwatch.StartNew()
            Dim ClientIPAddress As String = GetClientIPAddress()
            ' This default stands only if no later branch replaces it.
            Dim Reply As New StationLogOnReply(ErrorCode.UnknownError, "Unknown procedure error")
            Dim Stn As StationMaster = Nothing
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Stn = StationRead(conn, LineNumber)
                    ' HasError covers three cases: the station was not found, it is already logged
                    ' on, or StationRead hit an exception and returned its UnknownError
                    ' placeholder.
                    If Stn.HasError Then
                        Reply = New StationLogOnReply(Stn)
                    Else
                        ' The token goes into the reply first and is then copied onto the record,
                        ' so the client and the table hold the same string.
                        Reply = New StationLogOnReply(Stn.Name, Guid.NewGuid().ToString())
                        Stn.AuthTimestamp = Date.Now
                        Stn.IPAddress = ClientIPAddress
                        Stn.AuthToken = Reply.AuthToken
                        ' If the update fails, the reply becomes an error and the client never
                        ' sees the token, even though the record object was already changed in
                        ' memory.
                        If Not StationWrite(conn, Stn) Then
                            Reply = New StationLogOnReply(ErrorCode.StationMasterError, "Error Updating Station Master record")
                        End If
                    End If
                    ' The connected flag comes from the record's error state, not from the reply.
                    ' For example, an unknown line number raises the event with IsLoggedOn False,
                    ' while a failed StationWrite leaves Stn without an error and raises it with
                    ' True.
                    RaiseEvent ClientConnectionChanged(Stn, Stn.HasError = False)
                Else
                    Reply = New StationLogOnReply(ErrorCode.OpenClientDbError, "Error opening database")
                End If 'If TryOpenConnection(conn)
            End Using 'Using ....
            Timer.Stop()
            ' Only this method logs its elapsed time. The other methods stop their timers without
            ' logging them.
            NA_Logger.Log(LogLevel.Fine, "StationLogOn({0}, {1}) [{2}ms]", ClientIPAddress, LineNumber, Timer.ElapsedMilliseconds.ToString())
            Return Reply
        End Function

        ''' <summary>
        ''' Logs a station off by clearing its token. It returns nothing, so an invalid token, a
        ''' station error or a failed database open ends the call silently.
        ''' </summary>
        Public Sub StationLogOff(ByVal AuthToken As String) Implements IGalaxyTrackCoreService.StationLogOff
            Dim ClientIPAddress As String = GetClientIPAddress()
            Dim Stn As StationMaster = Nothing
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Stn = StationAuthenticate(conn, AuthToken)
                    If Stn Is Nothing Then
                        Exit Sub
                    End If
                    ' An unknown token yields a station with HasError set, so no row is changed
                    ' and no event is raised.
                    If Stn.HasError Then
                        Exit Sub
                    End If
                    ' A failed update is logged as critical, but the call carries on. The row may
                    ' then still hold the token, so that token would still authenticate.
                    If Not StationInvalidateAuthToken(conn, Stn) Then
                        NA_Logger.Log(LogLevel.Critical, "StationLogOff: Failed to invalidate AuthToken for station {0}", Stn.ToString())
                    End If
                    ' Raised even when the invalidation failed, so the host sees the station as
                    ' disconnected whatever the database now holds.
                    RaiseEvent ClientConnectionChanged(Stn, False)
                End If 'If TryOpenConnection(conn)
            End Using 'Using ....
        End Sub


        ''' <summary>
        ''' Checks the token, then asks the tracking database for the label data of one line at one
        ''' manufacturing date and time. The compact connection is disposed before the SQL Server
        ''' connection opens, so the two are never open at once.
        ''' </summary>
        Public Function GetProducLabel(ByVal AuthToken As String, ByVal LineNumber As String, ByVal MfgDate As Date) As ProductLabelReply Implements IGalaxyTrackCoreService.GetProducLabel
            Dim Timer As Stopwatch = Stopwatch.StartNew()
            Dim ClientIPAddress As String = GetClientIPAddress()
            Dim Reply As New ProductLabelReply(ErrorCode.UnknownError, "Unknown procedure error")
            Dim Stn As StationMaster = Nothing
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Stn = StationAuthenticate(conn, AuthToken)
                Else
                    Reply = New ProductLabelReply(ErrorCode.OpenClientDbError, "Error opening database")
                End If 'If TryOpenConnection(conn)
            End Using 'Using ....
            ' Stn is still Nothing only when the compact database failed to open, and in that case
            ' the reply already holds OpenClientDbError.
            If Not Stn Is Nothing Then
                If Stn.HasError Then
                    Reply = New ProductLabelReply(Stn)
                Else
                    RaiseEvent ClientTransactionReceived(Stn, "Get Product Label")
                    ' The reply is reset to NoError so that a successful read returns clean.
                    ' Either failure branch below replaces it with a new error reply.
                    Reply = New ProductLabelReply(ErrorCode.NoError, "")
                    Dim Label As ProductLabel = Nothing

                    Using sqlDb As SqlConnection = New SqlConnection(DatabaseHelper.GetSqlConnectionString())
                        Dim ErrMsg As String = ""
                        If TryOpenConnection(sqlDb, ErrMsg) Then
                            ' Label is ByRef and is set only on success. The helper returns True
                            ' whenever the procedure ran without an exception, even if its return
                            ' code is non-zero.
                            If ProductLabelRead(sqlDb, LineNumber, MfgDate, Label) Then
                                Reply.LabelData = Label
                            Else
                                Reply = New ProductLabelReply(ErrorCode.DatabaseUpdateError, "Error reading product label")
                            End If
                        Else
                            Reply = New ProductLabelReply(ErrorCode.OpenClientDbError, "Error opening database")
                        End If
                    End Using
                End If
            End If
            Timer.Stop()
            ' CurrentTime is stamped on every path, error replies included, so a client can read
            ' the server clock from any reply.
            Reply.CurrentTime = Date.Now
            Return Reply
        End Function


        ''' <summary>
        ''' Checks the token, then records a scanned tag through a stored procedure on the tracking
        ''' database. It follows the same two-connection order as GetProducLabel.
        ''' </summary>
        Public Function LogScannerObservation(ByVal AuthToken As String, ByVal TagID As String) _
          As StationReply Implements IGalaxyTrackCoreService.LogScannerObservation
            Dim Timer As Stopwatch = Stopwatch.StartNew()
            Dim ClientIPAddress As String = GetClientIPAddress()
            Dim Reply As New StationReply(ErrorCode.UnknownError, "Unknown procedure error")
            Dim Stn As StationMaster = Nothing
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Stn = StationAuthenticate(conn, AuthToken)
                Else
                    Reply = New StationReply(ErrorCode.OpenClientDbError, "Error opening database")
                End If 'If TryOpenConnection(conn)
            End Using 'Using ...

            If Not Stn Is Nothing Then
                If Stn.HasError Then
                    Reply = New StationReply(Stn)
                Else
                    RaiseEvent ClientTransactionReceived(Stn, "Log Scanner Observation")
                    Using sqlDb As SqlConnection = New SqlConnection(DatabaseHelper.GetSqlConnectionString())
                        Dim ErrMsg As String = ""
                        If TryOpenConnection(sqlDb, ErrMsg) Then
                            ' Despite its name, ScannerBarcodeRead writes an observation. It
                            ' returns True only when the procedure's return value is 0.
                            If ScannerBarcodeRead(sqlDb, TagID) Then
                                ' Here the existing reply is changed in place instead of replaced,
                                ' because it still holds the UnknownError defaults from its
                                ' construction.
                                Reply.ErrCode = ErrorCode.NoError
                                Reply.ErrMsg = ""
                            Else
                                Reply.ErrCode = ErrorCode.DatabaseUpdateError
                                Reply.ErrMsg = "Error Writing TrackingData DB"
                            End If
                        Else
                            Reply = New StationReply(ErrorCode.OpenClientDbError, "Error opening database")
                        End If
                    End Using
                End If
            End If
            Timer.Stop()
            Reply.CurrentTime = Date.Now
            Return Reply
        End Function

        ''' <summary>
        ''' Checks the token, then records a wrapper observation built from the client's label data.
        ''' The tracking write happens only after the compact connection is disposed.
        ''' </summary>
        Public Function LogWrapperObservation(ByVal AuthToken As String, ByVal LabelData As ProductLabel) _
          As StationReply Implements IGalaxyTrackCoreService.LogWrapperObservation
            Dim Timer As Stopwatch = Stopwatch.StartNew()
            Dim ClientIPAddress As String = GetClientIPAddress()
            Dim Reply As New StationReply(ErrorCode.UnknownError, "Unknown procedure error")
            Dim Stn As StationMaster = Nothing
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Stn = StationAuthenticate(conn, AuthToken)
                Else
                    Reply = New StationReply(ErrorCode.OpenClientDbError, "Error opening database")
                End If 'If TryOpenConnection(conn)
            End Using 'Using ....

            If Not Stn Is Nothing Then
                If Stn.HasError Then
                    Reply = New StationReply(Stn)
                Else
                    RaiseEvent ClientTransactionReceived(Stn, "Log Wrapper Observation")
                    Using sqlDb As SqlConnection = New SqlConnection(DatabaseHelper.GetSqlConnectionString())
                        Dim ErrMsg As String = ""
                        If TryOpenConnection(sqlDb, ErrMsg) Then
                            ' A non-zero return value from the procedure and an exception both
                            ' come back as DatabaseUpdateError.
                            If WrapperObservationWrite(sqlDb, LabelData) Then
                                Reply.ErrCode = ErrorCode.NoError
                                Reply.ErrMsg = ""
                            Else
                                Reply.ErrCode = ErrorCode.DatabaseUpdateError
                                Reply.ErrMsg = "Error Writing TrackingData DB"
                            End If
                        Else
                            Reply = New StationReply(ErrorCode.OpenClientDbError, "Error opening database")
                        End If
                    End Using
                End If
            End If
            Timer.Stop()
            Reply.CurrentTime = Date.Now
            Return Reply
        End Function

        ''' <summary>
        ''' Checks the token and forwards the reported status to ClientStatusUpdate subscribers.
        ''' Nothing is written to either database, so the status exists only in whatever the host
        ''' does with the event.
        ''' </summary>
        Public Function SetStationStatus(ByVal AuthToken As String, ByVal Status As StationStatus) As StationReply Implements IGalaxyTrackCoreService.SetStationStatus
            Dim Timer As Stopwatch = Stopwatch.StartNew()
            Dim ClientIPAddress As String = GetClientIPAddress()
            Dim Reply As New StationReply(ErrorCode.UnknownError, "Unknown procedure error")
            Dim Stn As StationMaster
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Stn = StationAuthenticate(conn, AuthToken)
                    ' StationAuthenticate always returns an object, so the HasError test decides
                    ' the outcome. An unknown token comes back as a StationMasterError reply.
                    If Not Stn Is Nothing Then
                        If Stn.HasError Then
                            Reply = New StationReply(Stn)
                        Else
                            Reply = New StationReply(ErrorCode.NoError, "")
                            RaiseEvent ClientStatusUpdate(Stn, Status)
                        End If
                    End If
                Else
                    Reply = New StationReply(ErrorCode.OpenClientDbError, "Error opening database")
                End If 'If TryOpenConnection(conn)
            End Using 'Using ...
            Timer.Stop()
            Reply.CurrentTime = Date.Now
            Return Reply
        End Function

#Region "Station Master Routines"

        ''' <summary>
        ''' Loads the station row for a line number for logon. The returned object carries an error
        ''' when the row is missing, when it already holds a token, or when an exception occurs (the
        ''' UnknownError placeholder).
        ''' </summary>
        Private Function StationRead(ByVal DbConn As SqlCeConnection, ByVal LineNumber As String) As StationMaster
            Dim Stn As New StationMaster(ErrorCode.UnknownError, "Unknown station error")
            Try
                Using cmd As SqlCeCommand = DbConn.CreateCommand()
                    cmd.CommandText = "SELECT LineNumber, Name, IPAddress, AuthToken, AuthTimestamp FROM StationMaster WHERE LineNumber = @LineNumber"
                    cmd.Parameters.AddWithValue("@LineNumber", LineNumber)
                    Using rdr As SqlCeDataReader = cmd.ExecuteReader()
                        If rdr.Read() Then
                            ' The constructor without arguments is used for a row that was found.
                            ' Any error on it is set explicitly below.
                            Stn = New StationMaster()
                            With Stn
                                .Name = DbValueToString(rdr("Name"), Nothing)
                                .IPAddress = DbValueToString(rdr("IPAddress"), Nothing)
                                .LineNumber = DbValueToString(rdr("LineNumber"), Nothing)
                                .AuthToken = DbValueToString(rdr("AuthToken"), Nothing)
                                .AuthTimestamp = DbValueToDate(rdr("AuthTimestamp"), Date.MinValue)
                                ' A station must log off before it can log on again. For example,
                                ' a row whose AuthToken is "abc" gives "Station is already logged
                                ' on", while a NULL or empty token passes. The fields are still
                                ' filled in either case.
                                If Not String.IsNullOrEmpty(.AuthToken) Then
                                    Stn.ErrCode = ErrorCode.StationMasterError
                                    Stn.ErrMsg = "Station is already logged on"
                                End If
                            End With
                        Else
                            Stn = New StationMaster(ErrorCode.StationMasterError, "Station not found")
                        End If
                    End Using
                End Using
            Catch ex As Exception
                ' The exception is logged and swallowed, and the UnknownError placeholder from the
                ' first line is returned.
                NA_Logger.Log(LogLevel.Error, "StationRead: {0}", ex)
            End Try
            Return Stn
        End Function

        ''' <summary>
        ''' Finds the station that holds the given token. AuthTimestamp is loaded but not compared,
        ''' so a token stays valid until StationLogOff clears it. An unmatched token gives "Invalid
        ''' authentication token", and an exception leaves the UnknownError placeholder.
        ''' </summary>
        Private Function StationAuthenticate(ByVal DbConn As SqlCeConnection, ByVal AuthToken As String) As StationMaster
            Dim Stn As New StationMaster(ErrorCode.UnknownError, "Unknown station error")
            Try
                Using cmd As SqlCeCommand = DbConn.CreateCommand()
                    cmd.CommandText = "SELECT LineNumber, Name, IPAddress, AuthToken, AuthTimestamp FROM StationMaster WHERE AuthToken = @AuthToken"
                    cmd.Parameters.AddWithValue("@AuthToken", AuthToken)
                    Using rdr As SqlCeDataReader = cmd.ExecuteReader()
                        If rdr.Read() Then
                            Stn = New StationMaster()
                            With Stn
                                .Name = DbValueToString(rdr("Name"), Nothing)
                                .IPAddress = DbValueToString(rdr("IPAddress"), Nothing)
                                .LineNumber = DbValueToString(rdr("LineNumber"), Nothing)
                                .AuthToken = DbValueToString(rdr("AuthToken"), Nothing)
                                .AuthTimestamp = DbValueToDate(rdr("AuthTimestamp"), Date.MinValue)
                            End With
                        Else
                            Stn = New StationMaster(ErrorCode.StationMasterError, "Invalid authentication token")
                        End If
                    End Using
                End Using
            Catch ex As Exception
                NA_Logger.Log(LogLevel.Error, "StationAuthenticate: {0}", ex)
            End Try
            Return Stn
        End Function

        ''' <summary>
        ''' Clears a station's token both on the passed object and in its row, and records the
        ''' logoff time in AuthTimestamp.
        ''' </summary>
        Private Shared Function StationInvalidateAuthToken(ByVal DbConn As SqlCeConnection, ByRef Stn As StationMaster) As Boolean
            Dim Result As Boolean = False
            ' The in-memory record is changed before the UPDATE runs, so it shows a cleared token
            ' even when the database write fails.
            Stn.AuthToken = Nothing
            Stn.AuthTimestamp = Date.Now
            Try
                Using cmd As SqlCeCommand = DbConn.CreateCommand()
                    cmd.CommandText = "UPDATE StationMaster SET AuthToken = NULL, AuthTimestamp = @AuthTimestamp WHERE LineNumber = @LineNumber"
                    cmd.Parameters.AddWithValue("@AuthTimestamp", Stn.AuthTimestamp)
                    cmd.Parameters.AddWithValue("@LineNumber", Stn.LineNumber)
                    ' Success means exactly one row changed. Zero rows, meaning the line number no
                    ' longer exists, counts as failure.
                    Result = cmd.ExecuteNonQuery() = 1
                End Using
            Catch ex As Exception
                Result = False
                NA_Logger.Log(LogLevel.Error, "StationInvalidateAuthToken({0}): {1}", Stn.ToString(), ex.Message)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Saves the address, token and timestamp for the station's line number. The result is True
        ''' only when exactly one row is updated, and an exception is logged and returns False.
        ''' </summary>
        Private Function StationWrite(ByVal DbConn As SqlCeConnection, ByVal Stn As StationMaster) As Boolean
            Dim Result As Boolean = False
            Try
                Using cmd As SqlCeCommand = DbConn.CreateCommand()
                    cmd.CommandText = "UPDATE StationMaster SET IPAddress = @IPAddress, AuthToken = @AuthToken, AuthTimestamp = @AuthTimestamp WHERE LineNumber = @LineNumber"
                    cmd.Parameters.AddWithValue("@IPAddress", Stn.IPAddress)
                    cmd.Parameters.AddWithValue("@AuthToken", Stn.AuthToken)
                    cmd.Parameters.AddWithValue("@AuthTimestamp", Stn.AuthTimestamp)
                    cmd.Parameters.AddWithValue("@LineNumber", Stn.LineNumber)
                    Result = cmd.ExecuteNonQuery() = 1
                End Using
            Catch ex As Exception
                Result = False
                NA_Logger.Log(LogLevel.Error, "StationWrite: {0}", ex.Message)
            End Try
            Return Result
        End Function

#End Region

#Region "Tracking Data Routines"

        ''' <summary>
        ''' Calls spGetProductLabel with the line and the manufacturing date and time, and builds a
        ''' ProductLabel from its output parameters. A NULL output becomes an empty string. Label is
        ''' Nothing on failure.
        ''' </summary>
        Private Function ProductLabelRead(ByVal DbConn As SqlConnection, ByVal LineNumber As String, ByVal MfgDate As Date, ByRef Label As ProductLabel) As Boolean
            Dim Result As Boolean = False
            Label = Nothing
            Try
                Using cmd As SqlCommand = DbConn.CreateCommand()
                    cmd.CommandText = "spGetProductLabel"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@MfgLine", LineNumber)
                    ' The DateTime is split into two parts. For example, 2:05:09 PM sends its date
                    ' with midnight time as @ProdDate and "14:05:09" as @ProdTime, because for a
                    ' TimeSpan "hh" is the 0–23 hour component.
                    cmd.Parameters.AddWithValue("@ProdDate", MfgDate.Date)
                    cmd.Parameters.AddWithValue("@ProdTime", MfgDate.TimeOfDay.ToString("hh\:mm\:ss"))
                    ' Each text output is declared as VarChar(50), so the procedure can return at
                    ' most 50 characters per field.
                    cmd.Parameters.Add("@Plant", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Plant").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Name", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Name").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Address", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Address").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Material", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Material").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Description", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Description").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Mdate", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Mdate").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Shift", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Shift").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@SerialNbr", SqlDbType.VarChar, 50)
                    cmd.Parameters("@SerialNbr").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Qty", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Qty").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Mline", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Mline").Direction = ParameterDirection.Output
                    ' These two outputs are integers, and they are turned into strings when the
                    ' label is built.
                    cmd.Parameters.Add("@Stunit", SqlDbType.Int)
                    cmd.Parameters("@Stunit").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Spunit", SqlDbType.Int)
                    cmd.Parameters("@Spunit").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@CustItem", SqlDbType.VarChar, 50)
                    cmd.Parameters("@CustItem").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Lot", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Lot").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@Misc", SqlDbType.VarChar, 50)
                    cmd.Parameters("@Misc").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@PO", SqlDbType.VarChar, 50)
                    cmd.Parameters("@PO").Direction = ParameterDirection.Output
                    cmd.Parameters.Add("@POrder", SqlDbType.VarChar, 50)
                    cmd.Parameters("@POrder").Direction = ParameterDirection.Output
                    ' The procedure's return value is captured but not checked here. It is handed
                    ' on to the caller as the label's ReturnCode string.
                    cmd.Parameters.Add("@ReturnCode", SqlDbType.Int)
                    cmd.Parameters("@ReturnCode").Direction = ParameterDirection.ReturnValue
                    cmd.ExecuteNonQuery()
                    ' The label is built as soon as the call finishes without an exception,
                    ' whatever the return code.
                    Label = New ProductLabel()
                    With Label
                        .MfgLine = LineNumber
                        .MfgDate = MfgDate
                        ' MfgTime repeats the same formatted time sent as @ProdTime, so the label
                        ' echoes what was asked for.
                        .MfgTime = MfgDate.TimeOfDay.ToString("hh\:mm\:ss")
                        .plant = DbValueToString(cmd.Parameters("@Plant").Value, "")
                        .Name = DbValueToString(cmd.Parameters("@Name").Value, "")
                        .Address = DbValueToString(cmd.Parameters("@Address").Value, "")
                        .Material = DbValueToString(cmd.Parameters("@Material").Value, "")
                        .Description = DbValueToString(cmd.Parameters("@Description").Value, "")
                        .Mdate = DbValueToString(cmd.Parameters("@Mdate").Value, "")
                        .Shift = DbValueToString(cmd.Parameters("@Shift").Value, "")
                        ' Serial numbers are left-padded with zeros to 10 characters; for example,
                        ' "1234" becomes "0000001234". A longer value is not truncated, and a NULL
                        ' becomes "0000000000".
                        .SerialNbr = DbValueToString(cmd.Parameters("@SerialNbr").Value, "").PadLeft(10, "0"c)
                        .qty = DbValueToString(cmd.Parameters("@Qty").Value, "")
                        .Mline = DbValueToString(cmd.Parameters("@Mline").Value, "")
                        ' Integer outputs become their decimal text, for example 12 becomes "12".
                        .Stunit = DbValueToString(cmd.Parameters("@Stunit").Value, "")
                        .Spunit = DbValueToString(cmd.Parameters("@Spunit").Value, "")
                        .CustItem = DbValueToString(cmd.Parameters("@CustItem").Value, "")
                        .Lot = DbValueToString(cmd.Parameters("@Lot").Value, "")
                        .Misc = DbValueToString(cmd.Parameters("@Misc").Value, "")
                        .PO = DbValueToString(cmd.Parameters("@PO").Value, "")
                        .POrder = DbValueToString(cmd.Parameters("@POrder").Value, "")
                        .ReturnCode = DbValueToString(cmd.Parameters("@ReturnCode").Value, "")
                    End With
                    ' Set last inside the Try, so any exception while reading the outputs leaves
                    ' Result False.
                    Result = True
                End Using
            Catch ex As Exception
                NA_Logger.Log(LogLevel.Error, "ProductLabelRead: {0}", ex)
                Label = Nothing
                Result = False
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Passes the client's label fields to spLogWrapperObservation together with the server's
        ''' current time. The result is True only when the procedure's return value is 0.
        ''' </summary>
        Private Function WrapperObservationWrite(ByVal DbConn As SqlConnection, ByVal Label As ProductLabel) As Boolean
            Dim Result As Boolean = False
            Try
                Using cmd As SqlCommand = DbConn.CreateCommand()
                    cmd.CommandText = "spLogWrapperObservation"
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The observation time comes from the server clock, not from anything the
                    ' client sent.
                    cmd.Parameters.AddWithValue("@ObservationTime", Date.Now)
                    cmd.Parameters.AddWithValue("@TagID", Label.TagID)
                    cmd.Parameters.AddWithValue("@LabelText", Label.LabelText)
                    cmd.Parameters.AddWithValue("@MfgDate", Label.MfgDate)
                    cmd.Parameters.AddWithValue("@Plant", Label.plant)
                    cmd.Parameters.AddWithValue("@Name", Label.Name)
                    cmd.Parameters.AddWithValue("@Address", Label.Address)
                    ' ProductionDate is sent as its date part only, while MfgDate is passed as the
                    ' full DateTime.
                    cmd.Parameters.AddWithValue("@ProdDate", Label.ProductionDate.Date)
                    cmd.Parameters.AddWithValue("@MfgLine", Label.MfgLine)
                    cmd.Parameters.AddWithValue("@Material", Label.Material)
                    cmd.Parameters.AddWithValue("@Description", Label.Description)
                    cmd.Parameters.AddWithValue("@Quantity", Label.qty)
                    cmd.Parameters.AddWithValue("@CustomerItem", Label.CustItem)
                    cmd.Parameters.AddWithValue("@Lot", Label.Lot)
                    cmd.Parameters.AddWithValue("@Shift", Label.Shift)
                    cmd.Parameters.AddWithValue("@Units", Label.Units)
                    cmd.Parameters.AddWithValue("@Misc", Label.Misc)
                    cmd.Parameters.AddWithValue("@POrder", Label.POrder)
                    cmd.Parameters.AddWithValue("@PO", Label.PO)
                    cmd.Parameters.Add("@ReturnCode", SqlDbType.Int)
                    cmd.Parameters("@ReturnCode").Direction = ParameterDirection.ReturnValue
                    cmd.ExecuteNonQuery()
                    ' Only a return value of 0 means success. Any other value leaves Result False
                    ' without logging anything.
                    If cmd.Parameters("@ReturnCode").Value = 0 Then
                        Result = True
                    End If
                End Using
            Catch ex As Exception
                NA_Logger.Log(LogLevel.Error, "WrapperObservationWrite: {0}", ex)
                Result = False
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Records a scanned tag with the server's current time through spLogScannerObservation.
        ''' The result is True only when the procedure returns 0, and an exception is logged and
        ''' returns False.
        ''' </summary>
        Private Function ScannerBarcodeRead(ByVal DbConn As SqlConnection, ByVal TagID As String) As Boolean
            Dim Result As Boolean = False
            Try
                Using cmd As SqlCommand = DbConn.CreateCommand()
                    cmd.CommandText = "spLogScannerObservation"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@ObservationTime", Date.Now)
                    cmd.Parameters.AddWithValue("@TagID", TagID)
                    cmd.Parameters.Add("@ReturnCode", SqlDbType.Int)
                    cmd.Parameters("@ReturnCode").Direction = ParameterDirection.ReturnValue
                    cmd.ExecuteNonQuery()
                    ' A non-zero return value is a silent failure here. Only exceptions are
                    ' logged.
                    If cmd.Parameters("@ReturnCode").Value = 0 Then
                        Result = True
                    End If
                End Using
            Catch ex As Exception
                NA_Logger.Log(LogLevel.Error, "ScannerBarcodeRead: {0}", ex)
                Result = False
            End Try
            Return Result
        End Function

#End Region

    End Class
End Namespace
