Imports GalaxyTrackCoreServiceLibrary
Imports NorthernApex
Imports NorthernApex.Logger
Imports System.Data.SqlServerCe
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Data.SqlClient
Imports System.IO
Imports Holders


Namespace GalaxyTrack_Core_Beldatra

    Partial Public Class GalaxyTrackCoreService

#Region "Database Status Routines"
        ''' <summary>
        ''' Keeps DBStatusTrkData current. The message is always replaced, but
        ''' DBConnectionStateChange is raised only when IsOpen flips. For example, two failed opens
        ''' in a row both store their message, yet only the first raises the event; a later
        ''' successful open raises it again.
        ''' </summary>
        Private Shared Sub UpdateDbState(ByVal IsOpen As Boolean, ByVal ErrMsg As String)
            DBStatusTrkData.ErrMsg = ErrMsg
            If DBStatusTrkData.IsOpen <> IsOpen Then
                DBStatusTrkData.IsOpen = IsOpen
                RaiseEvent DBConnectionStateChange(DBStatusTrkData)
            End If
        End Sub

        ''' <summary>
        ''' Same rule as UpdateDbState, applied to DBStatusDB, which only the SQL CE overload of
        ''' TryOpenConnection reports to.
        ''' </summary>
        Private Shared Sub UpdateDbStateDB(ByVal IsOpen As Boolean, ByVal ErrMsg As String)
            DBStatusDB.ErrMsg = ErrMsg
            If DBStatusDB.IsOpen <> IsOpen Then
                DBStatusDB.IsOpen = IsOpen
                RaiseEvent DBConnectionStateChange(DBStatusDB)
            End If
        End Sub

#End Region

