''' <summary>
''' Shows the title with the application's assembly version on a second line when loaded, and closes
''' the window when OK is clicked.
''' </summary>
Public Class FormAbout

    Private Sub FormAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LabelTitle.Text = "DWG-kontrollanten" & vbCrLf & "Version " & My.Application.Info.Version.ToString
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Close()
    End Sub
End Class
