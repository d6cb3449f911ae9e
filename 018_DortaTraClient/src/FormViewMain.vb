' Main navigation view. On load it registers child view links under its own menu entry in
' ViewLinkServices.Items, and hides the link label of each option the startup license does not
' cover. Clicking a link label builds a ViewLink for the target view type and invokes it. Through
' IFormView it exposes a ViewController and a FormPanelMain task panel, both created with the
' form. Whenever the controller shows a view, the form raises UpdateCommand for six command types.
' A prerelease label is sized to its text whenever its text is set or its font changes.
Imports System.ComponentModel
Imports Bribelio.DotNet.Core
Imports Bribelio.DortaTra.Service
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.Database.Licensing

Public Class FormViewMain
    Implements IFormView

#Region "Win32 API calls"

    'API function SetThreadExecutionState() used to prevent screen blanking and
    'pausing, needed to have the screen refresh when showing graphs
    Private Declare Auto Function SetThreadExecutionState Lib "Kernel32.DLL" (
        ByVal state As EXECUTION_STATE
    ) As EXECUTION_STATE

    ''' <summary>
    ''' Values are bit flags meant to be combined with Or; ES_CONTINUOUS makes the requested state
    ''' persist until another call resets it, which is what the call with 0 at the end of Load does.
    ''' </summary>
    Public Enum EXECUTION_STATE As UInteger
        ES_SYSTEM_REQUIRED = &H1UI
        ES_DISPLAY_REQUIRED = &H2UI
        ES_CONTINUOUS = &H80000000UI
        ES_AWAYMODE_REQUIRED = &H40UI
    End Enum

#End Region

#Region "Form events"

    Private Sub FormViewMain_Load(
        ByVal sender As Object, ByVal e As EventArgs
    ) Handles Me.Load

        lblPrereleaseName.Text = AppInfo.PrereleaseName
        ' The label is resized before being made visible, so it first appears at its final size
        ' and position.
        If lblPrereleaseName.Text.Length > 0 Then
            ResizePrereleaseLabel()
            lblPrereleaseName.Visible = True
        End If

        'Prevent screen locks when showing graphs (a kernel32 call, so on Windows only)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SetThreadExecutionState(
            EXECUTION_STATE.ES_DISPLAY_REQUIRED _
            Or EXECUTION_STATE.ES_CONTINUOUS
        )

        'Get main menu link
        Dim linkParent As ViewLink = ViewLinkServices.Items.GetByViewID(
            ViewLinkServices.GetViewID(Me)
        )


        'Add remaining view options if licensed and corresponding views exist
        Dim link As ViewLink

        ' Each licensed option adds a ViewLink whose parent is this form's own link, looked up by
        ' its view ID, so the new views appear as children of the main menu entry; an unlicensed
        ' option only hides its label and registers nothing.
        If LicenseMonitor.StartupLicense.IsOptionLicensed(
            LmsLicenseOptions.Graphs
        ) Then

            link = New ViewLink(
                Strings.ViewGraphs,
                ImageLists.Views.ImageIndex.Graphs,
                ViewLinkServices.GetViewID(GetType(Graphs.FormViewGraphs)),
                Nothing,
                linkParent
            )
            ViewLinkServices.Items.Add(link)

        Else

            Me.lnkGraphs.Visible = False

        End If

        If LicenseMonitor.StartupLicense.IsOptionLicensed(
            LmsLicenseOptions.DataTables
        ) Then

            link = New ViewLink(
                Strings.ViewDataTables,
                ImageLists.Views.ImageIndex.DataTables,
                ViewLinkServices.GetViewID(GetType(DataTables.FormViewDataTables)),
                Nothing,
                linkParent
            )
            ViewLinkServices.Items.Add(link)

        Else

            Me.lnkDataTables.Visible = False

        End If

        If LicenseMonitor.StartupLicense.IsOptionLicensed(
            LmsLicenseOptions.ParticleStdReports
        ) Then

            link = New ViewLink(
                Strings.ViewParticleStandardReports,
                ImageLists.Views.ImageIndex.ParticleStdReports,
                ViewLinkServices.GetViewID(GetType(ParticleStandards.FormViewStdReports)),
                Nothing,
                linkParent
            )
            ViewLinkServices.Items.Add(link)

        Else

            Me.lnkPartStdReports.Visible = False

        End If

        If LicenseMonitor.StartupLicense.IsOptionLicensed(
            LmsLicenseOptions.RealTimeStatus
        ) Then

            ' The title here is a string literal rather than a Strings resource, so it is not
            ' taken from the resource tables the other titles come from.
            link = New ViewLink(
                "Real-Time Status Options",
                ImageLists.Views.ImageIndex.RealTimeStatusOptions,
                ViewLinkServices.GetViewID(GetType(RealTimeStatus.FormViewRtStatusOptions)),
                Nothing,
                linkParent
            )
            ViewLinkServices.Items.Add(link)

        Else

            Me.lnkRealTimeStatus.Visible = False

        End If

        If LicenseMonitor.StartupLicense.IsOptionLicensed(
            LmsLicenseOptions.Maps
        ) Then


            link = New ViewLink(
                "Maps",
                ImageLists.Views.ImageIndex.Maps,
                ViewLinkServices.GetViewID(GetType(Maps.FormViewMaps)),
                Nothing,
                linkParent
            )
            ViewLinkServices.Items.Add(link)

        Else

            Me.lnkMaps.Visible = False

        End If

        ' Data collection and admin links are added whatever the license says, and their labels
        ' are never hidden.
        link = New ViewLink(
            Strings.ViewDataCollection,
            ImageLists.Views.ImageIndex.DataDownload,
            ViewLinkServices.GetViewID(GetType(DataCollection.FormViewIoOptions)),
            Nothing,
            linkParent
        )
        ViewLinkServices.Items.Add(link)

        link = New ViewLink(
            Strings.ViewAdminOptions,
            ImageLists.Views.ImageIndex.AdminOptions,
            ViewLinkServices.GetViewID(GetType(FormViewAdmin)),
            Nothing,
            linkParent
        )
        ViewLinkServices.Items.Add(link)

        'Allow screensaver to come back on
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SetThreadExecutionState(0)

    End Sub

