' Shows the license expiration date and the license file path, and refreshes both whenever the
' license monitor raises UpdatedLicense; a button opens the license details dialog.
Namespace Licensing
Public Class ControlLicenseExpired

    Private Sub ControlLicenseExpired_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Subscribes to the shared event at load, then fills the fields at once so they are
        ' correct before the first update arrives.
        AddHandler DortaTra.Database.Licensing.LicenseMonitor.UpdatedLicense, AddressOf LicenseMonitor_UpdatedLicense
        UpdateFields()
    End Sub

    Private Sub btnShowLicense_Click(sender As Object, e As EventArgs) Handles btnShowLicense.Click
        ' Opens a modal dialog with invalid-license details that does not close on its own when a
        ' valid license appears; Using disposes it afterwards.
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
        ' Holds the expiration text that goes into lblExpirationDate.
        Dim MyOperatorName As String
        Dim status = DortaTra.Database.Licensing.LicenseMonitor.CurrentLicense
        ' AndAlso reads status.License only after HasLicense returns True. With no license, or
        ' with expiration disabled, the label shows the ExpirationDateNever text.
        If status.HasLicense() AndAlso status.License.ExpirationDateEnabled Then
            ' ToShortDateString formats the date with the current culture's short date pattern.
            MyOperatorName = status.License.ExpirationDate.ToShortDateString()
        Else
            MyOperatorName = Core.Strings.ExpirationDateNever
        End If
        lblExpirationDate.Text = MyOperatorName
        lblLicenseFileDir.Text = Deployment.DeploymentServices.DefaultApplicationLicensePath
    End Sub

End Class
End Namespace
