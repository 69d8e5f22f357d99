Imports CoreService = GalaxyTrack_Core_Beldatra.GalaxyTrackCoreService

''' <summary>
''' The tests share one process, so one data folder (XDG_DATA_HOME, set by the test command).
''' </summary>
Friend Module TestData
  ''' <summary>Deletes the station database and lets the service's EnsureDatabase make it anew.</summary>
  Friend Sub ResetStationDatabase()
    IO.File.Delete(Holders.DatabaseHelper.GetSqlCeDatabasePath())
    Assert.True(CoreService.EnsureDatabase())
  End Sub

  ''' <summary>
  ''' Runs Call on another thread while this one keeps handling the forms' messages: the service in
  ''' this process hands the monitor's window its events on this thread.
  ''' </summary>
  Friend Function OffUIThread(Of T)([Call] As Func(Of T)) As T
    Dim task As Task(Of T) = Threading.Tasks.Task.Run([Call])
    WaitFor(Function() task.IsCompleted, 70000)
    Return task.Result
  End Function

  ''' <summary>Waits up to TimeoutMS for Condition, letting forms handle their messages meanwhile.</summary>
  Friend Sub WaitFor(Condition As Func(Of Boolean), Optional TimeoutMS As Integer = 20000)
    Dim watch As Stopwatch = Stopwatch.StartNew()
    Do Until Condition()
      If watch.ElapsedMilliseconds > TimeoutMS Then Throw New TimeoutException("Condition not met in time")
      Application.DoEvents()
      Threading.Thread.Sleep(50)
    Loop
  End Sub
End Module

''' <summary>
''' Handles the next window that opens while a dialog of the program runs modally.
''' </summary>
Friend Module OpeningWindows
  ''' <summary>Exceptions raised while handling a window, for the test to check.</summary>
  Friend ReadOnly Failures As New List(Of String)

  ''' <summary>
  ''' The forms log the entry assembly's version, and a test runner's domain has none: running this
  ''' assembly's empty Main once makes it the entry assembly.
  ''' </summary>
  Friend Sub EnsureEntryAssembly()
    If Reflection.Assembly.GetEntryAssembly() Is Nothing Then AppDomain.CurrentDomain.ExecuteAssembly(GetType(EntryPoint).Assembly.Location)
  End Sub

  ''' <summary>Runs Action, on the UI thread, on the next visible form that Matches.</summary>
  Friend Sub WhenOpened(Matches As Func(Of Form, Boolean), Action As Action(Of Form))
    Dim timer As New Timer With {.Interval = 100}
    AddHandler timer.Tick, Sub()
                             Dim form As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso Matches(f))
                             If form IsNot Nothing Then
                               timer.Stop()
                               timer.Dispose()
                               Try
                                 Action(form)
                               Catch ex As Exception
                                 ' A failure must not leave a modal window waiting for a user.
                                 Failures.Add(ex.ToString())
                                 form.Close()
                               End Try
                             End If
                           End Sub
    timer.Start()
  End Sub

  ''' <summary>Answers the next message box with the button Answer and keeps its text in Shown.</summary>
  Friend Sub AnswerMessageBox(Answer As String, Shown As List(Of String))
    WhenOpened(Function(form) form.GetType().Name = "MessageBoxForm",
               Sub(box)
                 Shown.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                 box.Controls.OfType(Of Button)().Single(Function(button) button.Text = Answer).PerformClick()
               End Sub)
  End Sub
End Module

Public Module EntryPoint
  Public Sub Main()
  End Sub
End Module
