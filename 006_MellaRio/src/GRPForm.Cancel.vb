' Cancel button handler clears CloseHalt, then closes the form reporting a Cancel dialog result.
Option Strict Off
Imports MySqlConnector


Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

	Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
		CloseHalt = False
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub
End Class
