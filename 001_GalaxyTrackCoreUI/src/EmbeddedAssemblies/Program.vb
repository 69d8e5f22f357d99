Namespace EmbeddedAssemblies
Friend Module Program
    <STAThread>
    Public Sub Main(ByVal args As String())
        ' The entry thread runs in a single-threaded apartment, which Windows Forms requires.
        AppStarter.StartApplication(args)
    End Sub
End Module
End Namespace
