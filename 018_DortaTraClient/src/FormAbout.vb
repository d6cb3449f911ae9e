Imports System.IO
Imports DortaTra.Core
Imports DortaTra.Database.Licensing
Imports Bribelio.WinForms

Public Class FormAbout
    Private Sub FormAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set form title string
        Me.Text = String.Format(Me.Text, AppInfo.ProductName)

        ' Initialize all of the text displayed on the About Box.
        ' At runtime, we use the AssemblyInfo values to set the title, version info, etc.
        Me.lblVersion.Text = AppInfo.VerString(True)

        Me.lblCopyright.Text = AppInfo.Copyright
        Me.lnkCompany.Text = AppInfo.CompanyName
        ' The link area covers the full company text, so the whole label is clickable however long
        ' the name is.
        Me.lnkCompany.LinkArea = New LinkArea(0, Me.lnkCompany.Text.Length)

        UpdateLicenseFields()

        Dim licenseFilePath = Path.Combine(Application.StartupPath, "License.rtf")

        If File.Exists(licenseFilePath) Then
            Dim fileReader As StreamReader = Nothing
            Try
                fileReader = File.OpenText(licenseFilePath)
                ' Content that is not valid RTF throws here and lands in the catch, leaving the
                ' text box unchanged.
                Me.txtLicense.Rtf = fileReader.ReadToEnd()
                fileReader.Close()
            Catch ex As Exception
                ' If something bad happened, then just forget about the whole thing;
                ' we don't want to muck up the UI with System.IO.File exceptions.
                Logging.DiagnosticServices.Log(ex)
                If fileReader IsNot Nothing Then fileReader.Close()
            End Try
        End If

        ' An empty identifier is shown as the not-applicable abbreviation rather than as a blank
        ' field.
        Me.txtHaspID.Text = Eval.IIf(LicenseServices.HaspID.Length > 0, LicenseServices.HaspID, Strings.NotApplicableAbbreviation)
        Me.txtMachineID.Text = Eval.IIf(LicenseServices.MachineID.Length > 0, LicenseServices.MachineID, Strings.NotApplicableAbbreviation)

        ' This subscription is paired with the removal in the Closed handler, which stops the
        ' monitor from calling into a closed form.
        AddHandler LicenseMonitor.UpdatedLicense, AddressOf LicenseMonitor_UpdatedLicense
    End Sub

    Private Sub FormAbout_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        RemoveHandler LicenseMonitor.UpdatedLicense, AddressOf LicenseMonitor_UpdatedLicense
    End Sub

    Private Sub lnkLicense_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkLicense.LinkClicked
        ' The dialog stays open even after it finds a valid license, and it is disposed explicitly
        ' because ShowDialog does not dispose it.
        With New Licensing.FormLicenseInfo
            .ShowInvalidLicenseInfo = True
            .CloseWhenValidLicenseFound = False
            .ShowDialog()
            .Dispose()
        End With
    End Sub

    Private Sub lnkCompany_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCompany.LinkClicked
        System.Diagnostics.Process.Start("http://www.company-site.example")
    End Sub

    Private Sub m_fontController_UpdatingFont(ByVal sender As Object, ByVal e As Bribelio.WinForms.CancelControlEventArgs) Handles m_fontController.UpdatingFont
        ' Font updates are cancelled only for the license text box.
        If e.Control Is Me.txtLicense Then
            e.Cancel = True
        End If
    End Sub
    Private Sub LicenseMonitor_UpdatedLicense(ByVal sender As Object, ByVal e As EventArgsLicenseStatus)
        UpdateLicenseFields()
    End Sub
    Private Sub UpdateLicenseFields()
        Dim licenseStatus = LicenseMonitor.CurrentLicense
        If licenseStatus.HasLicense() Then
            Me.lnkLicense.Text = licenseStatus.License.LicenseType.ToString()
        Else
            Me.lnkLicense.Text = Strings.AboutBoxLicenseNotFound
        End If
    End Sub
End Class
