' Shows a license status dialog that displays one of six status panels, chosen from
' LicenseMonitor.CurrentLicense. On load it keeps the designer title as a format string, docks
' every panel hidden into pnlContainer, and shows the panel that matches the current status. The
' Refresh button runs validation, and so does timValidate when CloseWhenValidLicenseFound is set.
' Each UpdatedLicense event that follows either closes the dialog with OK or redraws the panels.
' Set both properties before the form loads.
Option Explicit On
Option Strict On

Imports DortaTra.Database.Licensing
Imports System.ComponentModel
Imports Bribelio.DotNet.Core
Imports DortaTra.Core

Namespace Licensing
Public Class FormLicenseInfo

    Private m_sFormTitleFormat As String
    Private m_controlLicenseInfo As ControlLicenseInfo
    Private m_controlLicenseNotFound As ControlLicenseNotFound
    Private m_controlWrongLicense As ControlWrongLicense
    Private m_controlLicenseExpired As ControlLicenseExpired
    Private m_controlInvalidLicenseFile As ControlInvalidLicenseFile
    Private m_controlWrongMachineID As ControlWrongMachineID
    Private m_bShowInvalidLicenseInfo As Boolean = False
    Private m_bCloseWhenValidLicenseFound As Boolean = True

    Private Sub FormLicenseInfo_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' UpdateForm formats this title with one argument, so the designer text serves as the
        ' format string.
        m_sFormTitleFormat = Me.Text

        'Create the controls.
        m_controlLicenseInfo = New ControlLicenseInfo()
        ' UpdateForm sets Visible on all six fields, so every panel must exist before it first
        ' runs.
        AddLicenseControl(m_controlLicenseInfo)
        m_controlLicenseNotFound = New ControlLicenseNotFound()
        AddLicenseControl(m_controlLicenseNotFound)
        m_controlWrongLicense = New ControlWrongLicense()
        AddLicenseControl(m_controlWrongLicense)
        m_controlLicenseExpired = New ControlLicenseExpired()
        AddLicenseControl(m_controlLicenseExpired)
        m_controlInvalidLicenseFile = New ControlInvalidLicenseFile()
        AddLicenseControl(m_controlInvalidLicenseFile)
        m_controlWrongMachineID = New ControlWrongMachineID()
        AddLicenseControl(m_controlWrongMachineID)

        'Update the UI.
        Me.UpdateForm()

        'Monitor changes to the license.
        AddHandler LicenseMonitor.UpdatedLicense, AddressOf Me.LicenseMonitor_UpdatedLicense

        'Make sure the license is valid (and close this form if it is after we open it)
        If (m_bCloseWhenValidLicenseFound) Then
            ' The timer keeps validating, so a license installed while the dialog is open closes
            ' it without a click.
            Me.timValidate.Start()
        End If

        If (LicenseMonitor.CurrentLicense.IsNotValid()) Then
            If (Me.Owner IsNot Nothing) Then
                Me.Owner.Activate()
            End If
            Me.Activate()
        End If
    End Sub

    'Check for validation.
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        LicenseMonitor.Validate()
    End Sub
    Private Sub timValidate_Tick(sender As Object, e As EventArgs) Handles timValidate.Tick
        LicenseMonitor.Validate()
    End Sub
    ''' <summary>
    ''' Setting DialogResult closes a modally shown form, so the return skips redrawing a form that
    ''' is about to close.
    ''' </summary>
    Private Sub LicenseMonitor_UpdatedLicense(sender As Object, e As EventArgsLicenseStatus)

        'Is the license good?
        If (m_bCloseWhenValidLicenseFound AndAlso LicenseMonitor.CurrentLicense.IsValid()) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Return
        End If

        'Update the form with the new license.
        Me.UpdateForm()
    End Sub

    Public Property ShowInvalidLicenseInfo() As Boolean
        Get
            Return m_bShowInvalidLicenseInfo
        End Get
        Set(value As Boolean)
            m_bShowInvalidLicenseInfo = value
        End Set
    End Property
    Public Property CloseWhenValidLicenseFound() As Boolean
        Get
            Return m_bCloseWhenValidLicenseFound
        End Get
        Set(value As Boolean)
            m_bCloseWhenValidLicenseFound = value
        End Set
    End Property
    ''' <summary>
    ''' The panels overlap and fill the container, so visibility alone decides which one is seen. A
    ''' null control is ignored.
    ''' </summary>
    Private Sub AddLicenseControl(control As UserControl)

        If (control IsNot Nothing) Then
            control.Visible = False
            control.Location = New Point(0, 0)
            control.Dock = DockStyle.Fill
            Me.pnlContainer.Controls.Add(control)
        End If
    End Sub
    Private Sub UpdateForm()

        'Turn them all off.
        m_controlLicenseInfo.Visible = False
        m_controlLicenseNotFound.Visible = False
        m_controlWrongLicense.Visible = False
        m_controlLicenseExpired.Visible = False
        m_controlInvalidLicenseFile.Visible = False
        m_controlWrongMachineID.Visible = False

        'Now turn on the one that we want.
        Dim licenseStatus = LicenseMonitor.CurrentLicense
        ' Only the first failing reason in this order is shown. For example, a file that was read
        ' but has both a mismatched machine ID and an expired date shows the wrong-machine panel.
        ' If every check passes but the license is still not valid, no panel shows.
        If (licenseStatus.IsValid() OrElse (m_bShowInvalidLicenseInfo AndAlso licenseStatus.HasLicense())) Then
            m_controlLicenseInfo.Visible = True
        ElseIf (Not licenseStatus.HasLicense()) Then
            m_controlLicenseNotFound.Visible = True
        ElseIf (Not licenseStatus.ValidLicenseFileRead()) Then
            m_controlInvalidLicenseFile.Visible = True
        ElseIf (Not licenseStatus.MachineIDMatched()) Then
            m_controlWrongMachineID.Visible = True
        ElseIf (Not licenseStatus.License.Product.Equals(DortaTra.Database.Licensing.ProductTypes.ThisApplication)) Then
            m_controlWrongLicense.Visible = True
        ElseIf (licenseStatus.HasExpired()) Then
            m_controlLicenseExpired.Visible = True
        End If

        ' The title gets 1 while the license details are shown and -1 otherwise.
        Me.Text = String.Format(m_sFormTitleFormat, Eval.IIf(m_controlLicenseInfo.Visible, 1, -1))

    End Sub

End Class
End Namespace
