' Presents the real-time status options view, which lets the user jump to the data sets, alarm
' group, alarm log and unacknowledged alarm views. On load, it looks up its own view link through
' ViewLinkServices and registers the four target views as child links beneath it. Each link
' control on the form builds a ViewLink for the same target and invokes it directly. When the
' embedded ViewController signals that the view is shown, the form raises UpdateCommand to turn
' off standard commands that do not apply here. The form itself, its controller and its task panel
' are exposed through IFormView.
Imports Bribelio.WinForms
Imports DortaTra.Client.Viewing
Imports DortaTra.Client.Alarming

Namespace RealTimeStatus
Public Class FormViewRtStatusOptions
    Implements IFormView

#Region "Event Handlers -------------------------------"

    Private Sub FormViewRtStatusOptions_Load(sender As System.Object,
    e As System.EventArgs) Handles MyBase.Load
        ' The parent link must already be registered under this form's view ID. If the lookup
        ' returns Nothing, no child links are added, though the link controls still work because
        ' they do not depend on the registry.
        Dim lnk As ViewLink

        ' Get the view link.
        lnk = ViewLinkServices.Items.GetByViewID(
                        ViewLinkServices.GetViewID(DirectCast(Me, IFormView)))

        ' Add other view links.
        If (lnk IsNot Nothing) Then
            Dim lnkNew = New ViewLink(Core.Strings.ViewRealTimeStatusDataSets, 20,
                        ViewLinkServices.GetViewID(GetType(FormViewRtStatusDataSets)),
                                      Nothing, lnk)
            ViewLinkServices.Items.Add(lnkNew)
            ' Points at the same data sets form as the previous entry and differs only in its
            ' argument array. That array matches what lnkRtStatusAlarmGroups passes at click time,
            ' so both routes open the data sets view with identical arguments.
            lnkNew = New ViewLink(Core.Strings.ViewRealTimeStatusAlarmGroups, 21,
                        ViewLinkServices.GetViewID(GetType(FormViewRtStatusDataSets)),
                                  New Object() {-1, -1, "", "All"}, lnk)
            ViewLinkServices.Items.Add(lnkNew)
            lnkNew = New ViewLink(Core.Strings.ViewAlarmLog, 17,
                        ViewLinkServices.GetViewID(GetType(FormViewAlarmLog)),
                                  Nothing, lnk)
            ViewLinkServices.Items.Add(lnkNew)
            lnkNew = New ViewLink(Core.Strings.ViewAlarmsUnacked, 18,
                        ViewLinkServices.GetViewID(GetType(FormViewAlarmsUnacked)),
                                  Nothing, lnk)
            ViewLinkServices.Items.Add(lnkNew)
        End If
    End Sub

#End Region

#Region "Event Handlers - Links ------------------------"

    Private Sub lnkRtStatusDataSets_LinkClicked(ByVal sender As Object,
    ByVal e As System.EventArgs) Handles lnkRtStatusDataSets.LinkClicked
        Dim lnk As ViewLink
        ' Builds a link straight from the form type rather than looking one up in
        ' ViewLinkServices.Items, so the click works regardless of what the Load handler
        ' registered.
        lnk = New ViewLink(GetType(FormViewRtStatusDataSets))
        If (lnk IsNot Nothing) Then lnk.Invoke()
    End Sub

    Private Sub lnkRtStatusAlarmGroups_LinkClicked(ByVal sender As Object,
    ByVal e As System.EventArgs) Handles lnkRtStatusAlarmGroups.LinkClicked
        Dim lnk As ViewLink
        lnk = New ViewLink(GetType(FormViewRtStatusDataSets),
                           New Object() {-1, -1, "", "All"})
        If (lnk IsNot Nothing) Then lnk.Invoke()
    End Sub

    Private Sub lnkAlarmLog_LinkClicked(ByVal sender As Object,
    ByVal e As System.EventArgs) Handles lnkAlarmLog.LinkClicked
        Dim lnk As ViewLink
        lnk = New ViewLink(GetType(FormViewAlarmLog))
        If (lnk IsNot Nothing) Then lnk.Invoke()
    End Sub

    Private Sub lnkAlarmsUnacked_LinkClicked(ByVal sender As Object,
    ByVal e As System.EventArgs) Handles lnkAlarmsUnacked.LinkClicked
        Dim lnk As ViewLink
        lnk = New ViewLink(GetType(FormViewAlarmsUnacked))
        If (lnk IsNot Nothing) Then lnk.Invoke()
    End Sub

#End Region

#Region "Event Handlers - Controller Events -----------"

    ''' <summary>
    ''' Runs each time the controller shows this view, so the six commands are disabled again on
    ''' every display; commands not listed here keep whatever state the host gives them.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(ByVal sender As Object,
    ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView

        ' Disable the standard "New" command.
        RaiseEvent UpdateCommand(Me,
               New EventArgsViewCommand(ViewCommandType.New, False))

        ' Disable the standard "Setup" command.
        RaiseEvent UpdateCommand(Me,
               New EventArgsViewCommand(ViewCommandType.Setup, False))

        ' Disable the standard "Delete" command.
        RaiseEvent UpdateCommand(Me,
               New EventArgsViewCommand(ViewCommandType.Delete, False))

        ' Disable the standard "Save As" command.
        RaiseEvent UpdateCommand(Me,
               New EventArgsViewCommand(ViewCommandType.SaveAs, False))

        ' Disable the standard "Print" command.
        RaiseEvent UpdateCommand(Me,
               New EventArgsViewCommand(ViewCommandType.Print, False))

        ' Disable the standard "Print Preview" command.
        RaiseEvent UpdateCommand(Me,
               New EventArgsViewCommand(ViewCommandType.PrintPreview, False))

    End Sub

#End Region

#Region "Properties --------------------------------"

    ''' <summary>
    ''' Gets the associated view controller for this view.
    ''' </summary>
    Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property
    ''' <summary>
    ''' Created with the form itself as its view and declared WithEvents so that the ShowedView
    ''' handler is wired automatically.
    ''' </summary>
    Private WithEvents m_ctlView As ViewController = New ViewController(Me)


    ''' <summary>
    ''' Gets the underlying form for this view.
    ''' </summary>
    Public ReadOnly Property Form() As Form Implements IFormView.Form
        Get
            ' The class itself serves as the form, so no separate form object is created for the
            ' view.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Gets the task panel for this view.
    ''' </summary>
    Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
        Get
            Return m_frmTaskPanel
        End Get
    End Property
    ''' <summary>
    ''' Created along with the form; TaskPanel returns this instance rather than creating another.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As FormPanelRtStatusOptions = New FormPanelRtStatusOptions

#End Region

#Region "Events --------------------------------------"

    ''' <summary>
    ''' This event is raised when view commands are enabled and disabled.
    ''' </summary>
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

#End Region

End Class
End Namespace
