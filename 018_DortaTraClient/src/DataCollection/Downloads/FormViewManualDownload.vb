' Hosts the manual data download screen as an IFormView, giving the shell its controller, the form
' itself and a companion task panel. When the controller reports the view was shown, the form
' raises UpdateCommand once for each of six standard commands, disabling them all. Download and
' import requests arrive from the form's own buttons or from the task panel. Both sources feed the
' same two private routines, which check the license and the user's authority before opening a
' modal wizard. Two extra buttons hand off directly to shared ApexZ download routines.
#Region "Imports"

Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports DortaTra.Client.Preferences
Imports DortaTra.Client.Viewing
Imports DortaTra.WpfForms.ApexZ

#End Region

Namespace DataCollection.Downloads

Public Class FormViewManualDownload
    Implements IFormView

#Region "Events"

    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

#End Region

#Region "Fields"

    ''' <summary>
    ''' Built with a reference to this form; declared WithEvents so the ShowedView handler below is
    ''' wired automatically.
    ''' </summary>
    Private WithEvents m_ctlView As New ViewController(Me)
    ''' <summary>
    ''' Created together with the form and exposed through TaskPanel; its command events lead to the
    ''' same routines as the form's buttons.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As New FormPanelManualDownload

#End Region

#Region "Form Events"

    Private Sub FormViewManualDownload_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnDownload_Click(sender As System.Object, e As System.EventArgs) Handles btnDownload.Click

        Me.OnDownloadData()

    End Sub

    Private Sub btnImport_Click(sender As System.Object, e As System.EventArgs) Handles btnImport.Click

        Me.OnImportData()

    End Sub

#End Region

#Region "m_ctlView Events"

    ''' <summary>
    ''' Runs on every ShowedView, so the six commands are disabled again each time this view becomes
    ''' current, whatever an earlier view left enabled.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(sender As Object, _
                                     e As EventArgsViewLink) Handles m_ctlView.ShowedView

        Dim args As EventArgsViewCommand

        'New (em)
        args = New EventArgsViewCommand(ViewCommandType.New, False)
        RaiseEvent UpdateCommand(Me, args)
        'Setup (em)
        args = New EventArgsViewCommand(ViewCommandType.Setup, False)
        RaiseEvent UpdateCommand(Me, args)
        'Delete (em)
        args = New EventArgsViewCommand(ViewCommandType.Delete, False)
        RaiseEvent UpdateCommand(Me, args)
        'Save (e)
        args = New EventArgsViewCommand(ViewCommandType.SaveAs, False)
        ' The Save entry is sent as ViewCommandType.SaveAs.
        RaiseEvent UpdateCommand(Me, args)
        'Print (e)
        args = New EventArgsViewCommand(ViewCommandType.Print, False)
        RaiseEvent UpdateCommand(Me, args)
        'PrintPreview (e)
        args = New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
        RaiseEvent UpdateCommand(Me, args)

    End Sub

#End Region

#Region "m_frmTaskPanel Events"

    ''' <summary>
    ''' Routing through OnDownloadData gives the panel command the same license and authority gate
    ''' as the button.
    ''' </summary>
    Private Sub m_frmTaskPanel_CommandDownloadData(sender As Object, _
                                                   e As EventArgs) Handles m_frmTaskPanel.CommandDownloadData

        Me.OnDownloadData()

    End Sub

    ''' <summary>
    ''' Shares OnImportData with the Import button, so both paths apply the same checks.
    ''' </summary>
    Private Sub m_frmTaskPanel_CommandImportData(sender As Object, _
                                                 e As EventArgs) Handles m_frmTaskPanel.CommandImportData

        Me.OnImportData()

    End Sub

#End Region

#Region "IViewCommands Support"

    Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
        Get
            Return Me.m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form() As Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property TaskPanel As IFormPanel Implements IFormView.TaskPanel
        Get
            Return Me.m_frmTaskPanel
        End Get
    End Property

#End Region

#Region "Download/Import Support"

    Private Sub OnDownloadData()

        ' AndAlso short-circuits, so the authority check runs only after the license validates. If
        ' either check returns False, nothing opens and this routine shows no message itself.
        If (DortaTra.Database.Licensing.LicenseMonitor.Validate AndAlso _
           Security.SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.User)) Then

            ' ShowDialog blocks until the wizard closes, and Using then disposes it, so a new
            ' wizard instance is created on every request.
            Using frmDownloadData As New FormDataDownloadWizard
            frmDownloadData.ShowDialog()
            End Using

        End If

    End Sub

    Private Sub OnImportData()

        ' Same two-step gate as downloading.
        If (DortaTra.Database.Licensing.LicenseMonitor.Validate AndAlso _
           Security.SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.User)) Then

            Using frmImportData As New FormDataImportWizard
            frmImportData.ShowDialog()
            End Using

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Downloads saved data from ApexZ instruments.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DownloadApexData_Click(sender As Object, e As EventArgs) Handles DownloadApexData.Click

        ' Passes the application's main form from AppInfo rather than this view.
        ApexDataDownload.DownloadData(AppInfo.MainForm)

    End Sub

    Private Sub DownloadAuditTrail_Click(sender As Object, e As EventArgs) Handles DownloadAuditTrail.Click
        ' Like the ApexZ data download, it receives AppInfo.MainForm.
        ApexAuditTrailDownload.DownloadAuditTrail(AppInfo.MainForm)

    End Sub
End Class

End Namespace
