' Hosts the Windows Forms application through the Visual Basic application framework.
' StartApplication creates the one shared instance and runs it, and the framework then calls
' OnInitialize, OnStartup and OnCreateMainForm. Later launches are routed back into this process,
' where BringToFront activates the existing main form.
Imports Microsoft.VisualBasic.ApplicationServices

Namespace EmbeddedAssemblies
Friend NotInheritable Class AppStarter
    Inherits WindowsFormsApplicationBase

    Private Shared _instance As AppStarter

    Public Sub New()
        MyBase.New(AuthenticationMode.Windows)
        Me.EnableVisualStyles = True
        Me.SaveMySettingsOnExit = True
        ' A later launch starts no second copy of the application, and raises
        ' OnStartupNextInstance in this process instead.
        Me.IsSingleInstance = True
        ' The application ends when the main form closes, even while other forms stay open.
        Me.ShutdownStyle = ShutdownMode.AfterMainFormCloses
    End Sub

    <STAThread>
    Public Shared Sub StartApplication(ByVal args As String())
        _instance = New AppStarter()
        _instance.Run(args)
    End Sub

    Public Shared ReadOnly Property Instance As AppStarter
        Get
            Return _instance
        End Get
    End Property

    Public Shared Sub BringToFront()
        ' Needs _instance to have been set by StartApplication first. When called from another
        ' thread, it queues itself onto the form's UI thread with BeginInvoke and returns.
        If _instance.MainForm IsNot Nothing Then
            If _instance.MainForm.InvokeRequired Then
                _instance.MainForm.BeginInvoke(New MethodInvoker(AddressOf BringToFront))
                Return
            End If
            _instance.MainForm.Activate()
        End If
    End Sub

    Public Shared Function IsStartupAllowed() As Boolean
        ' Returns False when Windows was started in safe mode.
        Return SystemInformation.BootMode = BootMode.Normal
    End Function

    Protected Overrides Sub OnCreateMainForm()
        Me.MainForm = New GalaxyTrack_Core_UI.frmMain()
    End Sub

    Protected Overrides Sub OnCreateSplashScreen()
    End Sub

    Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
        Threading.Thread.CurrentThread.Name = "MAIN_THREAD_NAME"
        ' An affinity mask of 1 keeps every thread of this process on the first processor only.
        Process.GetCurrentProcess().ProcessorAffinity = New IntPtr(1)
        Return MyBase.OnInitialize(commandLineArgs)
    End Function

    Protected Overrides Function OnStartup(ByVal eventArgs As ApplicationServices.StartupEventArgs) As Boolean
        Return MyBase.OnStartup(eventArgs)
    End Function

    ''' <summary>
    ''' A second launch brings the running window forward.
    ''' </summary>
    Protected Overrides Sub OnStartupNextInstance(ByVal eventArgs As ApplicationServices.StartupNextInstanceEventArgs)
        MyBase.OnStartupNextInstance(eventArgs)
        BringToFront()
    End Sub

    Protected Overrides Function OnUnhandledException(ByVal e As ApplicationServices.UnhandledExceptionEventArgs) As Boolean
        MessageBox.Show("An unexpected error occurred: " & e.Exception.Message, "Application error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return MyBase.OnUnhandledException(e)
    End Function
End Class
End Namespace
