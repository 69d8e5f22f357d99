Imports System.IO

''' <summary>
''' The monitor started as a user starts it (job U1): one instance, its version logged.
''' </summary>
Public Class UIProcessTests
  <Fact>
  Public Sub ASecondLaunchLeavesTheRunningMonitorAlone()
    ' A new data folder for each run gives the monitor an empty log, so the count of version lines
    ' below covers only these two launches, which share that folder.
    Dim dataHome As String = Path.Combine(Path.GetTempPath(), "gt-ui-" & Guid.NewGuid().ToString("N"))
    Dim start = Function() As Process
                  Dim info As New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalaxyTrackCoreUI.exe")) With {.UseShellExecute = False}
                  info.EnvironmentVariables("XDG_DATA_HOME") = dataHome
                  info.EnvironmentVariables("MONO_IOMAP") = "all"
                  Return Process.Start(info)
                End Function
    Dim log As String = Path.Combine(dataHome, "Logs", "GalaxyTrackCoreUI.log")
    Dim first As Process = start()
    Try
      ' Seeing the version line first means the first monitor is up before the second one starts,
      ' so the second has a running instance to find.
      TestData.WaitFor(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("[OnState] Version: 1.0.0.0 (GalaxyTrackCoreUI)"), 30000)
      Dim second As Process = start()
      Assert.True(second.WaitForExit(30000))
      Assert.Equal(0, second.ExitCode)
      Assert.False(first.HasExited)
      ' The second launch writes no version line of its own, so the shared log holds exactly one.
      Assert.Single(File.ReadAllLines(log), Function(line) line.Contains("Version:"))
    Finally
      ' Killing the monitor in Finally means a failed assertion does not leave it running.
      first.Kill()
    End Try
  End Sub
End Class
