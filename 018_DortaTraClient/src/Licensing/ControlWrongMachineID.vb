' Compares the hardware IDs the licensing service requires with those stored in the current
' license by filling labels. Load fills them once and subscribes to license updates, and each
' update refills them through the same routine; a button opens the license dialog.
Imports Bribelio.DotNet.Win32
Imports Bribelio.DotNet.Win32.Adapters
Imports DortaTra.Database.Licensing
Imports DortaTra.Core

Namespace Licensing
Public Class ControlWrongMachineID
    Private Sub ControlWrongMachineID_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Subscribing here lets later license changes refresh the labels without reloading the
        ' control.
        AddHandler LicenseMonitor.UpdatedLicense, AddressOf LicenseMonitor_UpdatedLicense

        UpdateFields()
    End Sub

    'Show the license input window
    Private Sub btnShowLicense_Click(sender As Object, e As EventArgs) Handles btnShowLicense.Click
        Using frm As New FormLicenseInfo
        frm.ShowInvalidLicenseInfo = True
        ' Keeps the dialog open once a valid license is found; ShowDialog blocks until the user
        ' closes it, then Using disposes it.
        frm.CloseWhenValidLicenseFound = False
        frm.StartPosition = FormStartPosition.WindowsDefaultLocation

        frm.ShowDialog()
        End Using
    End Sub


    Private Sub LicenseMonitor_UpdatedLicense(sender As Object, e As EventArgsLicenseStatus)
        UpdateFields()
    End Sub

    Private Sub UpdateFields()
        lblRequiredHaspID.Text = Eval.IIf(LicenseServices.HaspID.Length > 0, LicenseServices.HaspID, Strings.NotApplicableAbbreviation)
        lblRequiredMachineID.Text = Eval.IIf(LicenseServices.MachineID.Length > 0, LicenseServices.MachineID, Strings.NotApplicableAbbreviation)

        Dim status As LicenseStatus = LicenseMonitor.CurrentLicense

        If status.HasLicense() Then
            ' Both is shown only when the license names a hasp ID and a machine ID; one or neither
            ' gives Either.
            If (status.License.HaspID.Length > 0) AndAlso (status.License.MachineID.Length > 0) Then
                lblLicenseIDMatch.Text = Strings.Both
            Else
                lblLicenseIDMatch.Text = Strings.Either
            End If


            lblLicenseFileHaspID.Text = Eval.IIf(status.License.HaspID.Length > 0, status.License.HaspID, Strings.NotApplicableAbbreviation)
            lblLicenseFileMachineID.Text = Eval.IIf(status.License.MachineID.Length > 0, status.License.MachineID, Strings.NotApplicableAbbreviation)
        Else
            lblLicenseFileMachineID.Text = Strings.ProductTypeUnknown
        End If
    End Sub

End Class
End Namespace
