Imports DortaTra.Core

'==========================================================================================
'   Class:  FormViewAdmin
'
'   Description:
'   This form overview for all administrator-related functions.  It provides buttons 
'   to open multiple subforms in a multiple-document interface (MDI).  
'
'   Interfaces Inherited:
'       IFormView
'
'==========================================================================================
Imports DortaTra.Client.Alarming
Imports DortaTra.Client.Database
Imports DortaTra.Client.Instruments
Imports DortaTra.Client.Locations
Imports DortaTra.Client.Viewing
Imports DortaTra.Database.Licensing
''' <summary>
''' Administrator overview view. On load it registers links to each admin view, and it vetoes its
''' own display unless the current user holds Admin authority. Each time it is shown, it reports the
''' document commands as unavailable.
''' </summary>
Public Class FormViewAdmin
    Implements IFormView

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " IFormView Implementation "

    'Specify delegate for consistent event "signatures," though not strictly needed if the
    'event is raised using the relevant delegate type defined by .NET.
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

    'the view controller is responsible for this form
    Private WithEvents m_ctlView As New ViewController(Me)

    'the task panel controls which commands are available
    Private WithEvents m_frmTaskPanel As New FormPanelAdmin

#End Region

#Region " Form Event Handlers "

    '==========================================================================================
    'form loaded
    '==========================================================================================
    Private Sub FormViewAdmin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'get list of views
        Dim ctlLink As ViewLink
        ' Each admin view's link takes this view's own registered link as its parent.
        Dim lnkAdmin As ViewLink = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me))

        'add admin views to list of views
        ctlLink = New ViewLink(Strings.ViewAppProperties, ImageLists.Views.ImageIndex.Properties, ViewLinkServices.GetViewID(GetType(Properties.FormViewProperties)), Nothing, lnkAdmin)
        ' These links are added to the shared collection on every Load of this form, not once per
        ' application run.
        ViewLinkServices.Items.Add(ctlLink)

        ctlLink = New ViewLink(Strings.ViewUserAccounts, ImageLists.Views.ImageIndex.Users, ViewLinkServices.GetViewID(GetType(Security.FormViewUsers)), Nothing, lnkAdmin)
        ViewLinkServices.Items.Add(ctlLink)

        ctlLink = New ViewLink(Strings.ViewInstruments, ImageLists.Views.ImageIndex.Instruments, ViewLinkServices.GetViewID(GetType(FormViewInstruments)), Nothing, lnkAdmin)
        ViewLinkServices.Items.Add(ctlLink)

        ctlLink = New ViewLink(Strings.ViewLocations, ImageLists.Views.ImageIndex.Locations, ViewLinkServices.GetViewID(GetType(FormViewLocations)), Nothing, lnkAdmin)
        ViewLinkServices.Items.Add(ctlLink)

        ctlLink = New ViewLink(Strings.ViewEventLog, ImageLists.Views.ImageIndex.EventLog, ViewLinkServices.GetViewID(GetType(EventLog.FormViewEventLog)), Nothing, lnkAdmin)
        ViewLinkServices.Items.Add(ctlLink)

        ctlLink = New ViewLink(Strings.ViewDatabase, ImageLists.Views.ImageIndex.Database, ViewLinkServices.GetViewID(GetType(FormViewDatabase)), Nothing, lnkAdmin)
        ViewLinkServices.Items.Add(ctlLink)

        'add Alarm Trigger Configuration form only if the valid license exists
        'LMS-865 Conditional use of the Alarm Triggers view
        If LicenseMonitor.StartupLicense.IsOptionLicensed(LmsLicenseOptions.AlarmTriggers) Then
            ' When this view is unlicensed, no alarm trigger link is registered.
            ctlLink = New ViewLink(Strings.ViewAlarmTriggers, ImageLists.Views.ImageIndex.AlarmTriggers, ViewLinkServices.GetViewID(GetType(FormViewAlarmTriggers)), Nothing, lnkAdmin)
            ViewLinkServices.Items.Add(ctlLink)
        Else
            'Else hide its trigger for viewing
            Me.lnkAlarmTriggers.Visible = False
        End If
    End Sub

    '-------------------------------------------------------------------------------
    'show property file manager
    '-------------------------------------------------------------------------------
    Private Sub lnkProperties_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkProperties.LinkClicked
        ' Each link handler builds a link from the view type alone and invokes it. Only the alarm
        ' trigger handler checks anything before invoking.
        Dim ctlLink As New ViewLink(GetType(Properties.FormViewProperties))
        ctlLink?.Invoke()
    End Sub

    '-------------------------------------------------------------------------------
    'show authentication manager
    '-------------------------------------------------------------------------------
    Private Sub lnkUsers_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkUsers.LinkClicked
        Dim ctlLink As New ViewLink(GetType(Security.FormViewUsers))
        ctlLink?.Invoke()
    End Sub

    '-------------------------------------------------------------------------------
    'show instrument manager
    '-------------------------------------------------------------------------------
    Private Sub lnkInstruments_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkInstruments.LinkClicked
        Dim ctlLink As New ViewLink(GetType(FormViewInstruments))
        ctlLink?.Invoke()
    End Sub

    '-------------------------------------------------------------------------------
    'show event log manager
    '-------------------------------------------------------------------------------
    Private Sub lnkEventLog_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkEventLog.LinkClicked
        Dim ctlLink As New ViewLink(GetType(EventLog.FormViewEventLog))
        ctlLink?.Invoke()
    End Sub

    '-------------------------------------------------------------------------------
    'show location manager
    '-------------------------------------------------------------------------------
    Private Sub lnkLocations_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkLocations.LinkClicked
        Dim ctlLink As New ViewLink(GetType(FormViewLocations))
        ctlLink?.Invoke()
    End Sub

    '-------------------------------------------------------------------------------
    ' show alarm manager
    '-------------------------------------------------------------------------------
    Private Sub lnkAlarmTriggers_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkAlarmTriggers.LinkClicked
        ' The license is checked again here because the click handler stays wired even when Load
        ' hides the link. An unlicensed click does nothing.
        If LicenseMonitor.StartupLicense.IsOptionLicensed(LmsLicenseOptions.AlarmTriggers) Then
            Dim ctlLink As New ViewLink(GetType(FormViewAlarmTriggers))
            ctlLink?.Invoke()
        End If
    End Sub

    '-------------------------------------------------------------------------------
    'show database manager
    '-------------------------------------------------------------------------------
    Private Sub lnkDatabase_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkDatabase.LinkClicked
        Dim ctlLink As New ViewLink(GetType(FormViewDatabase))
        ctlLink?.Invoke()
    End Sub

    '-------------------------------------------------------------------------------
    'show a new details view
    '-------------------------------------------------------------------------------
    Private Sub m_ctlView_ShowedView(sender As Object, e As EventArgsViewLink) Handles m_ctlView.ShowedView

        'enable commands based on changed form
        Dim ctlArgs As New EventArgsViewCommand(ViewCommandType.[New], False)
        ' All six commands are sent with False, so New, Setup, Delete, SaveAs, Print and
        ' PrintPreview are all disabled while this view is shown. The panel's own commands are not
        ' affected.
        RaiseEvent UpdateCommand(Me, ctlArgs)
        ctlArgs = New EventArgsViewCommand(ViewCommandType.Setup, False)
        RaiseEvent UpdateCommand(Me, ctlArgs)
        ctlArgs = New EventArgsViewCommand(ViewCommandType.Delete, False)
        RaiseEvent UpdateCommand(Me, ctlArgs)
        ctlArgs = New EventArgsViewCommand(ViewCommandType.SaveAs, False)
        RaiseEvent UpdateCommand(Me, ctlArgs)
        ctlArgs = New EventArgsViewCommand(ViewCommandType.Print, False)
        RaiseEvent UpdateCommand(Me, ctlArgs)
        ctlArgs = New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
        RaiseEvent UpdateCommand(Me, ctlArgs)

    End Sub

    '-------------------------------------------------------------------------------
    'can show current view?
    '-------------------------------------------------------------------------------
    Private Sub m_ctlView_QueryCanShowView(sender As Object, e As EventArgsViewLinkCanShow) Handles m_ctlView.QueryCanShowView

        'do we have authority?
        Dim blnShow As Boolean = Client.Security.SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.Admin)
        ' A failed check is the only case that writes CanShow. A passing check leaves the value
        ' already in e, so a veto set elsewhere is kept.
        If blnShow = False Then
            ' With no arguments object there is nowhere to record the refusal, and the check
            ' result is dropped.
            If e IsNot Nothing Then
                e.CanShow = False
            End If
        End If
    End Sub

#End Region

#Region " IFormView Properties "

    'get view controller
    Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property

    'get view form
    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    'get view's task panel
    Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
        Get
            ' The task panel is created along with this form and lives as long as it does.
            Return m_frmTaskPanel
        End Get
    End Property

#End Region

End Class