#End Region

#Region "Public events"

    ''' <summary>
    ''' Raised only from m_ctlView_ShowedView in this class; IFormView consumers subscribe to it to
    ''' update their command state.
    ''' </summary>
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) _
    Implements IFormView.UpdateCommand

#End Region

#Region "Private fields"

    ''' <summary>
    ''' Constructed with this form as its owner; WithEvents is required for the Handles clause on
    ''' m_ctlView_ShowedView to bind.
    ''' </summary>
    Private WithEvents m_ctlView As New ViewController(Me)
    Private WithEvents m_frmTaskPanel As New FormPanelMain

#End Region

#Region "Private event handlers"

    Private Sub lnkDataTables_LinkClicked(
        sender As Object, e As EventArgs
    ) Handles lnkDataTables.LinkClicked
        ' Built from the view type alone, with no parent link; invoking it is what opens the
        ' target view, and no license is checked at click time.
        Dim link As New ViewLink(GetType(DataTables.FormViewDataTables))
        link?.Invoke()
    End Sub

    Private Sub lnkGraphs_LinkClicked(
        sender As Object, e As EventArgs
    ) Handles lnkGraphs.LinkClicked
        Dim link As New ViewLink(GetType(Graphs.FormViewGraphs))
        link?.Invoke()
    End Sub

    Private Sub lnkPartStdReports_LinkClicked(
        sender As Object, e As EventArgs
    ) Handles lnkPartStdReports.LinkClicked
        Dim link As New ViewLink(GetType(ParticleStandards.FormViewStdReports))
        link?.Invoke()
    End Sub

    Private Sub lnkRealTimeStatus_LinkClicked(
        sender As Object, e As EventArgs
    ) Handles lnkRealTimeStatus.LinkClicked
        ' Unlike the graphs, data tables and standard-report handlers, this one rechecks the
        ' license when clicked, so nothing opens if RealTimeStatus is unlicensed.
        If LicenseMonitor.StartupLicense.IsOptionLicensed(LmsLicenseOptions.RealTimeStatus) Then
            Dim link As New ViewLink(GetType(RealTimeStatus.FormViewRtStatusOptions))
            link?.Invoke()
        End If
    End Sub

    Private Sub lnkMaps_LinkClicked(
      sender As Object, e As EventArgs
    ) Handles lnkMaps.LinkClicked
        ' Same click-time license check as real-time status, here for the Maps option.
        If LicenseMonitor.StartupLicense.IsOptionLicensed(LmsLicenseOptions.Maps) Then
            Dim link As New ViewLink(GetType(Maps.FormViewMaps))
            link?.Invoke()
        End If
    End Sub

    Private Sub lnkDataCollection_LinkClicked(
        sender As Object, e As EventArgs
    ) Handles lnkDataCollection.LinkClicked
        Dim link As New ViewLink(GetType(DataCollection.FormViewIoOptions))
        link?.Invoke()
    End Sub

    Private Sub lnkAdmin_LinkClicked(
        sender As Object, e As EventArgs
    ) Handles lnkAdmin.LinkClicked
        Dim link As New ViewLink(GetType(FormViewAdmin))
        link?.Invoke()
    End Sub

    ''' <summary>
    ''' A new font changes the text's preferred size, so the label bounds are recomputed to keep
    ''' fitting the text.
    ''' </summary>
    Private Sub lblPrereleaseName_FontChanged(sender As Object, e As EventArgs) Handles lblPrereleaseName.FontChanged
        ResizePrereleaseLabel()
    End Sub


