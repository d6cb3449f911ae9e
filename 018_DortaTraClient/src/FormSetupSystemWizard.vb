' Runs a setup wizard that prepares the main database and an optional run-on-startup setting, then
' reports the outcome through DialogResult. The database page copies either a bundled empty
' database or a user-chosen file to "main" in the startup folder. The logon page runs an admin
' console process to set auto-run. A page handler that sets e.Cancel keeps the user on that page.
' Closing, finishing or cancelling yields OK only when the finished page has been reached.
Imports System.IO
Imports System.Windows.Forms
Imports DortaTra.Core
Imports DortaTra.Database
Imports Bribelio.WinForms

Public Class FormSetupSystemWizard

    ' Fields
    Public DatabasePath As String

    Private Sub FormSetupSystemWizard_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The label's designer text is a format template whose {0} receives the product name.
        lblWelcome.Text = String.Format(lblWelcome.Text, AppInfo.ProductName)
    End Sub

    Private Sub FormSetupSystemWizard_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        ' The result depends on the page showing at close time, so closing the window from the
        ' finished page still counts as success.
        If wizMain.CurrentPage Is pgFinished Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub pgDatabaseOptions_GoingToNextPage(sender As Object, e As WizardNavigationEventArgs) Handles pgDatabaseOptions.GoingToNextPage
        Dim appRoot As String = Path.Combine(Application.StartupPath, "main")
        If File.Exists(appRoot & ".db3") Then
            Dim verifyResult As DialogResult = WinForms.MessageBox.Show(Core.Strings.MessageOkToOverwriteMainDatabase, WinForms.MessageBoxType.MessageBoxYesNoExclamation)
            ' Declining returns without setting e.Cancel, so the wizard still advances and the
            ' existing database is left untouched.
            If verifyResult <> DialogResult.Yes Then
                Exit Sub
            End If
        End If
        Try
            If radCreateEmptyDatabase.Checked Then
                Dim emptyDb As String = Path.Combine(Application.StartupPath, String.Format("empty_main{0}", ".db3"))
                DatabasePath = appRoot & ".db3"
                File.Copy(emptyDb, DatabasePath, overwrite:=True)
                ' The location table rows are reset only in the fresh copy, never in the bundled
                ' template.
                DortaTra.Database.Database.DatabaseServices.ResetLocationTableRows(DatabasePath)
            Else
                Dim importDbFile As String = txtImportDatabaseFile.Text
                ' A missing import file cancels navigation silently, with no message.
                If Not File.Exists(importDbFile) Then
                    e.Cancel = True
                    Exit Sub
                End If
                ' The import keeps its own extension, e.g. "backup.sqlite" becomes "main.sqlite"
                ' in the startup folder.
                DatabasePath = appRoot & Path.GetExtension(importDbFile)
                File.Copy(importDbFile, DatabasePath, overwrite:=True)
            End If
        Catch ex As Exception
            ' return to wizard
            WinForms.MessageBox.Show(ex.Message, WinForms.MessageBoxType.MessageBoxError)
            ' Any copy error is shown and navigation is cancelled, leaving the user on this page.
            e.Cancel = True
        End Try
    End Sub

    Private Sub pgLogonOptions_GoingToNextPage(ByVal sender As Object, ByVal e As WizardNavigationEventArgs) Handles pgLogonOptions.GoingToNextPage
        Dim proc As Process = Nothing
        Dim success As Boolean = False
        ' The console runs only when the box is checked, so the argument is always "true" here and
        ' unchecking changes nothing.
        If chkRunOnStartup.Checked Then
            Try
                ' run admin console to set logon option
                Dim processInfo As New ProcessStartInfo() _
                        With {.FileName = Path.Combine(Application.StartupPath, "DortaTra.AdminConsole.exe"),
                              .Arguments = "/AutoRunClientEnabled=" & Eval.IIf(chkRunOnStartup.Checked, "true", "false"),
                              .WindowStyle = ProcessWindowStyle.Hidden}
                proc = Process.Start(processInfo)
                ' If the process outlives the 10-second wait, reading ExitCode throws, and the
                ' catch treats that as failure.
                proc.WaitForExit(10000)
                success = (proc.ExitCode = 0)
            Catch
                success = False
            Finally
                If proc IsNot Nothing Then
                    proc.Dispose()
                End If
            End Try

            If Not success Then
                ' A missing executable, a nonzero exit code or a timeout all show the permission
                ' message and keep the user on the page.
                WinForms.MessageBox.Show(Core.Strings.ErrorPropertyNeedHigherWindowsPermissionToModify, WinForms.MessageBoxType.MessageBoxExclamation)
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub radCreateEmptyDatabase_CheckedChanged(sender As Object, e As EventArgs) Handles radCreateEmptyDatabase.CheckedChanged

        ' Both radio buttons share one handler, so switching either refreshes the import controls.
        radImportDatabase_CheckedChanged(sender, e)
    End Sub
    Private Sub radImportDatabase_CheckedChanged(sender As Object, e As EventArgs) Handles radImportDatabase.CheckedChanged

        Dim enable As Boolean = radImportDatabase.Checked
        txtImportDatabaseFile.Enabled = enable
        btnImportDatabase.Enabled = enable
    End Sub
    Private Sub btnImportDatabase_Click(sender As Object, e As EventArgs) Handles btnImportDatabase.Click

        dlgFileOpen.Filter = Core.Strings.DatabaseOpenMainFileFilter
        Dim result As DialogResult = dlgFileOpen.ShowDialog
        ' A path is taken only when the dialog returns OK with a non-empty file name.
        If result = DialogResult.OK AndAlso dlgFileOpen.FileName.Length > 0 Then
            txtImportDatabaseFile.Text = dlgFileOpen.FileName
        End If
    End Sub

    Private Sub wizMain_Finished(sender As Object, e As EventArgs) Handles wizMain.Finished
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' A modal form closes once DialogResult is set; a modeless one must be closed explicitly.
        If Not Me.Modal Then
            Me.Close()
        End If
    End Sub

    Private Sub wizMain_Canceled(sender As Object, e As EventArgs) Handles wizMain.Canceled
        ' Cancelling from the finished page is treated as finishing.
        If wizMain.CurrentPage Is pgFinished Then
            wizMain_Finished(sender, e)
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            If Not Me.Modal Then
                Me.Close()
            End If
        End If
    End Sub

End Class
