Namespace GalaxyTrack_Core_UI
''' <summary>
''' Edits the UI's settings (App.Configuration); OK writes them to the settings file. The caller
''' reloads the settings afterwards, which also undoes edits left by Cancel.
''' </summary>
Public Class frmOptions

    Public Shared Function GetInstance() As frmOptions
        Return New frmOptions()
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        pgSettings.SelectedObject = App.Configuration
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        App.Configuration.Write()
    End Sub

End Class
End Namespace
