''' <summary>
''' Maps the checked radio button to the dialog result on Ok: first gives OK, second Cancel, third
''' Yes.
''' </summary>
Public Class FormReport

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        If RadioButton1.Checked Then Me.DialogResult = Windows.Forms.DialogResult.OK
        If RadioButton2.Checked Then Me.DialogResult = Windows.Forms.DialogResult.Cancel
        If RadioButton3.Checked Then Me.DialogResult = Windows.Forms.DialogResult.Yes
    End Sub
End Class
