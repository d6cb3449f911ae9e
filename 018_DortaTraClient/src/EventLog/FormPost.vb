Namespace EventLog
Public Class FormPost

	Private Sub FormPost_Load(ByVal sender As System.Object,
							  ByVal e As System.EventArgs) Handles MyBase.Load

		Me.txtMessage.Text = String.Empty

		' Log entries allow a maximum of 255 characters
		Me.txtMessage.MaxLength = 255

		Me.txtMessage.Focus()

	End Sub

	Private Sub btnOK_Click(ByVal sender As System.Object,
							ByVal e As System.EventArgs) Handles btnOK.Click

		' Reset dialog result until we succeed.
		Me.DialogResult = DialogResult.None

		' Validate Message
		Me.txtMessage.Text = Me.txtMessage.Text.Trim
		' The text is trimmed first, so whitespace alone counts as empty and the trimmed text is
		' what gets written.
		If Me.txtMessage.Text.Length <= 0 Then
			DortaTra.WinForms.MessageBox.Show(DortaTra.Core.Strings.ErrorLogPostMessageEmpty,
			WinForms.MessageBoxType.Error)
			Me.txtMessage.Focus()
			Exit Sub
		End If

		' Authenticate the current user
		If Security.SecurityWindowServices.AuthenticateCurrentUser = False Then
			' On failed authentication the dialog stays open with no message shown here.
			Exit Sub
		End If

		' Post to the Event Log
		DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Post,
													Me.txtMessage.Text, False)
		' Log successful, allow dialog closing
		Me.DialogResult = DialogResult.OK

	End Sub
End Class
End Namespace
