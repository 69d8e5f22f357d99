' Main window that shows the live state of a monitored Windows service, its two databases and its
' stations in a status strip and a grid. InitializeConfiguration starts a ServiceMonitor, and when
' that service reaches Running a GalaxyTrackCoreUIClientControl is built and its connection,
' station and database events are wired to handlers here. Each handler hops onto the UI thread
' with BeginInvoke, then turns the event into changes to grid rows keyed by the line number in
' cell 0. Grid cells are 0 line number, 1 name, 2 IP address, 3 online/offline, 4 enabled/disabled
' and 5 running/stopped. Window size, position, on-top and tray settings are read from
' App.Configuration on load and written back when the form closes.
Imports System.Reflection
Imports System.ServiceProcess
Imports RenleTro.Utility
Imports RenleTro.Logger
Imports GalaxyTrackCoreServiceLibrary
Imports RenleTro.Threading

Namespace GalaxyTrack_Core_UI
Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Serves two roles: it is the service name handed to the ServiceMonitor, and it is the value
    ''' ServiceStatusChanged matches to decide whether a status change is its own.
    ''' </summary>
    Private Const SERVICE As String = "GalaxyTrack Core - Beldatra"
    ''' <summary>
    ''' Caption used for the first database label, both in its text and in its closed-state tooltip.
    ''' </summary>
    Private Const GALAXY_DB As String = "GalaxyTrack DB"
    ''' <summary>
    ''' Created once by InitializeConfiguration, so reloading options never starts a second monitor;
    ''' it is stopped in DisposeTrackCore.
    ''' </summary>
    Private serviceMonitor1 As ServiceMonitor

#Region " System Tray Members "
    ' The minimize to system tray backing field... there is also an enabled backing field
    ' which is contained in the MinToSysTrayMgr class.
    Private m_minToSysTray As Boolean = False

    ' Instance of the MinToSysTrayMgr class
    Private m_minToSysTrayMgr As MinToSysTrayMgr

#End Region

    Private stationMasters As List(Of StationMaster)
    ''' <summary>
    ''' Built anew each time the monitored service reports Running; its handlers are detached when
    ''' the service leaves that state or the form closes.
    ''' </summary>
    Private client As GalaxyTrackCoreUIClientControl

#Region " Form Overrides "

    ''' <summary>
    ''' App.Configuration must be loaded before RestoreWindowState reads it. The tray manager is
    ''' created here with the still-default False flag, and RestoreWindowState then switches it on
    ''' through MinimizeToSysTray when the saved setting asks for it.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        InitializeConfiguration()
        m_minToSysTrayMgr = New MinToSysTrayMgr(Me, m_minToSysTray)
        RestoreWindowState()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Called when the form is closed. Saves relevant GUI properties
    ''' through the AppConfiguration object.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Window state is saved before the client and monitor are stopped, so the configuration is
        ' written even if stopping them takes time.
        SaveWindowState()
        DisposeTrackCore() ' Remove the listeners
    End Sub

#End Region

#Region " Form Properties "

    ''' <summary>
    ''' A fresh list from the service on every call, or Nothing when it cannot be read.
    ''' </summary>
    Public Shared ReadOnly Property StationMasterList As List(Of StationMaster)
        Get
            Return DBManager.GetStationList()
        End Get
    End Property

    Protected Property KeepWindowOnTop As Boolean
        Get
            Return MyBase.TopMost
        End Get
        Set(value As Boolean)
            ' Setting the check box raises chkKeepWindowOnTop_CheckedChanged, which writes this
            ' property back; the equality test turns that second call into a no-op, so there is no
            ' loop.
            If (value <> MyBase.TopMost) Then
                MyBase.TopMost = value
                Me.chkKeepWindowOnTop.Checked = MyBase.TopMost
            End If
        End Set
    End Property

#End Region

#Region " Minimize To Sys Tray Property "

    ''' <summary>
    ''' Specifies whether the window is minimized to the system tray
    ''' or to the taskbar. If set to True then the window sits in the
    ''' in the system tray.
    ''' </summary>
    ''' <value>Boolean value.</value>
    ''' <returns>Boolean value.</returns>
    Protected Property MinimizeToSysTray() As Boolean

        Get

            Return m_minToSysTray

        End Get
        Set(ByVal value As Boolean)

            ' Same pattern as KeepWindowOnTop: the check box update calls back into this setter
            ' with an equal value and stops here.
            If value <> m_minToSysTray Then

                m_minToSysTray = value

                ' The manager does not exist until OnLoad, so a change made before then is only
                ' stored in the field.
                If m_minToSysTrayMgr IsNot Nothing Then
                    m_minToSysTrayMgr.Enabled = m_minToSysTray
                End If

                ' Update the check box to reflect the new setting.
                Me.chkMinimizeToSysTray.Checked = Me.MinimizeToSysTray

            End If

        End Set
    End Property

