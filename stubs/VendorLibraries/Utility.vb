' Stand-in for the maker's RenleTro.Utility helpers: ServiceMonitor and MinToSysTrayMgr.
Imports System.IO
Imports System.ServiceProcess
Imports RenleTro.Threading

Namespace RenleTro.Utility
  ''' <summary>
  ''' Watches a service and raises StatusChanged whenever its state changes (first on start).
  ''' Stand-in for the Windows service control manager: here the service runs under mono-service
  ''' with the lock file /tmp/(service name without spaces).lock, and it is Running while that file
  ''' names a live process, otherwise Stopped.
  ''' </summary>
  Public Class ServiceMonitor
    Inherits ThreadManager

    Public Delegate Sub StatusChangedDelegate(serviceName As String, status As ServiceControllerStatus)
    Public Event StatusChanged As StatusChangedDelegate

    Private Const PollIntervalMS As Integer = 1000
    Private ReadOnly mServiceName As String
    Private mStatus As ServiceControllerStatus

    Public Sub New(ServiceName As String)
      mServiceName = ServiceName
    End Sub

    Public Overrides ReadOnly Property Name As String
      Get
        Return "ServiceMonitor"
      End Get
    End Property

    Public ReadOnly Property Status As ServiceControllerStatus
      Get
        Return mStatus
      End Get
    End Property

    Public Sub StartMonitor()
      Start()
    End Sub

    Protected Overrides Sub ThreadMain()
      Do
        Dim current As ServiceControllerStatus = ReadStatus()
        If current <> mStatus Then
          mStatus = current
          RaiseEvent StatusChanged(mServiceName, current)
        End If
      Loop Until mExitThreadEvent.WaitOne(PollIntervalMS)
    End Sub

    Private Function ReadStatus() As ServiceControllerStatus
      Dim lockFile As String = Path.Combine("/tmp", mServiceName.Replace(" ", "") & ".lock")
      Try
        Dim pid As Integer = Integer.Parse(File.ReadAllText(lockFile).Trim())
        If Directory.Exists("/proc/" & pid) Then Return ServiceControllerStatus.Running
      Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is FormatException
      End Try
      Return ServiceControllerStatus.Stopped
    End Function
  End Class

  ''' <summary>
  ''' While Enabled, minimizing the form hides it behind a tray icon; clicking the icon brings the
  ''' form back.
  ''' </summary>
  Public Class MinToSysTrayMgr
    Private ReadOnly mForm As Form
    Private ReadOnly mIcon As New NotifyIcon()

    Public Property Enabled As Boolean

    Public Sub New(Owner As Form, Enabled As Boolean)
      mForm = Owner
      Me.Enabled = Enabled
      mIcon.Icon = Owner.Icon
      mIcon.Text = Owner.Text
      AddHandler Owner.Resize, AddressOf OnResize
      AddHandler mIcon.MouseClick, AddressOf OnIconClick
      AddHandler Owner.FormClosed, Sub() mIcon.Dispose()
    End Sub

    Private Sub OnResize(sender As Object, e As EventArgs)
      If Enabled AndAlso mForm.WindowState = FormWindowState.Minimized Then
        mIcon.Visible = True
        mForm.Hide()
      End If
    End Sub

    Private Sub OnIconClick(sender As Object, e As MouseEventArgs)
      mForm.Show()
      mForm.WindowState = FormWindowState.Normal
      mForm.Activate()
      mIcon.Visible = False
    End Sub
  End Class
End Namespace
