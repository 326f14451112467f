''' <summary>
''' Dialog whose DL_Button sets DialogResult to OK and Cancel_Button to Cancel, then closes so the
''' caller can read the choice.
''' </summary>
Public Class UpdateInfo
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles DL_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

	Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub


End Class
