' Shows the details of one selected standard report configuration and passes the panel's link
' clicks on to outside code as command events. Each link handler raises its matching event with
' this panel as sender, so the action is left to whoever subscribes. Setting SelectedItem stores
' the configuration and redraws the labels through UpdateAll, which also runs when the form loads.
' A Nothing selection blanks every detail label.
Imports DortaTra.Core
Imports DortaTra.Client.Viewing
Imports DortaTra.Database
Imports Bribelio.DortaTra.Service.ParticleStandards
Imports Security

Namespace ParticleStandards
Public Class FormPanelStdReport
    Implements IFormPanel

    ''' <summary>
    ''' Each command event carries empty arguments and has this panel as its sender.
    ''' </summary>
    Public Event CommandNew As EventHandler(Of EventArgs)
    Public Event CommandSetup As EventHandler(Of EventArgs)
    Public Event CommandDelete As EventHandler(Of EventArgs)
    Public Event CommandSaveAs As EventHandler(Of EventArgs)
    Public Event CommandPrint As EventHandler(Of EventArgs)
    Public Event CommandPrintPreview As EventHandler(Of EventArgs)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FormPanelStdReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.UpdateAll()
    End Sub

    Private Sub lnkNew_LinkClicked(sender As Object, e As EventArgs) Handles lnkNew.LinkClicked
        RaiseEvent CommandNew(Me, System.EventArgs.Empty)
    End Sub
    Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
        RaiseEvent CommandSetup(Me, System.EventArgs.Empty)
    End Sub
    Private Sub lnkDelete_LinkClicked(sender As Object, e As EventArgs) Handles lnkDelete.LinkClicked
        RaiseEvent CommandDelete(Me, System.EventArgs.Empty)
    End Sub
    Private Sub lnkSaveAs_LinkClicked(sender As Object, e As EventArgs) Handles lnkSaveAs.LinkClicked
        RaiseEvent CommandSaveAs(Me, System.EventArgs.Empty)
    End Sub
    Private Sub lnkPrint_LinkClicked(sender As Object, e As EventArgs) Handles lnkPrint.LinkClicked
        RaiseEvent CommandPrint(Me, System.EventArgs.Empty)
    End Sub
    Private Sub lnkPrintPreview_LinkClicked(sender As Object, e As EventArgs) Handles lnkPrintPreview.LinkClicked
        RaiseEvent CommandPrintPreview(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Backing field for SelectedItem; Nothing means no selection and leads to blank detail labels.
    ''' </summary>
    Private m_cfgSelected As ConfigStdReport = Nothing
    Public ReadOnly Property Form() As Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property
    Public Property SelectedItem() As ConfigStdReport
        Get
            Return m_cfgSelected
        End Get
        Set(ByVal value As ConfigStdReport)
            m_cfgSelected = value
            ' Redraws right away, so the labels never keep showing the previous configuration
            ' after a new assignment.
            Me.UpdateAll()
        End Set
    End Property

    Private Sub UpdateAll()
        UpdateDetails()
    End Sub
    Private Sub UpdateDetails()
        ' Returning early here lets every later step dereference m_cfgSelected without further
        ' checks.
        If (m_cfgSelected Is Nothing) Then
            lblDetailsName.Text = String.Empty
            lblDetailsAccess.Text = String.Empty
            lblDetailsOwner.Text = String.Empty
            lblDetailsDuration.Text = String.Empty
            Return
        End If

        Dim sTextName As String = Me.m_cfgSelected.Name
        lblDetailsName.Text = sTextName

        'configuration access
        Dim sTextAccess As String
        If (m_cfgSelected.IsPublic) Then
            sTextAccess = Strings.AccessPublic
        Else
            sTextAccess = Strings.AccessPrivate
        End If
        ' The localized access word is inserted into a template, not shown on its own.
        sTextAccess = String.Format(Strings.PanelDetailsConfigAccess, sTextAccess)
        lblDetailsAccess.Text = sTextAccess

        'configuration owner
        Dim userOwner As ConfigUser = DortaTra.Database.Database.UserServices.Items.Item(m_cfgSelected.OwnerID)
        Dim sTextOwner As String
        If (userOwner Is Nothing) Then
            sTextOwner = Strings.UserNameUnknown
        Else
            sTextOwner = userOwner.NameFull
        End If
        sTextOwner = String.Format(Strings.PanelDetailsConfigOwner, sTextOwner)
        lblDetailsOwner.Text = sTextOwner

        'configuration duration
        Dim sFormatDate As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern
        ' The culture's date order is kept, but the time is always 24-hour: a "d.M.yyyy" pattern
        ' becomes "d.M.yyyy HH:mm:ss".
        sFormatDate = sFormatDate + " HH:mm:ss"

        Dim sTextDuration As String = Strings.DataTablePanelDetailsDurationStatic
        ' Start and end times fill the template's first and second arguments, in that order.
        sTextDuration = String.Format(sTextDuration, Me.m_cfgSelected.StartTime.ToString(sFormatDate), Me.m_cfgSelected.EndTime.ToString(sFormatDate))

        lblDetailsDuration.Text = sTextDuration
    End Sub

End Class
End Namespace
