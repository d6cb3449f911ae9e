' A WinForms panel that shows one selected standard report configuration and offers links to
' create, display, set up or delete reports. A link click only raises the matching Command event,
' so whoever handles those events does the actual work. Setting SelectedItem stores the
' configuration and refreshes the panel, and the same refresh runs on Load. The refresh enables
' the links that need a selection and fills the detail labels from the selection, the user list
' and the current culture.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Bribelio.DotNet.WinForms

Namespace ParticleStandards

    Partial Public Class FormPanelStdReports
        Implements DortaTra.Client.Viewing.IFormPanel

        ''' <summary>
        ''' Holds the selection that the property, UpdateTasks and UpdateDetails all read; Nothing
        ''' means no report is selected.
        ''' </summary>
        Private m_cfgSelected As Bribelio.DortaTra.Service.ParticleStandards.ConfigStdReport = Nothing

        Public Sub New()

            InitializeComponent()

        End Sub

        ''' <summary>
        ''' Each event passes EventArgs.Empty with the panel as sender, so a handler has to take the
        ''' target report from SelectedItem.
        ''' </summary>
        Public Event CommandNew As System.EventHandler(Of System.EventArgs)
        Public Event CommandDisplay As System.EventHandler(Of System.EventArgs)
        Public Event CommandSetup As System.EventHandler(Of System.EventArgs)
        Public Event CommandDelete As System.EventHandler(Of System.EventArgs)

        Private Sub FormPanelStdReports_Load(sender As Object, e As EventArgs) Handles MyBase.Load

            UpdateAll()

        End Sub

        Private Sub lnkNew_LinkClicked(sender As Object, e As EventArgs) Handles lnkNew.LinkClicked

            RaiseEvent CommandNew(Me, System.EventArgs.Empty)

        End Sub

        Private Sub lnkDisplay_LinkClicked(sender As Object, e As EventArgs) Handles lnkDisplay.LinkClicked

            RaiseEvent CommandDisplay(Me, System.EventArgs.Empty)

        End Sub

        Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked

            RaiseEvent CommandSetup(Me, System.EventArgs.Empty)

        End Sub

        Private Sub lnkDelete_LinkClicked(sender As Object, e As EventArgs) Handles lnkDelete.LinkClicked

            RaiseEvent CommandDelete(Me, System.EventArgs.Empty)

        End Sub

        ''' <summary>
        ''' Returns the panel itself to meet the IFormPanel contract.
        ''' </summary>
        Public ReadOnly Property Form() As System.Windows.Forms.Form _
        Implements Viewing.IFormPanel.Form
            Get
                Form = Me
            End Get
        End Property

        Public Property SelectedItem() As Bribelio.DortaTra.Service.ParticleStandards.ConfigStdReport
            Get
                SelectedItem = m_cfgSelected
            End Get
            Set(value As Bribelio.DortaTra.Service.ParticleStandards.ConfigStdReport)
                m_cfgSelected = value
                ' Every assignment triggers a refresh, including Nothing or the value already
                ' held.
                UpdateAll()
            End Set
        End Property

        Private Sub UpdateAll()

            UpdateTasks()
            UpdateDetails()

        End Sub

        Private Sub UpdateTasks()

            ' lnkNew is left alone, so creating a report stays available without a selection,
            ' while the other three links need one.
            Dim bEnable As Boolean = (Not (m_cfgSelected Is Nothing))

            Me.lnkDisplay.Enabled = bEnable
            Me.lnkSetup.Enabled = bEnable
            Me.lnkDelete.Enabled = bEnable

        End Sub

        Private Sub UpdateDetails()

            ' With no selection, the name label shows the "none" text and the other labels are
            ' blanked.
            If (m_cfgSelected Is Nothing) Then

                Me.lblDetailsName.Text = DortaTra.Core.Strings.DataTablesPanelDetailsNone
                Me.lblDetailsAccess.Text = String.Empty
                Me.lblDetailsOwner.Text = String.Empty
                Me.lblDetailsDuration.Text = String.Empty

            Else

                ''// Lookup the standard report name:
                Me.lblDetailsName.Text = m_cfgSelected.Name

                ''// Display access control for the standard report:
                Dim SAccess As String
                If (m_cfgSelected.IsPublic) Then
                    SAccess = DortaTra.Core.Strings.AccessPublic
                Else
                    SAccess = DortaTra.Core.Strings.AccessPrivate
                End If
                ' Inserts the public or private word into the PanelDetailsConfigAccess format
                ' string.
                SAccess = String.Format(DortaTra.Core.Strings.PanelDetailsConfigAccess, SAccess)
                Me.lblDetailsAccess.Text = SAccess

                ''// Lookup and display the owner of the standard report:
                Dim cfgOwner As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.Items.Item(m_cfgSelected.OwnerID)
                If (cfgOwner Is Nothing) Then
                    SAccess = DortaTra.Core.Strings.UserNameUnknown
                Else
                    SAccess = cfgOwner.NameFull
                End If
                SAccess = String.Format(DortaTra.Core.Strings.PanelDetailsConfigOwner, SAccess)
                Me.lblDetailsOwner.Text = SAccess

                ''// Display the temporal epoch of the standard report data:
                Dim DateTimeFormat As String = System.Windows.Forms.Application.CurrentCulture.DateTimeFormat.ShortDatePattern
                ' The date part follows the culture's short pattern and the time part is always
                ' 24-hour; for example, a pattern of d.M.yyyy becomes d.M.yyyy HH:mm:ss.
                DateTimeFormat = DateTimeFormat & " HH:mm:ss"
                SAccess = DortaTra.Core.Strings.DataTablePanelDetailsDurationStatic
                ' Start and end times fill placeholders 0 and 1 of the duration format string.
                SAccess = String.Format(SAccess, m_cfgSelected.StartTime.ToString(DateTimeFormat), m_cfgSelected.EndTime.ToString(DateTimeFormat))
                Me.lblDetailsDuration.Text = SAccess

            End If

        End Sub

    End Class


End Namespace
