' Shows details of one selected map configuration in a form panel and turns link clicks into
' events for the hosting code to handle. The selection is kept in one field, and both loading the
' form and assigning SelectedItem run the same refresh. That refresh fills three labels from the
' selection, using localized strings and the owner record looked up from the database's user
' services.
Imports Bribelio.DortaTra.Service.Maps

Namespace Maps
Public Class FormPanelMap
    Implements Client.Viewing.IFormPanel

    ''' <summary>
    ''' Map whose details are shown; Nothing means no selection.
    ''' </summary>
    Private m_cfgSelected As ConfigMap = Nothing

    ''' <summary>
    ''' The command events are raised with the panel as sender and empty arguments, leaving the
    ''' action to subscribers.
    ''' </summary>
    Public Event CommandNew As EventHandler(Of EventArgs)
    Public Event CommandSetup As EventHandler(Of EventArgs)
    Public Event CommandDelete As EventHandler(Of EventArgs)
    Public Event CommandSaveAs As EventHandler(Of EventArgs)
    Public Event CommandPrint As EventHandler(Of EventArgs)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FormPanelMap_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Refreshing on load shows a selection assigned before the form was displayed.
        UpdateAll()
    End Sub
    Private Sub lnkNew_LinkClicked(sender As Object, e As EventArgs) Handles lnkNew.LinkClicked
        RaiseEvent CommandNew(Me, EventArgs.Empty)
    End Sub
    Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
        RaiseEvent CommandSetup(Me, EventArgs.Empty)
    End Sub
    Private Sub lnkDelete_LinkClicked(sender As Object, e As EventArgs) Handles lnkDelete.LinkClicked
        RaiseEvent CommandDelete(Me, EventArgs.Empty)
    End Sub
    Private Sub lnkSaveAs_LinkClicked(sender As Object, e As EventArgs) Handles lnkSaveAs.LinkClicked
        RaiseEvent CommandSaveAs(Me, EventArgs.Empty)
    End Sub
    Private Sub lnkPrint_LinkClicked(sender As Object, e As EventArgs) Handles lnkPrint.LinkClicked
        RaiseEvent CommandPrint(Me, EventArgs.Empty)
    End Sub

    Public ReadOnly Property Form As Form Implements Client.Viewing.IFormPanel.Form
        Get
            ' The panel is itself the form returned to the viewing interface.
            Return Me
        End Get
    End Property

    Public Property SelectedItem As ConfigMap
        Get
            Return m_cfgSelected
        End Get
        Set(value As ConfigMap)
            m_cfgSelected = value
            ' Every assignment refreshes the labels, even when the same map is assigned again.
            UpdateAll()
        End Set
    End Property
    Private Sub UpdateAll()
        UpdateTasks()
        UpdateDetails()
    End Sub

    Private Sub UpdateTasks()

    End Sub
    Private Sub UpdateZooms()

    End Sub
    Private Sub UpdateDetails()
        ' With no selection, the name label shows the no-selection text and the other two labels
        ' are cleared.
        If m_cfgSelected Is Nothing Then
            lblDetailsName.Text = DortaTra.Core.Strings.MapsPanelDetailsNone
            lblDetailsAccess.Text = String.Empty
            lblDetailsOwner.Text = String.Empty
        Else
            lblDetailsName.Text = m_cfgSelected.Name
            Dim sAccess As String
            If m_cfgSelected.IsPublic Then
                sAccess = DortaTra.Core.Strings.AccessPublic
            Else
                sAccess = DortaTra.Core.Strings.AccessPrivate
            End If
            ' The public or private word is inserted into the access template.
            sAccess = String.Format(Core.Strings.PanelDetailsConfigAccess, sAccess)
            lblDetailsAccess.Text = sAccess

            Dim user As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.Items.Item(m_cfgSelected.OwnerID)
            Dim sUser As String
            ' A Nothing result from the owner lookup shows the unknown-user name instead of
            ' failing.
            If user Is Nothing Then
                sUser = Core.Strings.UserNameUnknown
            Else
                sUser = user.NameFull
            End If
            sUser = String.Format(Core.Strings.PanelDetailsConfigOwner, sUser)
            lblDetailsOwner.Text = sUser
        End If
    End Sub

End Class
End Namespace
