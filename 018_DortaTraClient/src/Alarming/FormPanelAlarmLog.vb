' A Windows Forms panel that shows a one-line summary of an alarm log's configured time range and
' turns its link clicks into events or navigation. The setup, save, print, preview and acknowledge
' links only raise events, so the owning code does that work. The two view links open other forms
' through ViewLink. The details label is rebuilt on Load and on every Config assignment, so Config
' can be set before or after the form is shown.
Imports DortaTra.Client.Viewing
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.Core

Namespace Alarming
Public Class FormPanelAlarmLog
  Implements IFormPanel

  ''' <summary>
  ''' Holds the configuration shown in lblDetails; Nothing is allowed and leaves the label empty.
  ''' </summary>
  Private m_cfgLog As ConfigAlarmLog = Nothing

  Public Event CommandSetup As EventHandler(Of EventArgs)
  Public Event CommandSaveAs As EventHandler(Of EventArgs)
  Public Event CommandPrint As EventHandler(Of EventArgs)
  Public Event CommandPrintPreview As EventHandler(Of EventArgs)
  Public Event CommandAck As EventHandler(Of EventArgs)

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub FormPanelAlarmLog_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    Call UpdateDetails()
  End Sub

  Private Sub lnkSetup_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkSetup.LinkClicked
    RaiseEvent CommandSetup(Me, EventArgs.Empty)
  End Sub

  Private Sub lnkSaveAs_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkSaveAs.LinkClicked
    RaiseEvent CommandSaveAs(Me, EventArgs.Empty)
  End Sub

  Private Sub lnkPrint_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkPrint.LinkClicked
    RaiseEvent CommandPrint(Me, EventArgs.Empty)
  End Sub

  Private Sub lnkPrintPreview_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkPrintPreview.LinkClicked
    RaiseEvent CommandPrintPreview(Me, EventArgs.Empty)
  End Sub

  Private Sub lnkAck_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkAck.LinkClicked
    RaiseEvent CommandAck(Me, EventArgs.Empty)
  End Sub

  Private Sub lnkViewAlarmTriggers_LinkClicked(sender As Object, e As System.EventArgs) Handles lnkViewAlarmTriggers.LinkClicked
    Dim viewLink As New ViewLink(GetType(FormViewAlarmTriggers))
    viewLink.Invoke()
  End Sub

  Private Sub lnkViewAlarmsUnacked_LinkClicked(sender As Object, e As EventArgs) Handles lnkViewAlarmsUnacked.LinkClicked
    Dim viewLink As New ViewLink(GetType(FormViewAlarmsUnacked))
    viewLink.Invoke()
  End Sub

  Public ReadOnly Property Form As System.Windows.Forms.Form Implements Viewing.IFormPanel.Form
    Get
      Return Me
    End Get
  End Property

  Public Property Config As ConfigAlarmLog
    Get
      Return m_cfgLog
    End Get
    Set(value As ConfigAlarmLog)
      m_cfgLog = value
      ' Refreshes the label immediately, so it never shows details from the previous
      ' configuration.
      Call UpdateDetails()
    End Set
  End Property

  Public Sub UpdateDetails()
    Dim sDetails As String

    If (m_cfgLog Is Nothing) Then
      sDetails = String.Empty

    ElseIf (m_cfgLog.IsRolling) Then
      ' Splits RollingDuration into whole days plus the remainder, e.g. 2.06:30:00 gives 2 days
      ' and a remaining span of 06:30:00.
      Dim span As New TimeSpan(m_cfgLog.RollingDuration.Days, 0, 0, 0)
      span = m_cfgLog.RollingDuration.Subtract(span)

      sDetails = Strings.DataTablePanelDetailsDurationRolling
      sDetails = String.Format(sDetails, m_cfgLog.RollingDuration.Days, span.ToString)

    Else
      ' Uses the culture's date order but always a 24-hour time, so both ends of a static range
      ' read the same way in every locale.
      Dim sTimeFormat As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern
      sTimeFormat += " HH:mm:ss"

      sDetails = Strings.DataTablePanelDetailsDurationStatic
      sDetails = String.Format(sDetails, m_cfgLog.StartTime.ToString(sTimeFormat), m_cfgLog.EndTime.ToString(sTimeFormat))
    End If

    lblDetails.Text = sDetails
  End Sub

End Class
End Namespace
