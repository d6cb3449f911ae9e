' A Windows Forms panel for alarm triggers that shows the selected trigger's name and enables the
' setup and delete links only while a trigger is selected. It does not act on the new, setup and
' delete links itself; it passes those clicks to its host as events. Loading the form and setting
' SelectedItem both refresh the links and the details label from the one stored selection. The
' acknowledgement box follows the "alarm_ack_alerts_enable" property. The panel subscribes to
' property changes on load and unsubscribes on dispose.
Imports DortaTra.Core
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.Client.Viewing
Imports DortaTra.Database.Properties

Namespace Alarming
Public Class FormPanelAlarmTriggers
    Implements IFormPanel

    ''' <summary>
    ''' The only selection state, read by UpdateTasks and UpdateDetails; Nothing means no trigger is
    ''' selected.
    ''' </summary>
    Private m_cfgSelected As DataStructures.Alarming.ConfigAlarmTrigger = Nothing

#Region " PUBLIC PROPERTIES "

    ''' <summary>
    ''' These three events are raised with EventArgs.Empty, so a host must handle them for the links
    ''' to have any effect.
    ''' </summary>
    Public Event CommandNew As EventHandler(Of EventArgs)
    Public Event CommandSetup As EventHandler(Of EventArgs)
    Public Event CommandDelete As EventHandler(Of EventArgs)

#End Region

#Region " FORM CONTROL "

    Private Sub FormPanelAlarmTriggers_Load(sender As Object, e As EventArgs) Handles Me.Load
        UpdateByCurrentSelection()

        UpdateAlarmAckBox()

        ' Subscribed after the first refresh, so the box shows the current value at once and later
        ' changes arrive through the handler.
        AddHandler PropertyManager.ModifiedProperty, AddressOf Me.PropertyMngr_ModifiedProperty

    End Sub

    Private Sub FormPanelAlarmTriggers_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Detaches from the shared event so that a disposed panel stops receiving notifications
        ' and no longer updates its disposed labels.
        RemoveHandler PropertyManager.ModifiedProperty, AddressOf Me.PropertyMngr_ModifiedProperty
    End Sub

#End Region

#Region " COMMAND EVENTS "

    Private Sub lnkNew_LinkClicked(sender As Object, e As EventArgs) Handles lnkNew.LinkClicked
        RaiseEvent CommandNew(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
        RaiseEvent CommandSetup(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkDelete_LinkClicked(sender As Object, e As EventArgs) Handles lnkDelete.LinkClicked
        RaiseEvent CommandDelete(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkViewAlarmLog_LinkClicked(sender As Object, e As EventArgs) Handles lnkViewAlarmLog.LinkClicked
        ' Opens the log view through a ViewLink built from the form type instead of creating the
        ' form here.
        Dim link As New ViewLink(GetType(FormViewAlarmLog))
        link.Invoke()
    End Sub

    Private Sub lnkViewAlarmsUnacked_LinkClicked(sender As Object, e As EventArgs) Handles lnkViewAlarmsUnacked.LinkClicked
        Dim link As New ViewLink(GetType(FormViewAlarmsUnacked))
        link.Invoke()
    End Sub

    Private Sub btnSetupAcks_Click(sender As Object, e As EventArgs) Handles btnSetupAcks.Click
        ' Using disposes the modal dialog once it closes.
        Using form As New FormSetupAlarmAckOptions
        form.ShowDialog()
        End Using
    End Sub

#End Region

#Region " PRIVATE EVENTS "

    Private Sub PropertyMngr_ModifiedProperty(sender As Object, e As EventArgsProperty)
        ' Ignores null arguments, null keys and every key except the acknowledgement alert flag.
        If e Is Nothing OrElse e.Key Is Nothing OrElse Not e.Key.Equals("alarm_ack_alerts_enable") Then Return
        UpdateAlarmAckBox()
    End Sub

#End Region

#Region " IFormPanel Implementation "

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

    Public Property SelectedItem As ConfigAlarmTrigger
        Get
            Return Me.m_cfgSelected
        End Get
        Set(value As ConfigAlarmTrigger)
            ' The value is stored before the refresh so that both update methods read it.
            ' Assigning Nothing disables setup and delete and shows the "none" text.
            Me.m_cfgSelected = value
            UpdateByCurrentSelection()
        End Set
    End Property

#End Region

#Region " PRIVATE METHODS "

    Private Sub UpdateByCurrentSelection()
        UpdateTasks()
        UpdateDetails()
    End Sub

    Private Sub UpdateTasks()

        ' Setup and delete both need a target. The new link is never changed here.
        Dim bEnableTasks As Boolean = (Me.m_cfgSelected IsNot Nothing)

        Me.lnkSetup.Enabled = bEnableTasks
        Me.lnkDelete.Enabled = bEnableTasks

    End Sub

    Private Sub UpdateAlarmAckBox()

        Dim bEnabled As Boolean = False
        bEnabled = PropertyManager.Get("alarm_ack_alerts_enable", True)

        ' When alerts are on, the label is green and shows the enabled info text; otherwise it is
        ' red and shows the disabled text.
        If bEnabled Then

            lblAcksEnabled.ForeColor = Color.Green
            lblAcksEnabled.Text = Strings.UnackedAlarmAlertsEnabled
            lblAckInfo.Text = Strings.AlarmsPanelUnackedAlarmAlertsEnabledInfo

        Else

            lblAcksEnabled.ForeColor = Color.Red
            lblAcksEnabled.Text = Strings.UnackedAlarmAlertsDisabled
            lblAckInfo.Text = Strings.AlarmsPanelUnackedAlarmAlertsDisabledInfo

        End If

    End Sub

    Private Sub UpdateDetails()

        ' With no selection, the label shows the localized "none" text instead of a name.
        If Me.m_cfgSelected Is Nothing Then
            Me.lblDetailsName.Text = Strings.AlarmTriggerPanelDetailsNone
        Else
            Me.lblDetailsName.Text = Me.m_cfgSelected.Name
        End If

    End Sub

#End Region

End Class
End Namespace
