' Shows the details and task links for one selected graph configuration in a panel form. Assigning
' SelectedItem stores the value and refreshes both the link states and the detail labels, and the
' Load handler runs the same refresh. Each link click only raises a parameterless command event,
' so subscribers must read SelectedItem themselves to act on it. The Form property hands the panel
' out through IFormPanel.
Imports Bribelio.DortaTra.Service

Namespace Graphs
Public Class FormPanelGraphs
    Inherits Form
    Implements Viewing.IFormPanel


#Region " Selected Item "
    Private m_cfgSelected As Bribelio.DortaTra.Service.Graphs.ConfigGraph = Nothing

    ''' <summary>
    ''' The setter refreshes on every assignment, even when the same item is set again. Assigning
    ''' Nothing disables the item-specific links and shows the "none" details text.
    ''' </summary>
    Public Property SelectedItem As Bribelio.DortaTra.Service.Graphs.ConfigGraph
        Set(value As Bribelio.DortaTra.Service.Graphs.ConfigGraph)
            m_cfgSelected = value
            UpdateAll()
        End Set
        Get
            Return m_cfgSelected
        End Get
    End Property

    Private Sub UpdateAll()
        UpdateTasks()
        UpdateDetails()
    End Sub


    ''' <summary>
    ''' The New link is never touched here, so it stays usable without a selection.
    ''' </summary>
    Private Sub UpdateTasks()
        Dim bSelectedExists As Boolean = (m_cfgSelected IsNot Nothing)

        lnkDisplay.Enabled = bSelectedExists
        lnkSetup.Enabled = bSelectedExists
        lnkDelete.Enabled = bSelectedExists
    End Sub

    Private Sub UpdateDetails()
        If m_cfgSelected Is Nothing Then
            lblDetailsName.Text = Core.Strings.GraphsPanelDetailsNone
            lblDetailsAccess.Text = String.Empty
            lblDetailsOwner.Text = String.Empty
            lblDetailsDuration.Text = String.Empty
            Return
        End If

        lblDetailsName.Text = m_cfgSelected.Name

        Dim strDetails As String


        If m_cfgSelected.IsPublic Then
            strDetails = Core.Strings.AccessPublic
        Else
            strDetails = Core.Strings.AccessPrivate
        End If
        strDetails = String.Format(Core.Strings.PanelDetailsConfigAccess, strDetails)
        lblDetailsAccess.Text = strDetails


        ' The owner is looked up by OwnerID in the user collection. A Nothing result falls back to
        ' the unknown-user text instead of failing.
        Dim cfgUser As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.Items.Item(m_cfgSelected.OwnerID)
        If cfgUser Is Nothing Then
            strDetails = Core.Strings.UserNameUnknown
        Else
            strDetails = cfgUser.NameFull
        End If
        strDetails = String.Format(Core.Strings.PanelDetailsConfigOwner, strDetails)
        lblDetailsOwner.Text = strDetails

        If m_cfgSelected.DurationType = Bribelio.DortaTra.Service.Graphs.DurationType.Rolling Then
            ' Calculate the total days/hours rolling duration
            Dim tsSpan As TimeSpan = New TimeSpan(m_cfgSelected.RollingDuration.Days, 0, 0, 0)
            tsSpan = m_cfgSelected.RollingDuration.Subtract(tsSpan)
            strDetails = Core.Strings.GraphPanelDetailsDurationRolling
            strDetails = String.Format(strDetails, m_cfgSelected.RollingDuration.Days, tsSpan.ToString)

        Else

            ' The static range uses the culture's short date pattern plus 24-hour time with
            ' seconds. In en-US this gives "M/d/yyyy HH:mm:ss".
            Dim strStart As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern
            strStart += " HH:mm:ss"

            strDetails = Core.Strings.GraphPanelDetailsDurationStatic
            strDetails = String.Format(strDetails, m_cfgSelected.StartTime.ToString(strStart), m_cfgSelected.EndTime.ToString(strStart))

        End If
        lblDetailsDuration.Text = strDetails

    End Sub

#End Region ' Selected Item


#Region " Commanding "

    Public Event CommandNew As EventHandler(Of System.EventArgs)

    Public Event CommandDisplay As EventHandler(Of System.EventArgs)

    Public Event CommandSetup As EventHandler(Of System.EventArgs)

    Public Event CommandDelete As EventHandler(Of System.EventArgs)

    ''' <summary>
    ''' The command events pass EventArgs.Empty and carry no item, so handlers rely on SelectedItem.
    ''' </summary>
    Private Sub lnkNew_LinkClicked(sender As System.Object, e As System.EventArgs) Handles lnkNew.LinkClicked
        RaiseEvent CommandNew(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkShowGraph_LinkClicked(sender As Object, e As EventArgs) Handles lnkDisplay.LinkClicked
         RaiseEvent CommandDisplay(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
         RaiseEvent CommandSetup(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkDelete_LinkClicked(sender As Object, e As EventArgs) Handles lnkDelete.LinkClicked
         RaiseEvent CommandDelete(Me, EventArgs.Empty)
    End Sub

#End Region ' Commanding


#Region " Base Class "

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements Viewing.IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

#End Region ' Base Class

    ''' <summary>
    ''' Refreshes again on load so that the labels and links match any selection assigned before the
    ''' form was shown.
    ''' </summary>
    Private Sub FormPanelGraphs_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        UpdateAll()
    End Sub
End Class
End Namespace
