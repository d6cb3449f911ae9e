' Options view that offers links to manual data download and, when the startup license allows it,
' to real-time data collection. On load it registers child view links under this view's own link
' entry. Each link click builds a ViewLink for the target form type and invokes it. When the view
' controller reports that the view was shown, the view disables the commands that don't apply
' here. The paired task panel is created with the view and returned through TaskPanel.
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.Database.Licensing

Namespace DataCollection
  Public Class FormViewIoOptions : Implements IFormView
    Public Sub New()
      InitializeComponent()
    End Sub

    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

    Private WithEvents m_ctlView As New ViewController(Me)
    Private WithEvents m_frmTaskPanel As New FormPanelIoOptions()

    Private Sub FormViewIoOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      ' noView is this view's own link entry, looked up by its view ID, and is the parent of both
      ' child links added below.
      Dim noView = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me))
      Dim vlink = New ViewLink(Strings.ViewManualDataDownload, 1, ViewLinkServices.GetViewID(GetType(Downloads.FormViewManualDownload)),
        Nothing, noView)
      ViewLinkServices.Items.Add(vlink)

      ' check the license.
      If LicenseMonitor.StartupLicense.SupportsRealTimeDataCollection() Then
        vlink = New ViewLink(Strings.ViewRealTimeDataCollection, 2, ViewLinkServices.GetViewID(GetType(RealTime.FormViewRealTime)),
          Nothing, noView)
        ViewLinkServices.Items.Add(vlink)
      Else
        ' Without the license, the real-time link is hidden and no view link is registered for
        ' that target.
        lnkRealTime.Visible = False
      End If
    End Sub

    Private Sub lnkManualDownload_LinkClicked(sender As Object, e As EventArgs) Handles lnkManualDownload.LinkClicked
      Dim link = New ViewLink(GetType(Downloads.FormViewManualDownload))
      If link IsNot Nothing Then
        link.Invoke()
      End If
    End Sub

    Private Sub lnkRealTime_LinkClicked(sender As Object, e As EventArgs) Handles lnkRealTime.LinkClicked
      ' check the license
      If LicenseMonitor.StartupLicense.SupportsRealTimeDataCollection() Then
        Dim link = New ViewLink(GetType(RealTime.FormViewRealTime))
        If link IsNot Nothing Then
          link.Invoke()
        End If
      End If
    End Sub

    Private Sub m_ctlView_ShowedView(sender As System.Object, e As EventArgsViewLink) Handles m_ctlView.ShowedView
      ' Each command is sent with False so that UpdateCommand listeners show it as unavailable
      ' while this view is shown.
      RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.[New], False))
      RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, False))
      RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, False))
      RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, False))
      RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, False))
      RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, False))
    End Sub

    Public ReadOnly Property Controller As ViewController Implements IFormView.Controller
      Get
        Return m_ctlView
      End Get
    End Property

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormView.Form
      Get
        Return Me
      End Get
    End Property

    Public ReadOnly Property TaskPanel As IFormPanel Implements IFormView.TaskPanel
      Get
        Return m_frmTaskPanel
      End Get
    End Property
  End Class
End Namespace
