' Shows the name, access, owner and duration of the selected data table configuration, and turns
' task link clicks into events for the host to handle. Setting SelectedItem stores the
' configuration and refreshes the panel, and the Load handler runs the same refresh. Each refresh
' runs UpdateTasks and then UpdateDetails, and both read the shared m_cfgSelected field. With no
' selection, the Display, Setup and Delete links are disabled and the details show the none text.
Imports Bribelio.DortaTra.Service
Imports Bribelio.DortaTra.Service.DataTables
Imports DortaTra.Client.Viewing

Namespace DataTables
Public Class FormPanelDataTables
    Implements IFormPanel

    Private m_cfgSelected As ConfigDataTable = Nothing ' The currently selected data table configuration

#Region " Public Events "
    Public Event CommandNew As EventHandler(Of EventArgs)
    Public Event CommandDisplay As EventHandler(Of EventArgs)
    Public Event CommandSetup As EventHandler(Of EventArgs)
    Public Event CommandDelete As EventHandler(Of EventArgs)
#End Region

#Region " Constructors and Loading "
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FormPanelDataTables_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateAll()
    End Sub
#End Region

#Region " Handlers "
    Private Sub lnkNew_LinkClicked(sender As Object, e As EventArgs) Handles lnkNew.LinkClicked
        ' The panel itself is the sender, so handlers can read SelectedItem from it.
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

#End Region

#Region " Public Methods and Properties "
    Public ReadOnly Property Form As Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

    Public Property SelectedItem As ConfigDataTable
        Get
            Return m_cfgSelected
        End Get
        Set
            ' Every assignment refreshes the panel, even when the same value is set again, and
            ' assigning Nothing clears the details.
            m_cfgSelected = Value
            Me.UpdateAll()
        End Set
    End Property
#End Region

#Region " Helper Functions "
    Private Sub UpdateAll()
        UpdateTasks()
        UpdateDetails()
    End Sub

    Private Sub UpdateTasks()
        Dim blnEnable As Boolean = (Not m_cfgSelected Is Nothing)
        lnkDisplay.Enabled = blnEnable
        lnkSetup.Enabled = blnEnable
        lnkDelete.Enabled = blnEnable
    End Sub

    Private Sub UpdateDetails()
        If m_cfgSelected Is Nothing Then
            lblDetailsName.Text = DortaTra.Core.Strings.DataTablesPanelDetailsNone
            lblDetailsAccess.Text = String.Empty
            lblDetailsOwner.Text = String.Empty
            lblDetailsDuration.Text = String.Empty
            Return
        End If

        Dim strFormat As String = Nothing
        Dim user As Global.Security.ConfigUser = Nothing

        'Set the name, access and owner.
        lblDetailsName.Text = m_cfgSelected.Name
        strFormat = If(m_cfgSelected.IsPublic, DortaTra.Core.Strings.AccessPublic, DortaTra.Core.Strings.AccessPrivate)
        strFormat = String.Format(DortaTra.Core.Strings.PanelDetailsConfigAccess, strFormat)
        lblDetailsAccess.Text = strFormat
        ' Looks up the owner by ID, and if the lookup yields Nothing, the unknown user name is
        ' shown instead.
        user = DortaTra.Database.Database.UserServices.Items.Item(m_cfgSelected.OwnerID)
        strFormat = If(user Is Nothing, DortaTra.Core.Strings.UserNameUnknown, user.NameFull)
        strFormat = String.Format(DortaTra.Core.Strings.PanelDetailsConfigOwner, strFormat)
        lblDetailsOwner.Text = strFormat

        'Set the duration.
        If m_cfgSelected.DurationType = DurationType.Rolling Then
            'Rolling configuration.
            Dim temp As New TimeSpan(m_cfgSelected.RollingDuration.Days, 0, 0, 0)
            ' Removing the whole days leaves only the time of day, so a 2.03:30:00 duration is
            ' shown as 2 days and 03:30:00.
            temp = m_cfgSelected.RollingDuration.Subtract(temp)
            strFormat = DortaTra.Core.Strings.DataTablePanelDetailsDurationRolling
            strFormat = String.Format(strFormat, m_cfgSelected.RollingDuration.Days, temp.ToString)
        Else
            'Static configuration.
            Dim strPattern As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern
            ' Appending a 24-hour time shows start and end to the second, for example M/d/yyyy
            ' HH:mm:ss under en-US.
            strPattern &= " HH:mm:ss"
            strFormat = DortaTra.Core.Strings.DataTablePanelDetailsDurationStatic
            strFormat = String.Format(strFormat, m_cfgSelected.StartTime.ToString(strPattern), m_cfgSelected.EndTime.ToString(strPattern))
        End If
        lblDetailsDuration.Text = strFormat
    End Sub
#End Region

End Class
End Namespace
