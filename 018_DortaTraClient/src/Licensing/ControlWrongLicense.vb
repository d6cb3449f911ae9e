' Shows the product this application requires beside the product of the current license, and
' refreshes the latter whenever LicenseMonitor raises UpdatedLicense, subscribed on load. A button
' opens a modal license info dialog that stays open even if a valid license appears.
Imports DortaTra.Database.Licensing

Namespace Licensing
Public Class ControlWrongLicense

    Private Sub ControlWrongLicense_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblRequiredProduct.Text = ProductTypes.ThisApplication.ToString

        AddHandler LicenseMonitor.UpdatedLicense, AddressOf LicenseMonitor_UpdatedLicense
        UpdateFields()
    End Sub

    Private Sub btnShowLicense_Click(sender As Object, e As EventArgs) Handles btnShowLicense.Click
        Using f As New FormLicenseInfo
        f.ShowInvalidLicenseInfo = True
        ' Keeps the dialog open after a valid license is found, so the user can still read the
        ' details.
        f.CloseWhenValidLicenseFound = False
        f.StartPosition = FormStartPosition.WindowsDefaultLocation

        f.ShowDialog()
        End Using
    End Sub

    Private Sub LicenseMonitor_UpdatedLicense(sender As Object, e As EventArgsLicenseStatus)
        Call UpdateFields()
    End Sub

    Private Sub UpdateFields()
        Dim status As LicenseStatus = LicenseMonitor.CurrentLicense

        ' Without a license there is no product to read, so a placeholder string is shown instead.
        If status.HasLicense Then
            lblCurrentProduct.Text = status.License.Product.ToString

        Else
            lblCurrentProduct.Text = DortaTra.Core.Strings.ProductTypeUnknown
        End If
    End Sub

End Class
End Namespace
