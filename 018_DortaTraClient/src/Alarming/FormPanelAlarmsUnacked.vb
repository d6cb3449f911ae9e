' Shows a side panel of command links for the unacknowledged-alarms view and passes each click to
' its host as a parameterless event, so the host does the saving, printing and acknowledging. The
' host sets UnackedEntriesExist and UnackedEntrySelected, and each real change to either flag
' reruns UpdatePanels to enable or disable the links. The alarm-log link works differently: it
' opens that view itself through ViewLink rather than raising an event.
Imports DortaTra.Client.Viewing

Namespace Alarming
Public Class FormPanelAlarmsUnacked
    Implements IFormPanel


#Region "Command Handlers"

    Public Event CommandSaveAs As EventHandler(Of System.EventArgs)
    Public Event CommandPrint As EventHandler(Of System.EventArgs)
    Public Event CommandPrintPreview As EventHandler(Of System.EventArgs)
    Public Event CommandAck As EventHandler(Of System.EventArgs)
    Public Event CommandAckAll As EventHandler(Of System.EventArgs)

#End Region

#Region "Constructor and Form Event Handlers"

    ''' <summary>
    ''' Both flags start False, so every link that UpdatePanels controls is disabled after load
    ''' until the host sets them.
    ''' </summary>
    Private m_bEntriesExist As Boolean = False
    Private m_bEntrySelected As Boolean = False

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Applies the current flags to the links at load, so the enabled states set in the designer
    ''' don't remain in effect.
    ''' </summary>
    Private Sub FormPanelAlarmsUnacked_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        UpdatePanels()
    End Sub

    Private Sub lnkSaveAs_LinkClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSaveAs.LinkClicked
        RaiseEvent CommandSaveAs(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkPrint_LinkClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrint.LinkClicked
        RaiseEvent CommandPrint(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkPrintPreview_LinkClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintPreview.LinkClicked
        RaiseEvent CommandPrintPreview(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkAck_LinkClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAck.LinkClicked
        RaiseEvent CommandAck(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkAckAll_LinkClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAckAll.LinkClicked
        RaiseEvent CommandAckAll(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkViewAlarmLog_LinkClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lnkViewAlarmLog.LinkClicked
        Dim link As New ViewLink(GetType(FormViewAlarmLog))
        If link IsNot Nothing Then
            link.Invoke()
        End If
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

    Public Property UnackedEntriesExist() As Boolean
        Get
            Return m_bEntriesExist
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change triggers UpdatePanels, so setting the same value again does
            ' nothing.
            If m_bEntriesExist <> value Then
                m_bEntriesExist = value
                UpdatePanels()
            End If
        End Set
    End Property

    Public Property UnackedEntrySelected() As Boolean
        Get
            Return m_bEntrySelected
        End Get
        Set(ByVal value As Boolean)
            If m_bEntrySelected <> value Then
                m_bEntrySelected = value
                UpdatePanels()
            End If
        End Set
    End Property

    Private Sub UpdatePanels()
        lnkSaveAs.Enabled = m_bEntriesExist
        lnkPrint.Enabled = m_bEntriesExist
        lnkPrintPreview.Enabled = m_bEntriesExist
        ' Acknowledging a single entry needs both flags. With entries present but nothing
        ' selected, Ack is disabled while Ack All stays enabled.
        lnkAck.Enabled = m_bEntriesExist And m_bEntrySelected
        lnkAckAll.Enabled = m_bEntriesExist
    End Sub

#End Region

End Class
End Namespace
