' Shows where the license file is expected and keeps that label current by refreshing it whenever
' the license monitor raises UpdatedLicense; a button opens the license details dialog.
Imports System.Windows.Forms
Imports System.Drawing

Namespace Licensing
Public Class ControlInvalidLicenseFile

    Private Sub ControlInvalidLicenseFile_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Subscribes to a shared event at load, then fills the fields at once so the label is
        ' right before the first update arrives.
        AddHandler DortaTra.Database.Licensing.LicenseMonitor.UpdatedLicense, AddressOf LicenseMonitor_UpdatedLicense
        UpdateFields()
    End Sub

    Private Sub btnShowLicense_Click(sender As Object, e As EventArgs) Handles btnShowLicense.Click
        ' The Using block disposes the dialog after ShowDialog returns, and
        ' CloseWhenValidLicenseFound set to False keeps it open even when a valid license appears.
        Using form As New Licensing.FormLicenseInfo()
        form.ShowInvalidLicenseInfo = True
        form.CloseWhenValidLicenseFound = False
        form.StartPosition = FormStartPosition.WindowsDefaultLocation
        form.ShowDialog()
        End Using
    End Sub

#Region "LicenseMonitor Events"

    Private Sub LicenseMonitor_UpdatedLicense(sender As Object, e As DortaTra.Database.Licensing.EventArgsLicenseStatus)
        UpdateFields()
    End Sub

#End Region

    Private Sub UpdateFields()
        Dim status = DortaTra.Database.Licensing.LicenseMonitor.CurrentLicense
        ' Only the default license path is displayed; the status read above does not change what
        ' this control shows.
        lblLicenseFileDir.Text = Deployment.DeploymentServices.DefaultApplicationLicensePath
    End Sub

End Class
End Namespace
