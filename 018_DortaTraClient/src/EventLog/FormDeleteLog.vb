' Deletes stored event log entries, either all of them or only those before a chosen date. On
' load, the form picks date mode and sets the picker to 31 days before now, shown in the culture's
' short date format. OK asks for confirmation, re-authenticates the current user, calls the
' database log service and reports the result, closing only on success.
Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.WinForms

Namespace EventLog
Public Class FormDeleteLog
    Private ReadOnly CultureShortDateFormat As String

    Public Sub New()
        InitializeComponent()
        ' Read once here so the picker shows only the date part, in the user's short date pattern.
        CultureShortDateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Sub

    Private Sub FormDeleteLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        radDeleteBefore.Checked = True
        dtpEndTime.Format = DateTimePickerFormat.Custom
        dtpEndTime.CustomFormat = CultureShortDateFormat
        dtpEndTime.Value = DateTime.Now.Subtract(New TimeSpan(31, 0, 0, 0))
    End Sub

    Private Sub radDeleteBefore_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radDeleteBefore.CheckedChanged
        ' The picker can be edited only in date mode, and its value is ignored when delete-all is
        ' chosen.
        dtpEndTime.Enabled = radDeleteBefore.Checked
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' None keeps the dialog
        ' open after a declined confirmation, failed authentication or failed deletion, and OK is
        ' set only after success.
        DialogResult = DialogResult.None

        btnOK.Focus()

        Dim msg As String = Strings.MessageOkToDeleteLog
        Dim response As DialogResult = MessageBox.Show(msg, MessageBoxType.Question)
        If DialogResult.Yes <> response Then
            Return
        End If

        ' Runs only after the user confirms, so declining never asks for credentials.
        If Not SecurityWindowServices.AuthenticateCurrentUser() Then
            Return
        End If

        Dim success As Boolean
        If radDeleteAll.Checked Then
            ' Delete all log entries in storage.
            success = DortaTra.Database.Database.LogServices.DeleteAll()
        Else ' radDeleteBefore.Checked 
            ' Delete log entries before the date chosen.
            success = DortaTra.Database.Database.LogServices.Delete(dtpEndTime.Value)
        End If

        If Not success Then
            msg = Strings.ErrorDeleteLogFailed
            MessageBox.Show(msg, MessageBoxType.Error)
            Return
        End If

        msg = Strings.MessageLogEntriesDeleted
        MessageBox.Show(msg, MessageBoxType.Information)

        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