#End Region

#Region " Menu Handlers "

    Private Sub mnuFileExit_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileExit.Click
        MyBase.Close()
    End Sub

    ''' <summary>
    ''' After the dialog closes, the grid is reordered if the view order changed. If the station
    ''' configuration changed, the client is requeried and every station is replayed through
    ''' HandleUpdateStation, which also adds rows that are missing.
    ''' </summary>
    Private Sub mnuToolsEditStations_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuToolsEditStations.Click

        Dim frmEditStns As frmEditStations = frmEditStations.GetInstance
        Try

            frmEditStns.ShowDialog()

            If (frmEditStns.StnViewOrderChanged) Then
                OrderDataGridRows()
            End If

            ' Requery comes first so that GetAllStationsAsList returns the edited configuration
            ' rather than the old one.
            If (frmEditStns.StnConfigChanged) Then
                ' Requery and update the display
                client.Requery()
                Dim stations As List(Of StationInfo) = client.GetAllStationsAsList
                For Each stn As StationInfo In stations
                    HandleUpdateStation(stn)
                Next
            End If
        Finally
            If (frmEditStns IsNot Nothing) Then
                frmEditStns.Dispose()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' The configuration is reloaded after the dialog so that a changed log level or station order
    ''' takes effect without a restart.
    ''' </summary>
    Private Sub mnuToolsOptions_Click(sender As System.Object, e As System.EventArgs) Handles mnuToolsOptions.Click
        Dim frmOpts As frmOptions = frmOptions.GetInstance
        Try
            frmOpts.ShowDialog()

            InitializeConfiguration()
        Finally
            If (frmOpts IsNot Nothing) Then
                frmOpts.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the about box.
    ''' </summary>
    ''' <param name="sender">Event sender.</param>
    ''' <param name="e">Event args.</param>
    Private Sub mnuHelpAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHelpAbout.Click
        AboutBox.Show()
    End Sub

    ''' <summary>
    ''' Toggles the keep window on-top mode.
    ''' </summary>
    ''' <param name="sender">Ignored.</param>
    ''' <param name="e">Ignored.</param>
    Private Sub chkKeepWindowOnTop_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkKeepWindowOnTop.CheckedChanged
        KeepWindowOnTop = chkKeepWindowOnTop.Checked
    End Sub

    ''' <summary>
    ''' Toggles whether to minimize the window to the system tray or not.
    ''' </summary>
    ''' <param name="sender">Ignored.</param>
    ''' <param name="e">Ignored.</param>
    Private Sub chkMinimizeToSysTray_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkMinimizeToSysTray.CheckedChanged
        MinimizeToSysTray = chkMinimizeToSysTray.Checked
    End Sub

#End Region

#Region " Track Core Add"

