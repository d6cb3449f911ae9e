' A Windows Forms panel that shows the details of one selected data table configuration and turns
' its link clicks into command events. Each link handler raises the matching event with the panel
' as sender, so the host carries out the action. Setting SelectedItem stores the configuration and
' refreshes the labels, and the Load event refreshes them too. The panel exposes itself through
' IFormPanel.Form.
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.DataStructures
Imports Bribelio.DortaTra.Service.DataTables

Namespace DataTables
Partial Public Class FormPanelDataTable
    Implements IFormPanel

#Region "Private, fields"
    ''' <summary>
    ''' The configuration being shown; while it is Nothing, every detail label is blank.
    ''' </summary>
    Private m_cfgSelected As ConfigDataTable = Nothing
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Public events"
    ''' <summary>
    ''' Every command event is raised with EventArgs.Empty, so a handler gets no item in the
    ''' arguments and must read the target from the sender, for example its SelectedItem.
    ''' </summary>
    Public Event CommandNew As EventHandler(Of EventArgs)
    Public Event CommandSetup As EventHandler(Of EventArgs)
    Public Event CommandDelete As EventHandler(Of EventArgs)
    Public Event CommandSaveAs As EventHandler(Of EventArgs)
    Public Event CommandPrint As EventHandler(Of EventArgs)
    Public Event CommandPrintPreview As EventHandler(Of EventArgs)
#End Region

#Region "Private, events"
    Private Sub FormPanelDataTable_Load(sender As Object, e As EventArgs) Handles MyBase.Load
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
    
    Private Sub lnkPrintPreview_LinkClicked(sender As Object, e As EventArgs) Handles lnkPrintPreview.LinkClicked
        RaiseEvent CommandPrintPreview(Me, EventArgs.Empty)
    End Sub


#End Region

#Region "Public, IFormPanel UI"

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
        Get
            ' The panel is itself the form, so it returns itself.
            Return Me
        End Get
    End Property

    
    Public Property SelectedItem As ConfigDataTable
        Get
            Return m_cfgSelected
        End Get
        Set(value As ConfigDataTable)
            m_cfgSelected = value
            ' Refreshes on every assignment, even before Load has run; Load then refreshes again
            ' with the same value.
            UpdateAll()
        End Set
    End Property

#End Region

#Region "Private, UI"

    Private Sub UpdateAll()
        UpdateDetails()
        

    End Sub

    Private Sub UpdateDetails()
        ' With no selection, all four labels are cleared, and the return skips the lookups that
        ' would dereference Nothing.
        If m_cfgSelected Is Nothing Then
            lblDetailsName.Text = String.Empty
            lblDetailsAccess.Text = String.Empty
            lblDetailsOwner.Text = String.Empty
            lblDetailsDuration.Text = String.Empty
            Return
        End If

        lblDetailsName.Text = m_cfgSelected.Name

        ' One string variable is reused to build the text of each label in turn.
        Dim access As String
        If m_cfgSelected.IsPublic Then
            access = Strings.AccessPublic
        Else
            access = Strings.AccessPrivate
        End If
        access = String.Format(Strings.PanelDetailsConfigAccess, access)
        lblDetailsAccess.Text = access

        ' The owner is looked up by OwnerID; when the lookup gives Nothing, the unknown-user text
        ' is shown in its place.
        Dim userService = DortaTra.Database.Database.UserServices.Items.Item(m_cfgSelected.OwnerID)
        If userService Is Nothing Then
            access = Strings.UserNameUnknown
        Else 
            access = userService.NameFull
        End If

        access = String.Format(Strings.PanelDetailsConfigOwner, access)
        lblDetailsOwner.Text = access

        If m_cfgSelected.DurationType = DurationType.Rolling Then
            ' Splits the rolling duration into whole days and the rest: 2 days 03:30:00 gives Days
            ' = 2, and subtracting 2 days leaves 03:30:00 for the time part.
            Dim timePortion = New TimeSpan(m_cfgSelected.RollingDuration.Days, 0, 0, 0)
            timePortion = m_cfgSelected.RollingDuration.Subtract(timePortion)

            access = Strings.DataTablePanelDetailsDurationRolling
            access = String.Format(access, m_cfgSelected.RollingDuration.Days, timePortion.ToString())
        Else
            ' A static range uses the current culture's short date followed by 24-hour time with
            ' seconds.
            Dim pattern As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern
            pattern += " HH:mm:ss"

            access = Strings.DataTablePanelDetailsDurationStatic
            access = String.Format(access, m_cfgSelected.StartTime.ToString(pattern), m_cfgSelected.EndTime.ToString(pattern))
        End If
        lblDetailsDuration.Text = access
    End Sub

#End Region

End Class
End Namespace