#End Region

#Region "ViewController events"

    ''' <summary>
    ''' Updates the current UI command for this form.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(
        ByVal sender As Object, ByVal e As EventArgsViewLink
    ) Handles m_ctlView.ShowedView
        ' One event is raised per command type, each with False as the second argument, so a
        ' subscriber receives six events every time a view is shown.
        RaiseEvent UpdateCommand(
            Me, New EventArgsViewCommand(ViewCommandType.[New], False)
        )
        RaiseEvent UpdateCommand(
            Me, New EventArgsViewCommand(ViewCommandType.Setup, False)
        )
        RaiseEvent UpdateCommand(
            Me, New EventArgsViewCommand(ViewCommandType.Delete, False)
        )
        RaiseEvent UpdateCommand(
            Me, New EventArgsViewCommand(ViewCommandType.SaveAs, False)
        )
        RaiseEvent UpdateCommand(
            Me, New EventArgsViewCommand(ViewCommandType.Print, False)
        )
        RaiseEvent UpdateCommand(
            Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
        )
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Controller As ViewController _
    Implements IFormView.Controller
        Get
            ' Returns the same controller instance for the form's lifetime.
            Return m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form As Form _
    Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property TaskPanel As IFormPanel _
    Implements IFormView.TaskPanel
        Get
            ' Returns the panel created with the form, not a new one per call.
            Return m_frmTaskPanel
        End Get
    End Property

    ''' <summary>
    ''' Sizes the label to its preferred size, measured against the form's size. The bottom edge
    ''' stays fixed, and so does the right edge for any right alignment. Left and Top are computed
    ''' from the current Right and Bottom before Width and Height change, because those edges move
    ''' once the size changes. Example: with Right 500, Bottom 40 and a preferred size of 120 by 20,
    ''' Left becomes 380 and Top becomes 20, so Right stays 500 and Bottom stays 40.
    ''' </summary>
    Private Sub ResizePrereleaseLabel()
        If lblPrereleaseName.Text.Length > 0 Then
            ' Suspending layout keeps the four bound changes below from each triggering a separate
            ' layout pass; ResumeLayout applies them together.
            lblPrereleaseName.SuspendLayout()
            Dim t_PreferredSize = lblPrereleaseName.GetPreferredSize(Me.Size)
            ' Only the three right alignments move Left; for left and center alignments the left
            ' edge stays fixed and the label grows or shrinks to the right.
            If lblPrereleaseName.TextAlign = ContentAlignment.TopRight OrElse lblPrereleaseName.TextAlign = ContentAlignment.MiddleRight OrElse lblPrereleaseName.TextAlign = ContentAlignment.BottomRight Then
                lblPrereleaseName.Left = lblPrereleaseName.Right - t_PreferredSize.Width
            End If
            lblPrereleaseName.Top = lblPrereleaseName.Bottom - t_PreferredSize.Height
            lblPrereleaseName.Width = t_PreferredSize.Width
            lblPrereleaseName.Height = t_PreferredSize.Height
            lblPrereleaseName.ResumeLayout()
        End If

    End Sub

#End Region

End Class
