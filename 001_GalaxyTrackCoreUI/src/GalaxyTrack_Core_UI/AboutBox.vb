' On load, the form fills its caption and one label from My.Application.Info, and the OK handler
' only closes the form.
Namespace GalaxyTrack_Core_UI
''' <summary>
''' Shows the program's title, version and copyright.
''' </summary>
Public Class AboutBox

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Me.Text = "About " & My.Application.Info.Title
        lblInfo.Text = String.Format("{0}{3}Version {1}{3}{2}", My.Application.Info.Title, My.Application.Info.Version, My.Application.Info.Copyright, Environment.NewLine)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
End Namespace
