' GalaxyTrack Core Service Component

Option Compare Text

Imports GalaxyTrackCoreServiceLibrary
Imports NorthernApex.Logger
Imports NorthernApex.Threading
Imports System.ServiceModel
Imports System.Threading
Imports System.Timers

Namespace GalaxyTrack_Core_Beldatra
''' <summary>
''' Runs on its own ThreadManager thread and keeps mStnInfoList matched to the station master
''' records in the local database. Stations are keyed by line number for status, transaction and
''' connection events, and by IP address when the list is reloaded.
''' </summary>
Public Class StationManager
    Inherits ThreadManager
    Private Const mClientResponseTimeoutMS As Integer = 50000    ' Check for disconnected clients every 50s
    ''' <summary>
    ''' Used as the silence cutoff in CheckForIdleStations: 45000 ms = 45 s.
    ''' </summary>
    Private Const mStationIdleTimeoutMS As Integer = 45000       ' If no data received from a device for this long, ping the station controller

    Public Event StationChanged As StationChangedDelegate
    Protected mShutdownInProgress As Boolean
    Protected mInitialized As Boolean = False
    Protected mStnInfoList As New List(Of StationInfo)
    Protected mUpdateStationList As New ManualResetEvent(False)
    Protected mCheckForIdleStationsEvent As New ManualResetEvent(False)
    Protected mCheckForIdleStationsTimer As Timers.Timer

    Public ReadOnly Property IsInitialized As Boolean
        Get
            Return mInitialized
        End Get
    End Property

    ''' <summary>
    ''' Callers get a new list and can change it freely. The StationInfo objects inside it are the
    ''' same ones this manager updates.
    ''' </summary>
    Public Function GetStationList() As List(Of StationInfo)
        Dim StationsArray As New List(Of StationInfo)

        SyncLock mStnInfoList
            StationsArray.AddRange(mStnInfoList)
        End SyncLock

        Return StationsArray
    End Function

    ' Called by server code to update the station list
    Public Sub UpdateStationList()
        mUpdateStationList.Set()
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "StationManager"
        End Get
    End Property

    ''' <summary>
    ''' Starts the manager thread, whose InitManager loads the stations from the database.
    ''' </summary>
    Public Sub DBInit()
        Start()
    End Sub

    ''' <summary>
    ''' The stations as the database holds them, for callers that have no running manager.
    ''' </summary>
    Public Shared Function GetAllStationsFromDb() As List(Of StationInfo)
        Dim lStnMasterList As List(Of StationMaster) = Nothing
        GalaxyTrackCoreService.LoadAllStations(lStnMasterList)
        Return lStnMasterList.ConvertAll(Function(lStnMaster) New StationInfo(lStnMaster))
    End Function

    ''' <summary>
    ''' Stops the manager thread that serves the stations; its ShutdownManager closes them.
    ''' </summary>
    Public Sub ShutdownRfid()
        StopThreads(2000, {Me})
    End Sub

    ''' <summary>
    ''' Removes every station from the list, raising Removed for each when Notify is set.
    ''' </summary>
    Public Function UnloadStationInfo(ByVal Notify As Boolean) As Boolean
        If Notify Then
            RemoveAllStations()
        Else
            SyncLock mStnInfoList
                mStnInfoList.Clear()
            End SyncLock
        End If
        Return True
    End Function

    Protected Overrides Sub ThreadMain()
        Dim lExitFlag As Boolean = False
        Dim lWaitEventList(2) As WaitHandle

        ' Initialize the stations
        Do While mInitialized = False And lExitFlag = False
            ' InitManager fails if the database can't be queried, if there are no stations, or if
            ' an exception is thrown. It is retried every 300000 ms (5 min), or at once when a
            ' station list refresh is requested, until the exit event is set.
            mInitialized = InitManager()
            If mInitialized = False Then
                ' Wait for the ThreadMain to exit, a refresh or 5 minutes before trying again
                Select Case WaitHandle.WaitAny({mExitThreadEvent, mUpdateStationList}, 300000, True)
                    Case 0
                        ' The ThreadMain exited
                        lExitFlag = True
                    Case 1
                        mUpdateStationList.Reset()
                End Select
            End If
        Loop

        ' Wait for any termination event or time out
        lWaitEventList(0) = mUpdateStationList
        lWaitEventList(1) = mCheckForIdleStationsEvent
        lWaitEventList(2) = mExitThreadEvent
        Do While lExitFlag = False
            ' Events are tested in a fixed order: list refresh first, then the idle check, then
            ' exit. When none is set, WaitAny blocks until one is, so each is seen within about 1 s.
            If mUpdateStationList.WaitOne(1000, True) = True Then
                ' Update the station list
                mUpdateStationList.Reset()
                ResetAllStations()
            ElseIf mCheckForIdleStationsEvent.WaitOne(0, True) = True Then
                ' Check for stations with no traffic in idleTimeoutms 
                mCheckForIdleStationsEvent.Reset()
                CheckForIdleStations()
            ElseIf mExitThreadEvent.WaitOne(0, True) = True Then
                ' The ThreadMain exited
                lExitFlag = True
            Else
                ' The index returned by WaitAny is not needed. These are manual-reset events and
                ' stay set until Reset, so the next pass of the loop finds whichever one fired.
                WaitHandle.WaitAny(lWaitEventList)
            End If
        Loop

        ' Also reached when initialization never succeeded. In that case RemoveHandler on handlers
        ' that were never added does nothing.
        ShutdownManager()

    End Sub

    Protected Function InitManager() As Boolean
        Dim lSuccessFlag As Boolean = False

        Log.LogEvent(LogLevel.Information, "Initializing {0}")

        ' Setup all of our notification events for stations. If we receive notification events, it means new stations have come on-line.
        lSuccessFlag = InitializeAllStations()
        ' The service event handlers and the idle timer are attached only after the station list
        ' has loaded.
        If lSuccessFlag = True Then
            ' Add an event handles to be notified whenever a station's status changes
            AddHandler GalaxyTrackCoreService.ClientStatusUpdate, AddressOf OnClientStatusUpdated

            ' This event is fired whenever a new transaction is received by a client driver.
            AddHandler GalaxyTrackCoreService.ClientTransactionReceived, AddressOf OnStationTransactionReceived

            ' This event is fired whenever a station goes on/off line.
            AddHandler GalaxyTrackCoreService.ClientConnectionChanged, AddressOf OnStationConnectionChange

            ' Create and start a timer to check for idle/disconnected clients
            mCheckForIdleStationsTimer = New Timers.Timer(90000)
            mCheckForIdleStationsTimer.AutoReset = True
            mCheckForIdleStationsTimer.Enabled = True
            AddHandler mCheckForIdleStationsTimer.Elapsed, AddressOf OnCheckForIdleStationsTimerEvent

            lSuccessFlag = True
        End If
        Return lSuccessFlag
    End Function

    Protected Sub ShutdownManager()
        mShutdownInProgress = True

        ' Remove an event handles to be notified whenever a station's status changes
        RemoveHandler GalaxyTrackCoreService.ClientStatusUpdate, AddressOf OnClientStatusUpdated

        ' Remove event handles to be notified of new or changed transactions
        RemoveHandler GalaxyTrackCoreService.ClientTransactionReceived, AddressOf OnStationTransactionReceived

        ' Remove the connection change event handler
        RemoveHandler GalaxyTrackCoreService.ClientConnectionChanged, AddressOf OnStationConnectionChange

        ' Stop the idle check timer; InitManager makes a new one
        If mCheckForIdleStationsTimer IsNot Nothing Then
            mCheckForIdleStationsTimer.Dispose()
        End If

        ' Close all servers
        CloseAllStations()

        ' Remove all server objects (without removing items from the list this could be a problem if the
        '    collection change event fires).
        RemoveAllStations()

        Log.LogEvent(LogLevel.Information, "Exiting {0}")

    End Sub

    ' Initialize
    Protected Function InitializeAllStations() As Boolean
        Dim lSuccessFlag As Boolean = False

        Try
            ' Check that the service database can be queried
            lSuccessFlag = GalaxyTrackCoreService.CanRunSqlCeQuery()

            If lSuccessFlag = True Then
                ' Next, setup our station list 
                Dim lStnMasterList As List(Of StationMaster) = Nothing
                ' Get the Station master records from the database
                GalaxyTrackCoreService.LoadAllStations(lStnMasterList)
                ' If LoadAllStations leaves the list as Nothing, Count throws. The catch then
                ' makes this method return False.
                If lStnMasterList.Count > 0 Then
                    mStnInfoList = New List(Of StationInfo)

                    ' Initialize the station info list
                    For Each lStnMaster As StationMaster In lStnMasterList
                        Dim lStnInfo As StationInfo = New StationInfo(lStnMaster)
                        mStnInfoList.Add(lStnInfo)
                        ' Added is raised for each station here, before any service event handlers
                        ' are attached.
                        RaiseEvent StationChanged(StationEventType.Added, lStnInfo)
                    Next

                    lSuccessFlag = True
                Else
                    ' No stations
                    lSuccessFlag = False
                End If
            End If
        Catch ex As Exception
            Log.LogEvent(LogLevel.Error, "Exception in StationManager.InitializeAllStations: {0}", ex)
            lSuccessFlag = False
        End Try

        Return lSuccessFlag

    End Function

    ' Reset all stations
    Protected Sub ResetAllStations()

        Try
            SyncLock mStnInfoList
                Dim lStnMasterList As List(Of StationMaster) = Nothing

                ' Get the Station master records from the database
                Dim lLoadFlag As Boolean = GalaxyTrackCoreService.LoadAllStations(lStnMasterList)

                ' Update the station info list
                Dim lRemovedStns As New List(Of StationInfo)
                For Each lStn As StationInfo In mStnInfoList
                    Dim lStnMstrFound As Boolean = False

                    For Each lStnMaster As StationMaster In lStnMasterList
                        ' Option Compare Text makes this string comparison case-insensitive. The
                        ' same applies to the line number comparison in the lookups.
                        If lStnMaster.IPAddress = lStn.StnMaster.IPAddress Then

                            If StnMasterDBCompare(lStnMaster, lStn.StnMaster) Then
                                ' The station name has changed, update it here.
                                lStn.StnMaster.Name = lStnMaster.Name
                                RaiseEvent StationChanged(StationEventType.Updated, lStn)
                            End If

                            lStnMstrFound = True
                            Exit For

                        End If
                    Next
                    ' Removal is deferred to the next loop because removing from mStnInfoList
                    ' inside its own For Each would throw.
                    If lStnMstrFound = False Then
                        ' This station was not found in the database
                        lRemovedStns.Add(lStn)
                    End If
                Next

                ' Remove any stations that no longer exist
                For Each lStn As StationInfo In lRemovedStns
                    mStnInfoList.Remove(lStn)
                    RaiseEvent StationChanged(StationEventType.Removed, lStn)
                Next

                ' Save any new stations to the collection
                For Each lStnMaster As StationMaster In lStnMasterList
                    Dim lStnFound As Boolean = False
                    For Each lStn As StationInfo In mStnInfoList
                        If lStnMaster.IPAddress = lStn.StnMaster.IPAddress Then
                            lStnFound = True
                            Exit For
                        End If
                    Next

                    ' New stations are added only after removals, so an IP address that left and
                    ' came back within one refresh keeps its existing StationInfo.
                    If lStnFound = False Then
                        ' This is a new station. Add it to the collection here.
                        Dim lStnInfo As StationInfo = New StationInfo(lStnMaster)
                        mStnInfoList.Add(lStnInfo)
                        RaiseEvent StationChanged(StationEventType.Added, lStnInfo)
                    End If
                Next

            End SyncLock

        Catch ex As Exception
            Log.LogEvent(LogLevel.Error, "Exception in StationManager.ResetAllStations: {0}", ex)
        End Try

    End Sub

    ''' <summary>
    ''' True when the database record names the station differently from the tracked one.
    ''' </summary>
    Protected Function StnMasterDBCompare(ByVal DbStnMaster As StationMaster, ByVal StnMaster As StationMaster) As Boolean
        Return DbStnMaster.Name <> StnMaster.Name
    End Function

    ' Close all stations
    Protected Sub CloseAllStations()

        Try
            SyncLock mStnInfoList

                For Each lStn As StationInfo In mStnInfoList
                    Log.LogEvent(LogLevel.Information, "Closing {0}", lStn.StnMaster.Name)

                Next

            End SyncLock

        Catch ex As Exception
            Log.LogEvent(LogLevel.Error, "Exception in StationManager.CloseAllStations: {0}", ex)
        End Try

    End Sub

    ' Remove all stations
    Protected Sub RemoveAllStations()
        SyncLock mStnInfoList

            ' Removed is raised while the station is still at index 0, so listeners see it before
            ' it leaves the list.
            While mStnInfoList.Count > 0
                RaiseEvent StationChanged(StationEventType.Removed, mStnInfoList(0))
                mStnInfoList.RemoveAt(0)

            End While
        End SyncLock

    End Sub

    ' Look up a station based on the line number
    Protected Function LookupStationByLineNumber(ByVal LineNumber As String) As StationInfo

        Try
            SyncLock mStnInfoList
                For Each lStnInfo As StationInfo In mStnInfoList
                    If lStnInfo.StnMaster.LineNumber = LineNumber Then
                        ' Returning from inside SyncLock still releases the lock.
                        Return lStnInfo
                    End If
                Next
            End SyncLock

        Catch ex As Exception
            Log.LogEvent(LogLevel.Error, "Exception in StationManager.LookupStationByLineNumber: {0}", ex)
        End Try

        Return Nothing

    End Function

    ' Look up a station based on the IP address
    Protected Function LookupStationByIPAddress(ByVal IPAdrs As String) As StationInfo

        Try
            Try
                IPAdrs = System.Net.IPAddress.Parse(IPAdrs).ToString
            Catch ex As Exception
                IPAdrs = System.Net.IPAddress.None.ToString
                ' The default handling is ok here
            End Try

            SyncLock mStnInfoList
                For Each lStnInfo As StationInfo In mStnInfoList
                    If lStnInfo.StnMaster.IPAddress = IPAdrs Then
                        Return lStnInfo
                    End If
                Next
            End SyncLock

        Catch ex As Exception
            Log.LogEvent(LogLevel.Error, "Exception in StationManager.LookupStationByIPAddress: {0}", ex)
        End Try

        Return Nothing

    End Function

    ' This method can be called when a station status event occurs. Expected events are:
    '   OnLine event
    '   IsEnabled event
    '   IsRunning event
    ' State flips
    Protected Sub OnStationStatusEvent(ByVal StnStatusEvent As StationStatusEvent)

        If StnStatusEvent Is Nothing = False Then
            Try
                Dim lStn As StationInfo = LookupStationByLineNumber(StnStatusEvent.StnMaster.LineNumber)
                If lStn Is Nothing = False Then
                    ' The station now holds the status object from the event itself.
                    lStn.StnStatus = StnStatusEvent.NewStatus

                    LogStationStatusEvent(StnStatusEvent)

                    ' Raise a station changed event
                    If StnStatusEvent.IsEnabledChanged = True Or StnStatusEvent.IsRunningChanged = True Then
                        RaiseEvent StationChanged(StationEventType.StatusUpdated, lStn)
                    End If
                    If StnStatusEvent.IsOnLineChanged = True Then
                        RaiseEvent StationChanged(StationEventType.Online, lStn)
                    End If
                End If

            Catch ex As Exception
                Log.LogEvent(LogLevel.Error, "Exception in StationManager.OnStationStatusEvent: {0}", ex)
            End Try
        End If
    End Sub

    ' This method will scan all stations and check the time since the last transmission was received from the client driver.
    ' It will also ping the client driver in case they are idle. If a client cannot be reached, Check for Idle will disconnect it.
    Protected Sub CheckForIdleStations()

        Try
            ' Example: if now is t, a connected station whose last transmission was at t − 45 s or
            ' earlier is treated as idle. The check runs only when the 90 s timer fires, so going
            ' offline can lag silence by up to about 135 s.
            Dim lCutoffTime As DateTime = Date.Now.AddMilliseconds(-mStationIdleTimeoutMS)

            SyncLock mStnInfoList

                For Each lStnInfo As StationInfo In mStnInfoList
                    ' Check the last transmission time. Test for idle if the time is too long.
                    If lStnInfo.IsConnected = True Then
                        If lStnInfo.LastTxTime.CompareTo(lCutoffTime) <= 0 Then
                            ' Only stations marked connected are checked. An idle station loses
                            ' its authorization before being marked offline.
                            GalaxyTrackCoreService.ClearStationAuthByLine(lStnInfo.StnMaster)
                            Dim lStnStatus As StationStatus = New StationStatus
                            lStnStatus.CopyFrom(lStnInfo.StnStatus)
                            lStnStatus.IsOnLine = False
                            ' Going through OnStationStatusUpdate, rather than setting the flag
                            ' directly, makes the offline change get logged and raise events like
                            ' any other status change. Its lookup takes the mStnInfoList lock
                            ' again on this same thread, which Monitor allows.
                            OnStationStatusUpdate(lStnInfo, lStnStatus)
                        End If
                    End If
                Next

            End SyncLock

        Catch ex As Exception
            Log.LogEvent(LogLevel.Error, "Exception in StationManager.CheckForIdleStations: {0}", ex)
        End Try

    End Sub

    ' This method logs station status changes.
    Protected Sub LogStationStatusEvent(ByVal StnStatusEvent As StationStatusEvent)
        Dim lPropertyName As String

        If StnStatusEvent.IsOnLineChanged = True Then
            If StnStatusEvent.NewStatus.IsOnLine = True Then
                lPropertyName = String.Format(StringTable.StnEnterService, StnStatusEvent.StnMaster.Name)
            Else
                lPropertyName = String.Format(StringTable.StnLeaveService, StnStatusEvent.StnMaster.Name)
            End If
            Log.LogEvent(LogLevel.Information, lPropertyName)
        End If

        If StnStatusEvent.IsEnabledChanged = True Then
            If StnStatusEvent.NewStatus.IsEnabled = True Then
                lPropertyName = String.Format(StringTable.StnEnabled, StnStatusEvent.StnMaster.Name)
            Else
                lPropertyName = String.Format(StringTable.StnDisabled, StnStatusEvent.StnMaster.Name)
            End If
            Log.LogEvent(LogLevel.Information, lPropertyName)
        End If

        If StnStatusEvent.IsRunningChanged = True Then
            If StnStatusEvent.NewStatus.IsRunning = True Then
                lPropertyName = String.Format(StringTable.StnStarted, StnStatusEvent.StnMaster.Name)
            Else
                lPropertyName = String.Format(StringTable.StnStopped, StnStatusEvent.StnMaster.Name)
            End If
            Log.LogEvent(LogLevel.Information, lPropertyName)
        End If

    End Sub

    ' This method is called to update a station's status and level. If this update results in a change in status, 
    ' raise a station status change event.
    '
    Protected Sub OnStationStatusUpdate(ByVal StnInfo As StationInfo, ByVal NewStnStatus As StationStatus)
        If NewStnStatus Is Nothing = False Then

            ' Check for a status change here
            Dim lStationStatusEvent As StationStatusEvent =
                    New StationStatusEvent(StnInfo.StnMaster, StnInfo.StnStatus, NewStnStatus)

            StnInfo.StnStatus.CopyFrom(NewStnStatus)

            If lStationStatusEvent.IsEventRaised = True Then
                ' Raise an Station Status Event event
                OnStationStatusEvent(lStationStatusEvent)
            End If
        End If
    End Sub

    Private Sub OnClientStatusUpdated(ByVal StnMaster As StationMaster, ByVal StnStatus As StationStatus)
        Dim lStn As StationInfo = LookupStationByLineNumber(StnMaster.LineNumber)

        If lStn Is Nothing = False Then
            lStn.StnMaster = StnMaster
            lStn.SetLastErrorMsg("Online")
            ' Any status report from a client marks the station online. This changes the caller's
            ' StationStatus object.
            StnStatus.IsOnLine = True
            OnStationStatusUpdate(lStn, StnStatus)
        Else
            ' Refresh the station list
            mUpdateStationList.Set()
        End If
    End Sub

    Private Sub OnStationTransactionReceived(ByVal StnMaster As StationMaster, ByVal RawData As String)
        Dim lStn As StationInfo = LookupStationByLineNumber(StnMaster.LineNumber)

        If lStn Is Nothing = False Then
            lStn.SetLastErrorMsg(RawData)
            lStn.StnMaster = StnMaster
        Else
            ' Refresh the station list
            mUpdateStationList.Set()
        End If

    End Sub

    Private Sub OnStationConnectionChange(ByVal StnMaster As StationMaster, ByVal IsOnLine As Boolean)
        Dim lStn As StationInfo = LookupStationByLineNumber(StnMaster.LineNumber)

        If lStn Is Nothing = False Then
            lStn.StnMaster = StnMaster
            If IsOnLine = True Then
                lStn.SetConnected()
            Else
                lStn.SetDisconnected()
            End If
            RaiseEvent StationChanged(StationEventType.Updated, lStn)
        Else
            ' Refresh the station list
            mUpdateStationList.Set()
        End If

    End Sub


    Private Sub OnCheckForIdleStationsTimerEvent(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' Elapsed is raised on a thread-pool thread. Only the event is set here, so
        ' CheckForIdleStations runs on the manager thread.
        mCheckForIdleStationsEvent.Set()
    End Sub

    Private Sub OnStationNameChange(ByVal StnMaster As StationMaster)
        Dim lStn As StationInfo = LookupStationByLineNumber(StnMaster.LineNumber)
        If lStn Is Nothing = False Then
            lStn.StnMaster = StnMaster
            lStn.SetLastErrorMsg(String.Format(StringTable.StnNameChanged, StnMaster.Name))
            RaiseEvent StationChanged(StationEventType.Updated, lStn)
        Else
            ' Refresh the station list
            mUpdateStationList.Set()
        End If

    End Sub

End Class
End Namespace