#Region "Events"

    ''' <summary>
    ''' Runs on whatever thread raises the shared event. BeginInvoke queues the same method on the
    ''' UI thread and returns at once, and the second call takes the Else branch. Online goes to
    ''' HandleActivateStation and StatusUpdated to HandleDeactivateStation; event types not listed
    ''' are ignored, and any exception is swallowed so a bad event cannot end the caller.
    ''' </summary>
    Private Sub StationChangedHandler(eventType As StationEventType, info As StationInfo)
        Try
            If (Me.InvokeRequired) Then
                Me.BeginInvoke(New StationChangedDelegate(AddressOf StationChangedHandler), eventType, info)
            Else
                Select Case (eventType)
                    Case StationEventType.Added
                        HandleAddStation(info)
                    Case StationEventType.Online
                        HandleActivateStation(info)
                    Case StationEventType.Updated
                        HandleUpdateStation(info)
                    Case StationEventType.Removed
                        HandleDeleteStation(info)
                    Case StationEventType.StatusUpdated
                        HandleDeactivateStation(info)
                End Select
            End If
        Catch ex As Exception
            ' Just trap the error here.
        End Try
    End Sub

    Private Sub DatabaseStateChangedHandler(dbStatus As DatabaseStatus)
        Try
            If (Me.InvokeRequired) Then
                Me.BeginInvoke(New DatabaseStateChangedDelegate(AddressOf DatabaseStateChangedHandler), dbStatus)
            Else

                ' Only the two known database types update a label; any other value changes
                ' nothing.
                Select Case (dbStatus.Database)
                    Case DatabaseType.GalaxyTrack
                        ToolDatabaseStatus(tsslGalaxyDBStatus, GALAXY_DB, dbStatus.IsOpen)

                    Case DatabaseType.Beldatra
                        ToolDatabaseStatus(tsslBeldatraDBStatus, "Beldatra DB", dbStatus.IsOpen)
                End Select
            End If
        Catch ex As Exception
            ' Just trap the error here.
        End Try
    End Sub

    ''' <summary>
    ''' When the service is Running, a fresh client is created, wired and started, and station
    ''' editing is enabled. In every other state the handlers are removed, the grid is emptied, all
    ''' three labels turn red and the client is passed to ThreadManager.StopThreads.
    ''' </summary>
    Private Sub ServiceStatusChanged(serviceName As String, status As ServiceControllerStatus)
        If (Me.InvokeRequired) Then
            Me.BeginInvoke(New ServiceMonitor.StatusChangedDelegate(AddressOf ServiceStatusChanged), serviceName, status)
            Return
        End If

        Select Case serviceName
            Case SERVICE
                ' Reads the monitor's current Status rather than the status argument, so the
                ' decision follows the monitor's state when the queued call finally runs.
                If (serviceMonitor1.Status = ServiceControllerStatus.Running) Then
                    client = New GalaxyTrackCoreUIClientControl(App.Configuration.ServiceAddress)
                    AddHandler client.ConnectionStatusChanged, AddressOf ConnectionStatusChangedHandler
                    ' StationChanged and DatabaseStateChanged are shared events on the class, not
                    ' on this client instance, so they have to be removed explicitly; creating a
                    ' new client does not replace them.
                    AddHandler GalaxyTrackCoreUIClientControl.StationChanged, AddressOf StationChangedHandler
                    AddHandler GalaxyTrackCoreUIClientControl.DatabaseStateChanged, AddressOf DatabaseStateChangedHandler
                    client.StartMonitor()
                    mnuToolsEditStations.Enabled = True
                    Return
                End If

                mnuToolsEditStations.Enabled = False
                If (client IsNot Nothing) Then
                    RemoveHandler client.ConnectionStatusChanged, AddressOf ConnectionStatusChangedHandler
                    RemoveHandler GalaxyTrackCoreUIClientControl.StationChanged, AddressOf StationChangedHandler
                    RemoveHandler GalaxyTrackCoreUIClientControl.DatabaseStateChanged, AddressOf DatabaseStateChangedHandler
                End If

                ' Rows are cleared because the station list is rebuilt from the new client when
                ' the service comes back.
                dgvStationStatus.Rows.Clear()
                ToolStatus(tsslHostServiceStatus, "Host Service", False)
                ToolDatabaseStatus(tsslGalaxyDBStatus, GALAXY_DB, False)
                ToolDatabaseStatus(tsslBeldatraDBStatus, "Beldatra DB", False)

                ThreadManager.StopThreads(1000, {client})
        End Select
    End Sub

    Private Sub EmptyHandler(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' On connect, all database statuses and stations are pulled and replayed through the same
    ''' handlers the events use, so the display matches the service even if events were missed. On
    ''' disconnect only the host label changes, and the grid keeps its last rows.
    ''' </summary>
    Private Sub ConnectionStatusChangedHandler(sender As Object, connected As Boolean)
        If (Me.InvokeRequired) Then
            Me.BeginInvoke(New GalaxyTrackCoreUIClientControl.ConnectionStatusChangedDelegate(AddressOf ConnectionStatusChangedHandler), sender, connected)
            Return
        End If

        ToolStatus(tsslHostServiceStatus, "Host Service", connected)

        Dim statuses As List(Of DatabaseStatus)
        Dim stations As List(Of StationInfo)
        Dim dbStatus As DatabaseStatus
        If (connected) Then
            statuses = client.GetAllDatabaseStatusAsList()
            If (statuses IsNot Nothing) Then
                For Each dbStatus In statuses
                    ' This is already on the UI thread, so DatabaseStateChangedHandler takes its
                    ' direct branch instead of queuing.
                    DatabaseStateChangedHandler(dbStatus)
                Next
            End If

            stations = client.GetAllStationsAsList
            For Each stn As StationInfo In stations
                HandleUpdateStation(stn)
            Next
        End If
    End Sub

