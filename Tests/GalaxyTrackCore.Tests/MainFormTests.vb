Imports GalaxyTrack_Core_UI
Imports GalaxyTrackCoreServiceLibrary
Imports Beldatra = GalaxyTrack_Core_Beldatra

''' <summary>
''' The monitor's main window on the running service (jobs U1-U4, U8, U9), as the program opens it.
''' </summary>
<Collection("Running service")>
Public Class MainFormTests
  Implements IDisposable

  ''' <summary>
  ''' Not ReadOnly, because each test opens the window through OpenMainForm and one test opens it
  ''' twice.
  ''' </summary>
  Private mForm As frmMain

  ''' <summary>
  ''' Defaults are written before any window opens, so placement, order and check boxes start from
  ''' them unless a test changes them first.
  ''' </summary>
  Public Sub New()
    OpeningWindows.EnsureEntryAssembly()
    App.Configuration.SetDefaults()
    App.Configuration.Write()
  End Sub

  ''' <summary>
  ''' The exit test has already disposed the window. The lock file is written again with this
  ''' process's id because the service-state test deletes it, and later tests need the monitor to
  ''' see the service running.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    If Not mForm.IsDisposed Then mForm.Close()
    IO.File.WriteAllText(RunningService.LockFile, Process.GetCurrentProcess().Id.ToString())
  End Sub

  Private Sub OpenMainForm()
    mForm = New frmMain()
    mForm.Show()
    ' Waits until the window shows the service as connected and lists the two seeded stations.
    TestData.WaitFor(Function() mForm.tsslHostServiceStatus.Text = "Host Service is connected" AndAlso mForm.dgvStationStatus.Rows.Count = 2)
  End Sub

  Private Function GridLines() As String()
    ' Returns the line number in column 0 of each grid row, in display order.
    Return mForm.dgvStationStatus.Rows.Cast(Of DataGridViewRow)().Select(Function(row) CStr(row.Cells(0).Value)).ToArray()
  End Function

  Private Function Cells(LineNumber As String) As String()
    ' Single fails if the line is missing or shown twice. The row's cells come back as strings,
    ' with Nothing for empty cells.
    Dim row As DataGridViewRow = mForm.dgvStationStatus.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = LineNumber)
    Return row.Cells.Cast(Of DataGridViewCell)().Select(Function(cell) CStr(cell.Value)).ToArray()
  End Function

  <Fact>
  Public Sub AFirstRunKeepsTheDesignerPlacementAndLogsTheVersion()
    OpenMainForm()
    ' 624 by 361 is the smallest client size accepted as the designer placement.
    Assert.True(mForm.ClientSize.Width >= 624 AndAlso mForm.ClientSize.Height >= 361)
    Assert.Equal(FormWindowState.Normal, mForm.WindowState)
    ' Looks through every file in the Logs folder under local application data for the version
    ' line written at start-up.
    Dim logs As String() = IO.Directory.GetFiles(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Logs"))
    Assert.Contains(logs, Function(log) IO.File.ReadAllText(log).Contains("[OnState] Version: "))
  End Sub

  <Fact>
  Public Sub TheServiceStateDrivesStatusBarGridAndEditStations()
    OpenMainForm()
    Assert.True(mForm.mnuToolsEditStations.Enabled)

    ' Without the lock file the monitor treats the service as stopped: the grid empties, both
    ' database labels close and Edit Stations is disabled. Writing the file back restores all of
    ' them.
    IO.File.Delete(RunningService.LockFile)
    TestData.WaitFor(Function() mForm.tsslHostServiceStatus.Text = "Host Service is disconnected")
    Assert.Equal(0, mForm.dgvStationStatus.Rows.Count)
    Assert.Equal("GalaxyTrack DB is closed", mForm.tsslGalaxyDBStatus.Text)
    Assert.Equal("Beldatra DB is closed", mForm.tsslBeldatraDBStatus.Text)
    Assert.False(mForm.mnuToolsEditStations.Enabled)

    IO.File.WriteAllText(RunningService.LockFile, Process.GetCurrentProcess().Id.ToString())
    TestData.WaitFor(Function() mForm.tsslHostServiceStatus.Text = "Host Service is connected" AndAlso mForm.dgvStationStatus.Rows.Count = 2)
    Assert.True(mForm.mnuToolsEditStations.Enabled)
  End Sub

  <Fact>
  Public Sub TheGridFollowsTheSavedOrderAndTheStationsLive()
    App.Configuration.StationViewOrder = "2,1"
    App.Configuration.Write()
    OpenMainForm()
    Assert.Equal({"2", "1"}, GridLines())
    ' Column 2 is dropped by its index, so the comparison covers columns 0, 1, 3, 4 and 5: line,
    ' name, Offline, and two empty cells.
    Assert.Equal({"1", "LINE1", "Offline", Nothing, Nothing}, Cells("1").Where(Function(cell, column) column <> 2))

    Dim station As IGalaxyTrackCoreService = RunningService.StationClient()
    ' Logging on sets column 3 to Online, the status call fills columns 4 and 5, and logging off
    ' returns column 3 to Offline.
    Dim token As String = TestData.OffUIThread(Function() station.StationLogOn("1").AuthToken)
    TestData.WaitFor(Function() Cells("1")(3) = "Online")
    TestData.OffUIThread(Function() station.SetStationStatus(token, New StationStatus With {.IsEnabled = True, .IsRunning = True}))
    TestData.WaitFor(Function() Cells("1")(4) = "Enabled" AndAlso Cells("1")(5) = "Running")
    TestData.OffUIThread(Function()
                           station.StationLogOff(token)
                           Return True
                         End Function)
    TestData.WaitFor(Function() Cells("1")(3) = "Offline")
  End Sub

  <Fact>
  Public Sub TheDatabaseLabelsShowBothDatabases()
    OpenMainForm()
    TestData.WaitFor(Function() mForm.tsslGalaxyDBStatus.Text = "GalaxyTrack DB is open" AndAlso mForm.tsslBeldatraDBStatus.Text = "Beldatra DB is open")
    Assert.Equal(Color.LightGreen, mForm.tsslBeldatraDBStatus.BackColor)

    Dim station As IGalaxyTrackCoreService = RunningService.StationClient()
    Dim token As String = TestData.OffUIThread(Function() station.StationLogOn("2").AuthToken)
    ' A wrong password makes the next observation fail to open the database, which turns the label
    ' Red. The Finally block restores the password and logs another observation so the database
    ' opens again. It then logs station 2 off, leaving the shared service as it was.
    Dim password As String = Beldatra.App.Configuration.SQLBeldatraPassword
    Beldatra.App.Configuration.SQLBeldatraPassword = "wrong"
    Try
      TestData.OffUIThread(Function() station.LogScannerObservation(token, "TAG-CLOSED"))
      TestData.WaitFor(Function() mForm.tsslBeldatraDBStatus.Text = "Beldatra DB is closed")
      Assert.Equal(Color.Red, mForm.tsslBeldatraDBStatus.BackColor)
    Finally
      Beldatra.App.Configuration.SQLBeldatraPassword = password
      TestData.OffUIThread(Function() station.LogScannerObservation(token, "TAG-OPEN"))
      TestData.OffUIThread(Function()
                             station.StationLogOff(token)
                             Return True
                           End Function)
    End Try
    TestData.WaitFor(Function() mForm.tsslBeldatraDBStatus.Text = "Beldatra DB is open")
  End Sub

  <Fact>
  Public Sub KeepOnTopAndMinimizeToTheTrayFollowTheirCheckBoxes()
    OpenMainForm()
    mForm.chkKeepWindowOnTop.Checked = True
    Assert.True(mForm.TopMost)
    mForm.chkKeepWindowOnTop.Checked = False
    Assert.False(mForm.TopMost)

    ' Reads the private tray manager by reflection to check that the check box switches its
    ' Enabled state.
    Dim tray As RenleTro.Utility.MinToSysTrayMgr = CType(GetType(frmMain).GetField("m_minToSysTrayMgr", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mForm), RenleTro.Utility.MinToSysTrayMgr)
    Assert.False(tray.Enabled)
    mForm.chkMinimizeToSysTray.Checked = True
    Assert.True(tray.Enabled)
  End Sub

  <Fact>
  Public Sub ExitSavesTheWindowSettingsThatTheNextStartRestores()
    OpenMainForm()
    ' After exit, the new size and both check boxes must be restored by the next start. The
    ' position is not checked.
    mForm.Bounds = New Rectangle(40, 50, 700, 420)
    mForm.chkKeepWindowOnTop.Checked = True
    mForm.chkMinimizeToSysTray.Checked = True
    mForm.mnuFileExit.PerformClick()
    Assert.True(mForm.IsDisposed)
    Dim saved As String = IO.File.ReadAllText(IO.Path.Combine(EmbeddedAssemblies.AppDataPaths.GetAppDataFolder(), "GalaxyTrackCoreUI.xml"))
    Assert.Contains("<add key=""KeepWindowOnTop"" value=""True"" />", saved)
    Assert.Contains("<add key=""MinimizeToSysTray"" value=""True"" />", saved)

    OpenMainForm()
    Assert.Equal(New Size(700, 420), mForm.Size)
    Assert.True(mForm.TopMost)
    Assert.True(mForm.chkKeepWindowOnTop.Checked AndAlso mForm.chkMinimizeToSysTray.Checked)
  End Sub
End Class