#Region "Database Open Routines"

        '''<summary>
        ''' Opens the client SQL CE database
        '''</summary>
        Friend Shared Function TryOpenConnection(ByVal DbConn As SqlCeConnection, Optional ByRef ErrMsg As String = "") As Boolean

            ' Every outcome, success or exception, reaches UpdateDbStateDB below, so each attempt
            ' refreshes the shared status. On success ErrMsg is left untouched, so the stored
            ' message becomes whatever the caller passed in.
            Dim IsOpen As Boolean = False
            Try
                DbConn.Open()
                ' IsOpen comes from the connection's reported state, not merely from the absence
                ' of an exception.
                IsOpen = (DbConn.State = ConnectionState.Open)
            Catch ex As Exception
                IsOpen = False
                ' The exception text goes back through ByRef ErrMsg and into the shared status.
                ' The exception is not rethrown, so callers see only False.
                ErrMsg = ex.Message()

                NA_Logger.Log(LogLevel.Error, "OpenClientDb: {0}", ex.Message())
            End Try
            UpdateDbStateDB(IsOpen, ErrMsg)
            Return IsOpen
        End Function

        '''<summary>
        ''' Opens the Tracking Data SQL database
        '''</summary>
        Friend Shared Function TryOpenConnection(ByVal DbConn As SqlConnection, Optional ByRef ErrMsg As String = "") As Boolean

            ' Same steps as the SQL CE overload, but the outcome updates DBStatusTrkData through
            ' UpdateDbState instead of DBStatusDB.
            Dim IsOpen As Boolean = False
            Try
                DbConn.Open()
                IsOpen = (DbConn.State = ConnectionState.Open)
            Catch ex As Exception
                IsOpen = False
                ErrMsg = ex.Message()
                NA_Logger.Log(LogLevel.Error, "OpenTrackingDb : {0}", ex.Message())
            End Try
            UpdateDbState(IsOpen, ErrMsg)
            Return IsOpen
        End Function

        ''' <summary>
        ''' Probes the SQL CE database with a throwaway connection that the Using block closes and
        ''' disposes. The local ErrMsg is discarded, so the only lasting effect is the status update
        ''' made by TryOpenConnection.
        ''' </summary>
        Friend Shared Function CanOpenSqlCeConnection() As Boolean
            Dim Result As Boolean = False
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                Result = TryOpenConnection(conn, ErrMsg)
            End Using
            Return Result
        End Function

        ''' <summary>
        ''' Probes the tracking database the same way, with a throwaway SqlConnection; its lasting
        ''' effect is the DBStatusTrkData update.
        ''' </summary>
        Friend Shared Function CanOpenSqlConnection() As Boolean
            Dim Result As Boolean = False
            Using conn As SqlConnection = New SqlConnection(DatabaseHelper.GetSqlConnectionString())
                Dim ErrMsg As String = ""
                Result = TryOpenConnection(conn, ErrMsg)
            End Using
            Return Result
        End Function

#End Region

#Region "Station Master Maintenance"

        ''' <summary>
        ''' Opens a SQL CE connection and hands it to StationInvalidateAuthToken, returning False
        ''' when the open fails. The outer Try also catches anything thrown while building the
        ''' connection or inside that call, and logs the full exception rather than just its
        ''' message.
        ''' </summary>
        Friend Shared Function ClearStationAuthByLine(ByVal Stn As StationMaster) As Boolean
            Dim Result As Boolean = False
            Try
                Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                    Dim ErrMsg As String = ""
                    If TryOpenConnection(conn, ErrMsg) Then
                        Result = StationInvalidateAuthToken(conn, Stn)
                    End If
                End Using
            Catch ex As Exception
                Result = False
                NA_Logger.Log(LogLevel.Error, "ClearStationAuthByLine: {0}", ex)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' True only when the database opens and the count query executes without an exception; the
        ''' count itself is never read.
        ''' </summary>
        Friend Shared Function CanRunSqlCeQuery() As Boolean
            Dim Result As Boolean = False
            Try
                Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                    Dim ErrMsg As String = ""
                    If TryOpenConnection(conn, ErrMsg) Then
                        Using cmd As New SqlCeCommand("SELECT COUNT(*) FROM StationMaster", conn)
                            cmd.ExecuteNonQuery()
                            Result = True
                        End Using
                    End If
                End Using
            Catch ex As Exception
                NA_Logger.Log(LogLevel.Error, "CanRunSqlCeQuery: {0}", ex)
                Result = False
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Stations is replaced by a new list before anything else, so the caller always gets a
        ''' list. It is empty when the open fails and holds only the rows read so far if a read
        ''' throws part-way; False is returned in both cases.
        ''' </summary>
        Friend Shared Function LoadAllStations(ByRef Stations As List(Of StationMaster)) As Boolean
            Dim Result As Boolean = False
            Stations = New List(Of StationMaster)
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Try
                        Using cmd As New SqlCeCommand("SELECT LineNumber, Name, IPAddress, AuthToken, AuthTimestamp FROM StationMaster", conn)
                            Using rdr As SqlCeDataReader = cmd.ExecuteReader()
                                While rdr.Read()
                                    Dim Stn As New StationMaster()
                                    With Stn
                                        ' NULL columns become Nothing and a NULL AuthTimestamp
                                        ' becomes Date.MinValue, so callers test for those rather
                                        ' than DBNull. ErrCode stays NoError for every row built
                                        ' here.
                                        .Name = DbValueToString(rdr("Name"), Nothing)
                                        .IPAddress = DbValueToString(rdr("IPAddress"), Nothing)
                                        .LineNumber = DbValueToString(rdr("LineNumber"), Nothing)
                                        .AuthToken = DbValueToString(rdr("AuthToken"), Nothing)
                                        .AuthTimestamp = DbValueToDate(rdr("AuthTimestamp"), Date.MinValue)
                                    End With
                                    Stations.Add(Stn)
                                End While
                                ' Reached only after the reader is exhausted, so an empty table
                                ' still gives True with an empty list.
                                Result = True
                            End Using
                        End Using
                    Catch ex As Exception
                        Result = False
                        NA_Logger.Log(LogLevel.Error, "LoadAllStations: {0}", ex.Message)
                    End Try
                End If
            End Using
            Return Result
        End Function

        ''' <summary>
        ''' Writes only LineNumber, Name and IPAddress; AuthToken and AuthTimestamp are not set by
        ''' this insert. True when exactly one row is inserted; any exception from the insert is
        ''' logged and gives False.
        ''' </summary>
        Friend Shared Function InsertStation(ByVal Stn As StationMaster) As Boolean
            Dim Result As Boolean = False
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Try
                        Using cmd As SqlCeCommand = conn.CreateCommand()
                            cmd.CommandText = "INSERT INTO StationMaster (LineNumber, Name, IPAddress) VALUES (@LineNumber, @Name, @IPAddress)"
                            cmd.Parameters.AddWithValue("@IPAddress", Stn.IPAddress)
                            cmd.Parameters.AddWithValue("@Name", Stn.Name)
                            cmd.Parameters.AddWithValue("@LineNumber", Stn.LineNumber)
                            Result = cmd.ExecuteNonQuery() = 1
                        End Using
                    Catch ex As Exception
                        Result = False
                        NA_Logger.Log(LogLevel.Error, "StationMaster update error: {0}", ex.Message)
                    End Try
                End If
            End Using
            Return Result
        End Function

        ''' <summary>
        ''' Rows are matched on LineNumber, which this statement never sets, so a station's line
        ''' number cannot be changed here. A line number with no row affects 0 rows and gives False.
        ''' The Return inside the Using still disposes the connection.
        ''' </summary>
        Friend Shared Function UpdateStationIdentity(ByVal Stn As StationMaster) As Boolean
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Try
                        Using cmd As New SqlCeCommand("UPDATE StationMaster SET Name = @Name, IPAddress = @IPAddress WHERE LineNumber = @LineNumber", conn)
                            cmd.Parameters.AddWithValue("@LineNumber", Stn.LineNumber)
                            cmd.Parameters.AddWithValue("@Name", Stn.Name)
                            cmd.Parameters.AddWithValue("@IPAddress", Stn.IPAddress)
                            Return cmd.ExecuteNonQuery() = 1
                        End Using
                    Catch ex As Exception
                        NA_Logger.Log(LogLevel.Error, "StationMaster update error: {0}", ex.Message)
                    End Try
                End If
            End Using
            Return False
        End Function

        ''' <summary>
        ''' Tests for a row with a no-op UPDATE: it changes nothing, but ExecuteNonQuery reports how
        ''' many rows matched. Exactly one match gives True; zero matches, more than one match, a
        ''' failed open or an exception all give False.
        ''' </summary>
        Friend Shared Function StationExists(ByVal LineNumber As String) As Boolean
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Try
                        Using cmd As New SqlCeCommand("UPDATE StationMaster SET LineNumber = LineNumber WHERE LineNumber = @LineNumber", conn)
                            cmd.Parameters.Add(New SqlCeParameter("@LineNumber", LineNumber))
                            Return cmd.ExecuteNonQuery() = 1
                        End Using
                    Catch ex As Exception
                        NA_Logger.Log(LogLevel.Error, "StationMaster update error: {0}", ex.Message)
                    End Try
                End If
            End Using
            Return False
        End Function

        ''' <summary>
        ''' True only when exactly one row is deleted; an unknown line number deletes nothing and
        ''' gives False.
        ''' </summary>
        Friend Shared Function DeleteStation(ByVal LineNumber As String) As Boolean
            Using conn As SqlCeConnection = New SqlCeConnection(DatabaseHelper.GetSqlCeConnectionString())
                Dim ErrMsg As String = ""
                If TryOpenConnection(conn, ErrMsg) Then
                    Try
                        Using cmd As New SqlCeCommand("DELETE FROM StationMaster WHERE LineNumber = @LineNumber", conn)
                            cmd.Parameters.AddWithValue("@LineNumber", LineNumber)
                            Return cmd.ExecuteNonQuery() = 1
                        End Using
                    Catch ex As Exception
                        NA_Logger.Log(LogLevel.Error, "StationMaster delete error: {0}", ex.Message)
                    End Try
                End If
            End Using
            Return False
        End Function

#End Region

#Region "Database Creation Routines"

        ''' <summary>
        ''' Decides only on the presence of the database file: when the file exists the result is
        ''' True without opening it or checking its tables. The Windows service runs this at start,
        ''' before either host opens.
        ''' </summary>
        Friend Shared Function EnsureDatabase() As Boolean
            Dim Result As Boolean
            If Not File.Exists(DatabaseHelper.GetSqlCeDatabasePath()) Then
                Result = CreateDatabase(DatabaseHelper.GetSqlCeDatabasePath(), DatabaseHelper.GetSqlCeConnectionString())
            Else
                Result = True
            End If
            Return Result
        End Function

        ''' <summary>
        ''' First ensures the folder exists (CreateDirectory builds every missing level), then
        ''' SqlCeEngine creates the empty database file, then CreateStationMasterSql builds the
        ''' table on a fresh connection. The inner Try tells a table failure apart from a file
        ''' failure in the log; either one returns False.
        ''' </summary>
        Private Shared Function CreateDatabase(ByVal DbPath As String, ByVal ConnString As String) As Boolean
            Try
                Dim Folder As String = Path.GetDirectoryName(DbPath)
                If Not Directory.Exists(Folder) Then
                    Directory.CreateDirectory(Folder)
                End If
                Using Engine As New SqlCeEngine(ConnString)
                    Engine.CreateDatabase()
                End Using
                Try
                    Using conn As SqlCeConnection = New SqlCeConnection(ConnString)
                        conn.Open()
                        Using cmd As SqlCeCommand = conn.CreateCommand()
                            cmd.CommandText = CreateStationMasterSql
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                    Return True
                Catch ex As Exception
                    NA_Logger.Log(LogLevel.Error, "CreateDatabase: error creating tables: {0}", ex)
                End Try
            Catch ex As Exception
                NA_Logger.Log(LogLevel.Error, "CreateDatabase: error creating database: {0}", ex)
            End Try
            Return False
        End Function