#End Region

#Region "Add Form Init"
    ''' <summary>
    ''' Called both from OnLoad and after the Options dialog. Each call reloads settings, resets the
    ''' logger level and logs the version line. The labels are reset and the service monitor is
    ''' created only on the first call.
    ''' </summary>
    Private Sub InitializeConfiguration()
        App.LoadConfiguration()

        ' The log level is applied before the version line is written, so that line follows the
        ' newly loaded level.
        Logger.Level = App.GetLogLevel(LogLevel.OnState)
        Logger.WriteLine(LogLevel.OnState, "Version: {0} ({1}) {2}", Assembly.GetEntryAssembly().GetName().Version, Assembly.GetEntryAssembly().GetName().Name, IIf(EmbeddedAssemblies.AppStarter.IsStartupAllowed(), "Startup allowed", "Startup restricted"))

        ' Reloading the settings (after Options) keeps the running monitor and the labels it set.
        If serviceMonitor1 Is Nothing Then
            ToolDatabaseStatus(tsslGalaxyDBStatus, GALAXY_DB, False)
            ToolDatabaseStatus(tsslBeldatraDBStatus, "Beldatra DB", False)
            ToolStatus(tsslHostServiceStatus, "Host Service", False)

            serviceMonitor1 = New ServiceMonitor(SERVICE)
            AddHandler serviceMonitor1.StatusChanged, AddressOf ServiceStatusChanged
            serviceMonitor1.StartMonitor()
        End If
    End Sub

    ''' <summary>
    ''' The shared station and database handlers are removed only when a client was ever created,
    ''' because they are attached only together with one; the client and the monitor are then
    ''' stopped together.
    ''' </summary>
    Private Sub DisposeTrackCore()
        If (client IsNot Nothing) Then
            RemoveHandler GalaxyTrackCoreUIClientControl.StationChanged, AddressOf StationChangedHandler
            RemoveHandler GalaxyTrackCoreUIClientControl.DatabaseStateChanged, AddressOf DatabaseStateChangedHandler
        End If

        ThreadManager.StopThreads(1000, {client, serviceMonitor1})

        Logger.WriteLine(LogLevel.CallTrace, "GalaxyTrack Core UI stopped, version {0}", Assembly.GetEntryAssembly().GetName().Version)
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' The early check means a station already in the grid is updated in place instead of getting a
    ''' second row. HandleUpdateStation calls here only when no row exists, and this calls
    ''' HandleUpdateStation only when one does, so the pair cannot recurse more than once.
    ''' </summary>
    Private Sub HandleAddStation(info As StationInfo)
        ' A station that the replay after Edit Stations has already shown keeps its one row.
        If FindDataGridRow(info.LineNumber) IsNot Nothing Then
            HandleUpdateStation(info)
            Return
        End If

        ' CreateCells sizes the new row to the grid's columns, so indices 0 to 5 exist before they
        ' are written.
        Dim row As DataGridViewRow = New DataGridViewRow()
        row.CreateCells(Me.dgvStationStatus)

        Me.SuspendLayout()

        SetDataGridRowColumns(row, info)

        dgvStationStatus.Rows.Add(row)

        ' A newly added row is appended at the end, and reordering moves it to its configured
        ' place.
        OrderDataGridRows()
        Me.ResumeLayout()
    End Sub

    Private Sub HandleUpdateStation(info As StationInfo)
        Dim row As System.Windows.Forms.DataGridViewRow = FindDataGridRow(info.LineNumber)

        If (row IsNot Nothing) Then
            SetDataGridRowColumns(row, info)
        Else
            ' The row was not found, the insertion may have failed so try and add again.
            HandleAddStation(info)
        End If
    End Sub

    ''' <summary>
    ''' A station with no row is ignored.
    ''' </summary>
    Private Sub HandleDeleteStation(info As StationInfo)
        Dim row As System.Windows.Forms.DataGridViewRow = FindDataGridRow(info.LineNumber)
        If (row IsNot Nothing) Then
            dgvStationStatus.Rows.Remove(row)
        End If
    End Sub

    ''' <summary>
    ''' Updates only the online cell and the status cells; name and address stay as they are.
    ''' </summary>
    Private Sub HandleActivateStation(info As StationInfo)
        Dim row As DataGridViewRow = FindDataGridRow(info.LineNumber)
        If (row IsNot Nothing) Then
            SetImageDataGridViewCell(row, info)
            If (info.IsEnabled) Then
                FormatDataGridViewStnStatus(row, info.StnStatus)
            Else
                ClearDataGridViewStnStatus(row)
            End If
        End If

    End Sub

    ' Inactivate Station
    Private Sub HandleDeactivateStation(info As StationInfo)
        ' Refreshes the identity cells and the status cells, but not the online/offline cell.
        Dim row As DataGridViewRow = FindDataGridRow(info.LineNumber)
        If (row IsNot Nothing) Then
            UpdateStationMasterCells(row, info.StnMaster)
            FormatDataGridViewStnStatus(row, info.StnStatus)
        End If

    End Sub

    ''' <summary>
    ''' Used for both new and existing rows. SetImageDataGridViewCell writes cell 4 first, and the
    ''' status step then overwrites or clears it. For example, a disabled station ends with cell 3
    ''' showing Offline in red and cells 4 and 5 empty on the window colour.
    ''' </summary>
    Private Sub SetDataGridRowColumns(row As DataGridViewRow, info As StationInfo)
        ' Row color is set elsewhere.
        UpdateStationMasterCells(row, info.StnMaster)
        SetImageDataGridViewCell(row, info)

        If (info.IsEnabled) Then
            FormatDataGridViewStnStatus(row, info.StnStatus)
        Else
            ClearDataGridViewStnStatus(row)
        End If
    End Sub

    ''' <summary>
    ''' Cell 0 and the row Tag both get the line number; cell 0 is the key every lookup here
    ''' compares against. A Nothing master leaves the row as it was.
    ''' </summary>
    Private Sub UpdateStationMasterCells(row As System.Windows.Forms.DataGridViewRow, stnMaster As StationMaster)
        If (stnMaster IsNot Nothing) Then
            Me.SuspendLayout()
            row.Tag = stnMaster.LineNumber
            row.Cells(0).Value = stnMaster.LineNumber
            row.Cells(1).Value = stnMaster.Name
            row.Cells(2).Value = stnMaster.IPAddress
            Me.ResumeLayout()
        End If
    End Sub

    Private Sub SetImageDataGridViewCell(row As System.Windows.Forms.DataGridViewRow, info As StationInfo)
        Me.SuspendLayout()
        ' Whatever GetValue returns is only an intermediate value, because every caller then
        ' writes or clears cell 4 through the status formatting.
        row.Cells(4).Value = info.GetValue()
        If (info.IsEnabled) Then
            SetDataGridCell(row.Cells(3), "Online", Color.Black, Color.LightGreen)
        Else
            SetDataGridCell(row.Cells(3), "Offline", Color.White, Color.Red)
        End If
        Me.ResumeLayout()
    End Sub

    Private Sub FormatDataGridViewStnStatus(row As System.Windows.Forms.DataGridViewRow, stnStatus As StationStatus)
        Me.SuspendLayout()

        ' Need to see if there is a status on this row or not.
        If (stnStatus Is Nothing) Then
            ' A missing status is shown using the values of a newly constructed StationStatus, so
            ' the cells are always written.
            stnStatus = New StationStatus
        End If

        If (stnStatus.IsEnabled) Then
            SetDataGridCell(row.Cells(4), "Enabled", Color.Black, Color.LightGreen)
        Else
            SetDataGridCell(row.Cells(4), "Disabled", Color.White, Color.Red)
        End If

        If (stnStatus.IsRunning) Then
            SetDataGridCell(row.Cells(5), "Running", Color.Black, Color.LightGreen)
        Else
            SetDataGridCell(row.Cells(5), "Stopped", Color.White, Color.Red)
        End If

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Only cells 4 and 5 are reset; the online/offline colour in cell 3 stays.
    ''' </summary>
    Private Sub ClearDataGridViewStnStatus(row As System.Windows.Forms.DataGridViewRow)
        Me.SuspendLayout()
        ' Clear out the values and reset the background.
        SetDataGridCell(row.Cells(5), Nothing, Color.Black, SystemColors.Window)
        SetDataGridCell(row.Cells(4), Nothing, Color.Black, SystemColors.Window)
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Orders the rows by the station order stored in the configuration.
    ''' </summary>
    Private Sub OrderDataGridRows()
        ' Rows named in the comma-separated StationViewOrder move to the top in that order, and
        ' all other rows keep their relative order below them.
        Me.SuspendLayout()

        Dim order As String = App.Configuration.StationViewOrder
        ' RemoveEmptyEntries drops empty entries. For example, "3,1,,7" becomes 3, 1, 7: with rows
        ' 1, 3 and 5 present, row 3 goes to index 0 and row 1 to index 1; 7 matches no row, so
        ' position is not advanced, and row 5 follows.
        Dim lineNumbers As List(Of String) = New List(Of String)(order.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))
        Dim position As Integer = 0
        For index As Integer = 0 To lineNumbers.Count - 1
            Dim lineNumber As String = lineNumbers(index)
            ' The match is an exact string comparison with no trimming, so an entry such as " 1"
            ' matches no row.
            Dim row As DataGridViewRow = FindDataGridRow(lineNumber)
            If (row IsNot Nothing) Then
                dgvStationStatus.Rows.Remove(row)
                ' position counts only the rows actually moved, so line numbers that are absent
                ' leave no gaps.
                dgvStationStatus.Rows.Insert(position, row)
                position += 1
            End If
        Next

        dgvStationStatus.ClearSelection()
        Me.ResumeLayout()
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Both sides are trimmed before comparing. Returns -1 when no row matches.
    ''' </summary>
    Private Function FindRowLineNumberIndex(lineNumber As String) As Integer
        For index As Integer = 0 To Me.dgvStationStatus.Rows.Count - 1
            If (Me.dgvStationStatus.Rows(index).Cells(0).Value.ToString().Trim() = lineNumber.Trim()) Then
                Return index
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns the first row whose cell 0 text equals lineNumber exactly, or Nothing if there is
    ''' none.
    ''' </summary>
    Private Function FindDataGridRow(lineNumber As String) As System.Windows.Forms.DataGridViewRow
        For Each row As DataGridViewRow In dgvStationStatus.Rows
            If (row.Cells(0).Value.ToString() = lineNumber) Then
                Return row
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on the name column (cell 1) and returns the first hit.
    ''' </summary>
    Private Function FindDataGridRowByName(name As String) As System.Windows.Forms.DataGridViewRow
        For Each row As DataGridViewRow In dgvStationStatus.Rows
            If (row.Cells(1).Value.ToString() = name) Then
                Return row
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the id's string form with cell 0, so it finds the same rows as FindDataGridRow
    ''' given the same digits.
    ''' </summary>
    Private Function FindDataGridRowById(id As Integer) As System.Windows.Forms.DataGridViewRow
        For Each row As DataGridViewRow In dgvStationStatus.Rows
            If (row.Cells(0).Value.ToString() = id.ToString()) Then
                Return row
            End If
        Next
        Return Nothing
    End Function

