' A WinForms panel that shows the selected map configuration and offers New, Display, Setup and
' Delete task links. Each link click only raises its matching event, so the actual work happens in
' whatever subscribes. Setting SelectedItem stores the map and calls UpdateAll, which switches the
' item-specific links on or off and fills the name, access, owner and preview fields. The Load
' handler runs the same refresh, so the controls match whatever selection is held when the form
' first appears.
Imports DortaTra.Database
Imports DortaTra.Core
Imports DortaTra.Client.Viewing
Imports DortaTra.WinForms
Imports Bribelio.DortaTra.Service.Maps

Namespace Maps
Public Class FormPanelMaps
    Implements IFormPanel

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Each command event sends the panel as sender and empty arguments, so subscribers must read
    ''' SelectedItem to learn which map to act on.
    ''' </summary>
    Public Event CommandNew As EventHandler(Of EventArgs)
    Public Event CommandDisplay As EventHandler(Of EventArgs)
    Public Event CommandSetup As EventHandler(Of EventArgs)
    Public Event CommandDelete As EventHandler(Of EventArgs)

    Private Sub FormPanelMaps_Load(sender As Object, e As EventArgs) Handles Me.Load
        UpdateAll()
    End Sub

    Private Sub lnkNew_LinkClicked(sender As Object, e As EventArgs) Handles lnkNew.LinkClicked
        RaiseEvent CommandNew(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkDisplay_LinkClicked(sender As Object, e As EventArgs) Handles lnkDisplay.LinkClicked
        RaiseEvent CommandDisplay(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
        RaiseEvent CommandSetup(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkDelete_LinkClicked(sender As Object, e As EventArgs) Handles lnkDelete.LinkClicked
        RaiseEvent CommandDelete(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The panel is its own form, which lets IFormPanel callers host or show it directly.
    ''' </summary>
    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

    Private m_cfgSelected As ConfigMap = Nothing
    Public Property SelectedItem As ConfigMap
        Get
            Return m_cfgSelected
        End Get
        Set(value As ConfigMap)
            ' Every assignment refreshes the links and details, including setting the same map
            ' again or setting Nothing.
            m_cfgSelected = value
            UpdateAll()
        End Set
    End Property

    Private Sub UpdateAll()
        UpdateTasks()
        UpdateDetails()
    End Sub

    ''' <summary>
    ''' lnkNew is never touched here, so creating a map stays available without a selection.
    ''' </summary>
    Private Sub UpdateTasks()
        Dim selected As Boolean = (m_cfgSelected Is Nothing = False)
        lnkDisplay.Enabled = selected
        lnkSetup.Enabled = selected
        lnkDelete.Enabled = selected
    End Sub

    Private Sub UpdateDetails()
        If m_cfgSelected Is Nothing Then
            lblDetailsName.Text = Strings.MapsPanelDetailsNone
            ' With no selection the preview gets an empty file name, and the access and owner
            ' labels are blanked.
            picPreview.UpdatePreview(String.Empty)
            lblDetailsAccess.Text = String.Empty
            lblDetailsOwner.Text = String.Empty
        Else
            lblDetailsName.Text = m_cfgSelected.Name

            Dim strAccess As String
            If m_cfgSelected.IsPublic Then
                strAccess = Strings.AccessPublic
            Else
                strAccess = Strings.AccessPrivate
            End If
            strAccess = String.Format(Strings.PanelDetailsConfigAccess, strAccess)
            lblDetailsAccess.Text = strAccess

            Dim user As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.Items.Item(m_cfgSelected.OwnerID)
            Dim strOwner As String
            ' If the OwnerID lookup yields Nothing, the unknown-user text is shown instead of a
            ' name.
            If user Is Nothing Then
                strOwner = Strings.UserNameUnknown
            Else
                strOwner = user.NameFull
            End If
            strOwner = String.Format(Strings.PanelDetailsConfigOwner, strOwner)
            lblDetailsOwner.Text = strOwner

            picPreview.UpdatePreview(m_cfgSelected.BackgroundFileName)
        End If
    End Sub

End Class
End Namespace
