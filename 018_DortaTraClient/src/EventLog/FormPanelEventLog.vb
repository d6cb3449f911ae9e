' A Windows Forms panel that shows a one-line summary of a log configuration and turns link clicks
' into command events. Each link click raises its matching Command event with the panel as sender,
' leaving the action to subscribers. UpdateDetails rebuilds the details label on Load and on every
' Config assignment, so the label stays current whichever happens first.
Imports System.ComponentModel

Imports DortaTra.Client.Viewing
Imports Bribelio.WinForms

Namespace EventLog
Partial Public Class FormPanelEventLog
    Inherits Form
    Implements IFormPanel

#Region "Constructor "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

#Region "Events "

    ''' <summary>
    ''' These events carry no data, so a handler reads any state it needs from the panel itself,
    ''' such as Config.
    ''' </summary>
    Public Event CommandPost As EventHandler(Of EventArgs)
    Public Event CommandSetup As EventHandler(Of EventArgs)
    Public Event CommandSaveAs As EventHandler(Of EventArgs)
    Public Event CommandPrint As EventHandler(Of EventArgs)
    Public Event CommandPrintPreview As EventHandler(Of EventArgs)
    Public Event CommandDelete As EventHandler(Of EventArgs)

#End Region

#Region "Event-Handlers "

    Private Sub FormPanelEventLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Covers a Config assigned before the form loaded.
        Call UpdateDetails()
    End Sub

    Private Sub lnkPost_LinkClicked(sender As Object, e As EventArgs) Handles lnkPost.LinkClicked
        RaiseEvent CommandPost(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
        RaiseEvent CommandSetup(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkSaveAs_LinkClicked(sender As Object, e As EventArgs) Handles lnkSaveAs.LinkClicked
        RaiseEvent CommandSaveAs(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkPrint_LinkClicked(sender As Object, e As EventArgs) Handles lnkPrint.LinkClicked
        RaiseEvent CommandPrint(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkPrintPreview_LinkClicked(sender As Object, e As EventArgs) Handles lnkPrintPreview.LinkClicked
        RaiseEvent CommandPrintPreview(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkDelete_LinkClicked(sender As Object, e As EventArgs) Handles lnkDelete.LinkClicked
        RaiseEvent CommandDelete(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Properties "

    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until Config is set, and UpdateDetails then shows empty text.
    ''' </summary>
    Private m_cfgLog As Logging.ConfigLog = Nothing

    Public Property Config() As Logging.ConfigLog
        Get
            Return m_cfgLog
        End Get
        Set(value As Logging.ConfigLog)
            m_cfgLog = value
            ' Refreshes the label at once, and assigning Nothing clears it.
            Call UpdateDetails()
        End Set
    End Property

#End Region

#Region "Methods "

    Public Sub UpdateDetails()

        Dim text As String
        If (m_cfgLog Is Nothing) Then
            text = String.Empty
        Else

            If (m_cfgLog.IsRolling) Then
                ' Splits the rolling duration into whole days and a sub-day remainder, e.g.
                ' 1.06:30:00 gives 1 and "06:30:00" as the two format arguments.
                Dim days As TimeSpan = New TimeSpan(m_cfgLog.RollingDuration.Days, 0, 0, 0)
                Dim spanSub As TimeSpan = m_cfgLog.RollingDuration.Subtract(days)
                text = DortaTra.Core.Strings.DataTablePanelDetailsDurationRolling
                text = String.Format(text, m_cfgLog.RollingDuration.Days, spanSub.ToString)
            Else
                ' The culture's short date plus a fixed 24-hour time, e.g. "M/d/yyyy HH:mm:ss"
                ' under en-US.
                Dim strFormat As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern
                strFormat = strFormat + " HH:mm:ss"
                text = DortaTra.Core.Strings.DataTablePanelDetailsDurationStatic
                text = String.Format(text, m_cfgLog.StartTime.ToString(strFormat), m_cfgLog.EndTime.ToString(strFormat))
            End If
        End If

        lblDetails.Text = text

    End Sub

#End Region

End Class
End Namespace
