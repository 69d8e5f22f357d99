Imports GalaxyTrack_Core_UI
Imports GalaxyTrackCoreServiceLibrary

''' <summary>
''' The monitor's dialogs (jobs U5-U7), opened from its menus as a user opens them.
''' </summary>
<Collection("Running service")>
Public Class EditStationsTests
  Implements IDisposable

  ''' <summary>
  ''' The window under test, opened and shown by the constructor and closed by Dispose; xUnit builds
  ''' a new instance of the class for each test, so each test gets its own window.
  ''' </summary>
  Private ReadOnly mForm As frmMain
  ''' <summary>What went wrong inside a modal dialog, checked once it has closed.</summary>
  Private ReadOnly mFailures As New List(Of String)

  ''' <summary>
  ''' Settings are reset to their defaults and written before the window is created, so the window
  ''' reads them when it loads. The wait ensures each test starts with Edit Stations enabled and the
  ''' two stations seeded by RunningService shown in the grid.
  ''' </summary>
  Public Sub New()
    OpeningWindows.EnsureEntryAssembly()
    App.Configuration.SetDefaults()
    ' The saved order is deliberately different from the stored order. The first test then proves
    ' the dialog lists "2,1" from the setting and not "1,2" from the database.
    App.Configuration.StationViewOrder = "2,1"
    App.Configuration.Write()
    mForm = New frmMain()
    mForm.Show()
    TestData.WaitFor(Function() mForm.mnuToolsEditStations.Enabled AndAlso mForm.dgvStationStatus.Rows.Count = 2)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    mForm.Close()
  End Sub

  ''' <summary>
  ''' Records the description instead of asserting, because this runs inside a dialog's callback.
  ''' The test asserts that mFailures is empty once the menu click returns.
  ''' </summary>
  Private Sub Check(Condition As Boolean, What As String)
    If Not Condition Then mFailures.Add(What)
  End Sub

  Private Shared Function ListLines(Dialog As frmEditStations) As String
    Return String.Join(",", Dialog.lvwStations.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text))
  End Function

  ''' <summary>
  ''' Arranges for the next frmEditStation that opens to be filled in and accepted with OK. It must
  ''' be called before the click that opens that form, because the form is modal and the click only
  ''' returns once it has closed.
  ''' </summary>
  Private Shared Sub EditWith(LineNumber As String, Name As String, IPAddress As String)
    OpeningWindows.WhenOpened(Function(form) TypeOf form Is frmEditStation,
                              Sub(form)
                                Dim edit As frmEditStation = CType(form, frmEditStation)
                                edit.txtLineNumber.Text = LineNumber
                                edit.txtName.Text = Name
                                edit.txtIPAddress.Text = IPAddress
                                edit.btnOK.PerformClick()
                              End Sub)
  End Sub

  ''' <summary>
  ''' Reads the stored stations through DBManager and returns the one with this line number. It
  ''' returns Nothing when none matches, which is why callers use ?.Name.
  ''' </summary>
  Private Shared Function Stored(LineNumber As String) As StationMaster
    Return DBManager.GetStationList().SingleOrDefault(Function(stn) stn.LineNumber = LineNumber)
  End Function

  <Fact>
  Public Sub EditStationsAddsEditsMovesAndDeletesStations()
    ' Collects the text of each message box answered through OpeningWindows.AnswerMessageBox. The
    ' test checks it after both dialogs have closed.
    Dim shown As New List(Of String)
    ' The handler runs while the modal Edit Stations dialog is open, and drives every step from
    ' inside it. The menu click below therefore only returns after btnClose.
    OpeningWindows.WhenOpened(
      Function(form) TypeOf form Is frmEditStations,
      Sub(form)
        Dim dialog As frmEditStations = CType(form, frmEditStations)
        Check(ListLines(dialog) = "2,1", "saved order " & ListLines(dialog))
        EditWith("3", "LINE3", "10.0.0.3")
        dialog.btnNew.PerformClick()
        ' The new station is appended to the end of the list and written to the database with its
        ' name.
        Check(ListLines(dialog) = "2,1,3" AndAlso Stored("3")?.Name = "LINE3", "added")

        EditWith("3", "LINE3B", "10.0.0.3")
        dialog.btnEdit.PerformClick()
        Check(Stored("3")?.Name = "LINE3B" AndAlso dialog.lvwStations.Items(2).SubItems(1).Text = "LINE3B", "edited")

        dialog.btnMoveUp.PerformClick()
        Check(ListLines(dialog) = "2,3,1", "moved with the button")
        GetType(frmEditStations).GetMethod("lvwStations_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dialog, {dialog.lvwStations, New KeyEventArgs(Keys.Up Or Keys.Control)})
        Check(ListLines(dialog) = "3,2,1", "moved with Ctrl+Up")
        dialog.lvwStations.Items(2).Selected = True
        dialog.cmiMoveUp.PerformClick()
        Check(ListLines(dialog) = "3,1,2", "moved from the context menu")

        dialog.lvwStations.Items(0).Selected = True
        OpeningWindows.AnswerMessageBox("Cancel", shown)
        dialog.btnDelete.PerformClick()
        Check(ListLines(dialog) = "3,1,2" AndAlso Stored("3") IsNot Nothing, "kept on Cancel")
        dialog.btnClose.PerformClick()
      End Sub)
    mForm.mnuToolsEditStations.PerformClick()
    Assert.Empty(mFailures)
    Assert.Empty(OpeningWindows.Failures)
    ' Exactly one message box appeared across the whole dialog session: the delete confirmation,
    ' which names the station rather than its line.
    Assert.Equal({"Press OK to delete LINE3B."}, shown)
    ' Closing the dialog saved the order shown in the list, and the main grid then follows it with
    ' three rows.
    Assert.Equal("3,1,2", App.Configuration.StationViewOrder)
    TestData.WaitFor(Function() mForm.dgvStationStatus.Rows.Count = 3)
    Assert.Equal({"3", "1", "2"}, mForm.dgvStationStatus.Rows.Cast(Of DataGridViewRow)().Select(Function(row) CStr(row.Cells(0).Value)))

    OpeningWindows.WhenOpened(
      Function(form) TypeOf form Is frmEditStations,
      Sub(form)
        Dim dialog As frmEditStations = CType(form, frmEditStations)
        dialog.lvwStations.Items(0).Selected = True
        OpeningWindows.AnswerMessageBox("OK", shown)
        dialog.btnDelete.PerformClick()
        Check(ListLines(dialog) = "1,2", "deleted on OK")
        dialog.btnClose.PerformClick()
      End Sub)
    mForm.mnuToolsEditStations.PerformClick()
    Assert.Empty(mFailures)
    Assert.Empty(OpeningWindows.Failures)
    Assert.Null(Stored("3"))
    TestData.WaitFor(Function() mForm.dgvStationStatus.Rows.Count = 2)
  End Sub

  ''' <summary>Whether the station form takes the entry; Refusal answers the message box it shows.</summary>
  Private Shared Function Accepts(Editing As StationMaster, Stations As List(Of StationMaster), Shown As List(Of String), LineNumber As String, Name As String, IPAddress As String, Optional Refusal As Boolean = False) As Boolean
    ' Shows the form non-modally, so the test keeps control. It fills the fields, clicks OK and
    ' lets DoEvents process pending messages. The entry counts as accepted only if the form ended
    ' with DialogResult.OK. With Refusal set, the message box answer is arranged before the click,
    ' because that box is modal.
    Using form As New frmEditStation(Editing, Stations)
      form.Show()
      form.txtLineNumber.Text = LineNumber
      form.txtName.Text = Name
      form.txtIPAddress.Text = IPAddress
      If Refusal Then OpeningWindows.AnswerMessageBox("OK", Shown)
      form.btnOK.PerformClick()
      Application.DoEvents()
      Return form.DialogResult = DialogResult.OK
    End Using
  End Function

  <Fact>
  Public Sub TheStationFormRefusesBadFieldsAndStationsInUse()
    ' line1 is kept for later reuse: its IP address produces a clash, and it is passed as the
    ' station being edited.
    Dim line1 As New StationMaster With {.LineNumber = "1", .Name = "LINE1", .IPAddress = "10.0.0.1"}
    Dim stations As New List(Of StationMaster) From {line1, New StationMaster With {.LineNumber = "2", .Name = "LINE2", .IPAddress = "10.0.0.2"}}
    Dim shown As New List(Of String)

    ' An empty line number, a non-numeric line number, a name starting with a digit and a
    ' three-part IP address are all refused, and none of them shows a message box.
    Assert.False(Accepts(Nothing, stations, shown, "", "LINE4", "10.0.0.4"))
    Assert.False(Accepts(Nothing, stations, shown, "A", "LINE4", "10.0.0.4"))
    Assert.False(Accepts(Nothing, stations, shown, "4", "4LINE", "10.0.0.4"))
    Assert.False(Accepts(Nothing, stations, shown, "4", "LINE4", "10.0.0"))
    Assert.Empty(shown)
    ' "line2" clashes with LINE2 despite the different case, and the message names both the
    ' existing station and its line.
    Assert.False(Accepts(Nothing, stations, shown, "4", "line2", "10.0.0.4", True))
    Assert.False(Accepts(Nothing, stations, shown, "4", "LINE4", line1.IPAddress, True))
    Assert.Equal({"Station 'LINE2' is already in line '2'", "IP Address: '10.0.0.1' is already in-use by station 'LINE1'"}, shown)
    ' Editing line1 with its own unchanged values is accepted, so a station is not counted as
    ' clashing with itself.
    Assert.True(Accepts(line1, stations, shown, "1", line1.Name, line1.IPAddress))
    Assert.True(Accepts(Nothing, stations, shown, "4", "LINE4", "10.0.0.4"))

    ' A LAN turnstile name is taken, and its lane (the last two characters) only once.
    stations.Add(New StationMaster With {.LineNumber = "3", .Name = "0188LIN01", .IPAddress = "10.0.0.3"})
    ' "0188LIN02" ends in "02", a lane no one holds, so it is accepted. "188LIN01" ends in "01"
    ' like "0188LIN01" and is refused. The message reports line '01', the lane, not line number 3.
    Assert.True(Accepts(Nothing, stations, shown, "4", "0188LIN02", "10.0.0.4"))
    Assert.False(Accepts(Nothing, stations, shown, "4", "188LIN01", "10.0.0.4", True))
    Assert.Equal("Station '0188LIN01' is already in line '01'", shown.Last())
  End Sub

  <Fact>
  Public Sub StationCallsWithoutTheirEndpointFailQuietly()
    ' The endpoint name is restored in Finally so the other tests of the shared collection reach
    ' the real endpoint. With the unknown name, GetStationList answers Nothing and DeleteStation
    ' answers False.
    Dim endpoint As String = App.Configuration.BaseEndpointName
    App.Configuration.BaseEndpointName = "NoSuchEndpoint"
    Try
      Assert.Null(DBManager.GetStationList())
      Assert.False(DBManager.DeleteStation("1"))
    Finally
      App.Configuration.BaseEndpointName = endpoint
    End Try
  End Sub

  <Fact>
  Public Sub OptionsSavesOnOkAndChangesNothingOnCancel()
    ' Joins the three status bar texts with ";" so that one comparison checks all of them.
    Dim labels As Func(Of String) = Function() String.Join(";", mForm.tsslHostServiceStatus.Text, mForm.tsslGalaxyDBStatus.Text, mForm.tsslBeldatraDBStatus.Text)
    Const running As String = "Host Service is connected;GalaxyTrack DB is open;Beldatra DB is open"
    TestData.WaitFor(Function() labels() = running)
    OpeningWindows.WhenOpened(Function(form) TypeOf form Is frmOptions,
                              Sub(form)
                                ' The setting is changed while the Options dialog is open. OK
                                ' keeps the change and writes it to GalaxyTrackCoreUI.xml, and the
                                ' status labels stay as they were.
                                App.Configuration.StationViewOrder = "1,2"
                                CType(form, frmOptions).btnOK.PerformClick()
                              End Sub)
    mForm.mnuToolsOptions.PerformClick()
    Assert.Equal("1,2", App.Configuration.StationViewOrder)
    Assert.Equal(running, labels())
    Assert.Contains("<add key=""StationViewOrder"" value=""1,2"" />", IO.File.ReadAllText(IO.Path.Combine(EmbeddedAssemblies.AppDataPaths.GetAppDataFolder(), "GalaxyTrackCoreUI.xml")))

    OpeningWindows.WhenOpened(Function(form) TypeOf form Is frmOptions,
                              Sub(form)
                                ' Cancel must discard a change made while the dialog was open,
                                ' restoring "1,2".
                                App.Configuration.StationViewOrder = "9"
                                CType(form, frmOptions).btnCancel.PerformClick()
                              End Sub)
    mForm.mnuToolsOptions.PerformClick()
    Assert.Equal("1,2", App.Configuration.StationViewOrder)
  End Sub

  <Fact>
  Public Sub AboutShowsTheProgramsNameAndVersion()
    ' The click returns with the About box still open, so it is found among the open forms and
    ' closed with its own OK button.
    mForm.mnuHelpAbout.PerformClick()
    Dim about As AboutBox = Application.OpenForms.OfType(Of AboutBox)().Single()
    ' The title and version are the running program's (the test runner's here).
    Dim program As Reflection.AssemblyName = Reflection.Assembly.GetEntryAssembly().GetName()
    Assert.Equal("About " & program.Name, about.Text)
    Assert.Contains("Version " & program.Version.ToString(), about.lblInfo.Text)
    about.btnOK.PerformClick()
  End Sub
End Class