#End Region

#End Region

#End Region

#Region " Beldatra Imaging Add "

    ''' <summary>
    ''' Shows open/closed with green/red colours. On closed the label is also disabled and given a
    ''' tooltip built from the caption; Refresh repaints immediately instead of waiting for the next
    ''' paint.
    ''' </summary>
    Private Sub ToolDatabaseStatus(statusLabel As ToolStripStatusLabel, caption As String, isOpen As Boolean)
        Me.SuspendLayout()
        If (isOpen) Then
            statusLabel.Text = caption & " is open"
            statusLabel.ForeColor = Color.Black
            statusLabel.BackColor = Color.LightGreen
            statusLabel.ToolTipText = Nothing
            statusLabel.Enabled = True
        Else
            statusLabel.Text = caption & " is closed"
            statusLabel.ForeColor = Color.White
            statusLabel.BackColor = Color.Red
            statusLabel.ToolTipText = String.Concat("Unable to open the ", caption, " database.")
            statusLabel.Enabled = False
        End If
        Me.ResumeLayout()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Same layout as ToolDatabaseStatus but with connected/disconnected wording. The disconnected
    ''' branch does not set ToolTipText, so any earlier tooltip is kept.
    ''' </summary>
    Private Sub ToolStatus(statusLabel As ToolStripStatusLabel, caption As String, isOpen As Boolean)
        Me.SuspendLayout()
        If (isOpen) Then
            statusLabel.Text = caption & " is connected"
            statusLabel.ForeColor = Color.Black
            statusLabel.BackColor = Color.LightGreen
            statusLabel.ToolTipText = Nothing
            statusLabel.Enabled = True
        Else
            statusLabel.Text = caption & " is disconnected"
            statusLabel.ForeColor = Color.White
            statusLabel.BackColor = Color.Red
            statusLabel.Enabled = False
        End If
        Me.ResumeLayout()
        Me.Refresh()
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' When the window is minimized or maximized, RestoreBounds holds its normal-state rectangle.
    ''' For example, closing while maximized saves the earlier normal size plus Maximized, so the
    ''' next start can maximize and still un-maximize to that size.
    ''' </summary>
    Protected Sub SaveWindowState()

        If Me.WindowState = FormWindowState.Normal Then
            App.Configuration.Bounds = Me.Bounds
        Else
            App.Configuration.Bounds = Me.RestoreBounds
        End If

        App.Configuration.WindowState = Me.WindowState
        App.Configuration.KeepWindowOnTop = Me.KeepWindowOnTop
        App.Configuration.MinimizeToSysTray = Me.MinimizeToSysTray

        ' All four values are set before the single Write, so they are saved together.
        App.Configuration.Write()

    End Sub

    ''' <summary>
    ''' Bounds are applied before WindowState, so a restored Maximized state keeps the saved normal
    ''' rectangle for when the window is restored.
    ''' </summary>
    Protected Sub RestoreWindowState()

        Dim bounds As Rectangle = App.Configuration.Bounds

        ' When the stored bounds are empty, the form keeps its designer size and position.
        If Not bounds.IsEmpty Then
            Me.Bounds = App.Configuration.Bounds
        End If

        Me.WindowState = App.Configuration.WindowState

        Me.KeepWindowOnTop = App.Configuration.KeepWindowOnTop

        ' Set now that everything is good to go.
        Me.MinimizeToSysTray = App.Configuration.MinimizeToSysTray

    End Sub

#End Region

#Region "Grid Stuff "

    ''' <summary>
    ''' Set the data grid cell value and color
    ''' </summary>
    Private Shared Sub SetDataGridCell(cell As DataGridViewCell, value As String, color As Color, backcolor As Color)
        ' Writes the value, then leaves the colour work to the overload below.
        cell.Value = value
        SetDataGridCell(cell, color, backcolor)
    End Sub

    Private Shared Sub SetDataGridCell(cell As DataGridViewCell, color As Color, backcolor As Color)
        cell.Style.ForeColor = color
        cell.Style.BackColor = backcolor
    End Sub

#End Region

End Class
End Namespace
