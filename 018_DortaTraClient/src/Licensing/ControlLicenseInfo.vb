' Shows the current license's details in a set of labels and a text box, reading them from the
' shared license monitor's current status. The control fills them once when it loads and again
' each time the monitor raises its update event. All values are derived inside UpdateFields from a
' single status snapshot. Most fields fall back to the not-applicable abbreviation when there is
' no license or the value is empty.
Imports DortaTra.Core

Namespace Licensing
Public Class ControlLicenseInfo

    Private Sub ControlLicenseInfo_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The event is subscribed before the first fill, so any license change after loading also
        ' refreshes the display.
        AddHandler DortaTra.Database.Licensing.LicenseMonitor.UpdatedLicense,
            AddressOf LicenseMonitor_UpdatedLicense

        UpdateFields()

    End Sub

    ''' <summary>
    ''' The event arguments are ignored and CurrentLicense is read again, so the display follows the
    ''' monitor's status at the time of the call.
    ''' </summary>
    Private Sub LicenseMonitor_UpdatedLicense(sender As Object, e As DortaTra.Database.Licensing.EventArgsLicenseStatus)

        UpdateFields()

    End Sub

    Private Sub UpdateFields()

        ' The status is captured once so that every field below is read from the same status
        ' object.
        Dim status As DortaTra.Database.Licensing.LicenseStatus =
            DortaTra.Database.Licensing.LicenseMonitor.CurrentLicense

        Dim temp As String = String.Empty

        Dim haspId As String = String.Empty
        Dim computerId As String = String.Empty


        If status.HasLicense() Then


            computerId = status.License.MachineID

            ' LicenseIdString wins when it is non-empty; otherwise HaspID is shown, and an empty
            ' HaspID then becomes the not-applicable abbreviation.
            haspId = Eval.IIf(status.License.LicenseIdString.Length > 0, status.License.LicenseIdString, status.License.HaspID)

        End If

        lblLicenseIdHasp.Text =
            Eval.IIf(haspId.Length > 0, haspId, Strings.NotApplicableAbbreviation)

        lblLicenseIdMachine.Text =
            Eval.IIf(computerId.Length > 0, computerId, Strings.NotApplicableAbbreviation)

        temp = String.Empty

        If status.HasLicense Then
            temp = status.License.LicenseType.ToString()
        End If

        lblLicenseType.Text =
            Eval.IIf(temp.Length > 0, temp, Strings.NotApplicableAbbreviation)


        temp = String.Empty

        If status.HasLicense Then

            ' With expiration disabled, the "never" text is shown instead of a date, so the
            ' not-applicable abbreviation appears only when there is no license.
            If status.License.ExpirationDateEnabled Then

                temp = status.License.ExpirationDate.ToShortDateString()

            Else

                temp = Strings.ExpirationDateNever

            End If

        End If

        lblExpirationDate.Text =
            Eval.IIf(temp.Length > 0, temp, Strings.NotApplicableAbbreviation)


        temp = String.Empty

        Dim customerName As String = String.Empty
        Dim workOrderNumber As String = String.Empty
        Dim runTime As String = String.Empty
        Dim swVersion As String = String.Empty
        Dim licenseFilePath As String = String.Empty

        If status.HasLicense Then

            temp = status.License.Product.ToString()
            customerName = status.License.CustomerName
            workOrderNumber = status.License.WorkOrderNumber
            runTime = status.License.RunTime
            swVersion = status.License.SoftwareVersion
            ' The path is kept only for file-sourced licenses; for any other source the text box
            ' shows the not-applicable abbreviation.
            If status.License.LicenseSource = DortaTra.Database.Licensing.LicenseSettings.LicenseSourceType.File Then
                licenseFilePath = status.License.LicenseFilePath
            End If

        End If

        ' Unlike the labels around it, the product label has no not-applicable fallback, so it is
        ' blank when there is no license.
        lblProduct.Text = temp

        lblCustomerName.Text =
        Eval.IIf(customerName.Length > 0, customerName, Strings.NotApplicableAbbreviation)

        lblWorkOrderNumber.Text =
        Eval.IIf(workOrderNumber.Length > 0, workOrderNumber, Strings.NotApplicableAbbreviation)

        lblRunTime.Text =
        Eval.IIf(runTime.Length > 0, runTime, Strings.NotApplicableAbbreviation)

        lblSWVersion.Text =
        Eval.IIf(swVersion.Length > 0, swVersion, Strings.NotApplicableAbbreviation)

        txtboxLicenseFilePath.Text =
        Eval.IIf(licenseFilePath.Length > 0, licenseFilePath, Strings.NotApplicableAbbreviation)

        temp = String.Empty

        Dim yes As String = Strings.Yes
        Dim no As String = Strings.No

        ' The option labels are written only when a license exists; without one they keep whatever
        ' text they held before, such as values from an earlier update.
        If status.HasLicense Then

            lblRealTimeCollectionEnabled.Text =
                IIf(status.License.SupportsRealTimeDataCollection(), yes, no)

            lblOpcServerEnabled.Text =
                IIf(status.License.IsOptionLicensed(DortaTra.Database.Licensing.LmsLicenseOptions.OPCDaServerOutput), yes, no)

            lblDataTablesEnabled.Text =
                IIf(status.License.IsOptionLicensed(DortaTra.Database.Licensing.LmsLicenseOptions.DataTables), yes, no)

            lblGraphsEnabled.Text =
                IIf(status.License.IsOptionLicensed(DortaTra.Database.Licensing.LmsLicenseOptions.Graphs), yes, no)

            lblParticleStdReportsEnabled.Text =
                IIf(status.License.IsOptionLicensed(DortaTra.Database.Licensing.LmsLicenseOptions.ParticleStdReports), yes, no)

            lblMapsEnabled.Text =
                IIf(status.License.IsOptionLicensed(DortaTra.Database.Licensing.LmsLicenseOptions.Maps), yes, no)

            lblRealTimeStatusEnabled.Text =
                IIf(status.License.IsOptionLicensed(DortaTra.Database.Licensing.LmsLicenseOptions.RealTimeStatus), yes, no)

            lblAlarmTriggersEnabled.Text =
                IIf(status.License.IsOptionLicensed(DortaTra.Database.Licensing.LmsLicenseOptions.AlarmTriggers), yes, no)

        End If

        temp = String.Empty

        If status.HasLicense Then

            ' The unlimited check comes first, so the numeric maximum is shown only for a limited
            ' license; without a license this label is left blank rather than showing the
            ' not-applicable abbreviation.
            If status.License.SupportsUnlimitedRealTimeInstruments() Then

                temp = Strings.MaxRealTimeInstrumentsUnlimited

            Else

                temp = status.License.MaxRealTimeInstruments.ToString()

            End If

        End If

        lblMaxRealTimeInstruments.Text = temp

    End Sub

End Class
End Namespace