#End Region

#Region "Misc Functions"
        ''' <summary>
        ''' Returns the caller's address as the transport saw it, read from the remote endpoint
        ''' property of the incoming message. It depends on OperationContext.Current, so it only
        ''' works while a service operation is running. Unlike the other helpers here, it is an
        ''' instance method.
        ''' </summary>
        Private Function GetClientIPAddress() As String
            Return TryCast(OperationContext.Current.IncomingMessageProperties(RemoteEndpointMessageProperty.Name), RemoteEndpointMessageProperty).Address
        End Function

        ''' <summary>
        ''' Turns a reader value into text. Nothing or DBNull give DefaultValue; anything else gives
        ''' its ToString, so an integer 42 comes back as "42".
        ''' </summary>
        Private Shared Function DbValueToString(ByVal Value As Object, ByVal DefaultValue As String) As String
            If Value Is Nothing OrElse IsDBNull(Value) Then
                Return DefaultValue
            End If
            Return Value.ToString()
        End Function

        ''' <summary>
        ''' Nothing or DBNull give DefaultValue; anything else goes through CDate. A value that
        ''' cannot be converted throws, which LoadAllStations catches and reports as a failed load.
        ''' </summary>
        Private Shared Function DbValueToDate(ByVal Value As Object, ByVal DefaultValue As Date) As Date
            If Value Is Nothing OrElse IsDBNull(Value) Then
                Return DefaultValue
            End If
            Return CDate(Value)
        End Function
#End Region

    End Class
End Namespace
