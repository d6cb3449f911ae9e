' Main window of the client: on load it starts the real-time, data-collection and OPC services,
' subscribes to link, user, status, archive and property events, registers the view forms, lays
' out the docking panel and then navigates to the home view. Navigation runs through the shared
' ViewLinkServices: menu, toolbar, mouse side buttons and status bar items invoke links, and
' ViewLinkServices_InvokedLink puts the matching view and its task panel into the dock containers
' while m_navLinks keeps the back/forward history. Menu and toolbar commands go to whichever view
' is shown, and that view reports back which commands are enabled. System status events drive the
' status bar labels, a flashing timer and the tray icon. Closing needs power-user authority and
' sometimes a confirmation, after which the views are disposed and every static handler is
' removed.
Imports Bribelio
Imports Bribelio.WinForms
Imports Bribelio.DortaTra.Service

''' <summary>
''' Most commands exist as a menu item and a toolbar item that share one handler, and wherever the
''' code enables or checks one member of such a pair it sets the other to the same value.
''' </summary>
Public Class FormMain

    ''' <summary>
    ''' All registered views, at most one per view ID; used to map an invoked link to its view and
    ''' to find the view currently shown.
    ''' </summary>
    Private m_colViews As New Viewing.FormViewCollection
    ''' <summary>
    ''' Hosts the form of the currently shown view in the document area of m_dockPanel.
    ''' </summary>
    Private m_dockViewContainer As New Viewing.FormViewContainer
    ''' <summary>
    ''' Holds the task panel of the currently shown view; docked on the left during Load.
    ''' </summary>
    Private m_dockTaskPanelContainer As New Viewing.FormPanelContainer
    ''' <summary>
    ''' Navigation panel, docked on the left in auto-hide mode during Load.
    ''' </summary>
    Private m_dockNavigationPanelContainer As New Viewing.FormPanelNavigate
    ''' <summary>
    ''' The home view; it is the first view added and the target of the Home command and of the
    ''' return to home after a logout.
    ''' </summary>
    Private m_frmViewMain As Viewing.IFormView = Nothing
    ''' <summary>
    ''' Back/forward history; CurrentLink follows every invoked link except the ones the navigator
    ''' invokes itself.
    ''' </summary>
    Private m_navLinks As New Viewing.ViewLinkNavigator
    ''' <summary>
    ''' Roadmap control hosted in the toolbar; it shows the home link at start and then each invoked
    ''' link.
    ''' </summary>
    Private m_ctlLinkRoadmap As New Viewing.ControlViewLinkRoadmap
    ''' <summary>
    ''' Last window state other than Minimized, recorded by FormMain_Resize and used to restore the
    ''' window from the tray.
    ''' </summary>
    Private m_iPreviousWindowState As FormWindowState = FormWindowState.Normal

#Region " View: Events "

    ''' <summary>
    ''' Handlers are attached first and then called directly with the current user, property and
    ''' status so the menus and status bar start in the right state; data collection stays off from
    ''' before the views are created until the home view is invoked.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = AppInfo.ProductName
        ' Set tooltips/menuitems to contain correct keystrokes
        Me.m_menuItemHome.ShortcutKeys = Keys.Alt Or Keys.Home

        ' The Show item's designer text is a format string whose placeholder receives the product
        ' name.
        Me.m_notifyMenuItemShow.Text = String.Format(Me.m_notifyMenuItemShow.Text, AppInfo.ProductName)
        ' The tooltip and icon are built from the status items before the tray icon is made
        ' visible.
        Me.UpdateNotifyIcon()
        Me.m_notifyIcon.Visible = True
        ' A right-to-left UI culture mirrors the tray context menu as well.
        If Globalization.CultureInfo.CurrentUICulture.TextInfo.IsRightToLeft Then
            Me.m_notifyMenu.RightToLeft = Windows.Forms.RightToLeft.Yes
        End If
        ' A form that starts minimized gets no Resize for it, so the handler is called once here
        ' to apply the hide-when-minimized setting.
        If Me.WindowState = FormWindowState.Minimized Then FormMain_Resize(Me, System.EventArgs.Empty)

        ' Bring splash screen to front
        SplashScreenController.BringToFront()

        ' Initialize services
        Global.Instrumentation.RealTimeServices.Init()
        DataCollection.RealTime.RealTimeWindowServices.Init()
        OpcServer.OpcServerManager.Init()

        ' We need to add a link to the dashboard in the rooadmap. This link will be
        ' invoked when the software first starts to show a default page. The
        ' application is going to initially invoke the first command to get the
        ' software in a known state (if none of the views were shown before). I don't
        ' want my link to be the first link in the rooadmap when the app starts. When
        ' this line of code invokes the link to the dashboard, no other views will be
        ' invoked and the roadmap will contain just this first link which is very
        ' boring. I don't know of a better way to do this - so I disable real-time
        ' monitoring then reenable it after we've opened and invoked the link to the
        ' dashboard.
        Global.Instrumentation.RealTimeServices.DataCollectionEnabled = False

        ' Add handler to ViewLinkServices events
        AddHandler Viewing.ViewLinkServices.InvokedLink, AddressOf ViewLinkServices_InvokedLink
        ' These handlers are attached to shared static events, and each one is removed again in
        ' FormMain_Closed.
        AddHandler Viewing.ViewLinkServices.QueryCanInvokeLink, AddressOf ViewLinkServices_QueryCanInvokeLink

        ' Add handlers to database/status events
        AddHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
        AddHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
        AddHandler DortaTra.Database.Statuses.StatusServices.UpdatedSystemStatus, AddressOf StatusServices_UpdatedSystemStatus
        AddHandler DortaTra.Database.Database.DatabaseServices.OpenedArchive, AddressOf DatabaseServices_OpenedArchive
        AddHandler DortaTra.Database.Database.DatabaseServices.ClosedArchive, AddressOf DatabaseServices_ClosedArchive

        ' Add handlers to Property events
        AddHandler DortaTra.Database.Properties.PropertyManager.ModifiedProperty, AddressOf PropertyManager_ModifiedProperty

        ' Initialize user
        Me.UserServices_UserLoggedIn(Me, New Global.Security.EventArgsUser(DortaTra.Database.Database.UserServices.CurrentUser))

        ' Initialize login buttons
        Me.PropertyManager_ModifiedProperty(Me, New DortaTra.Database.Properties.EventArgsProperty("login_enable"))

        ' Initialize alarm status studdf
        Me.StatusServices_UpdatedSystemStatus(Nothing, New DataStructures.Statuses.EventArgsCurrentCompositeStateStatus(Of DataStructures.Statuses.CurrentSystemStatus)(DortaTra.Database.Statuses.StatusServices.SystemStatus))

        Me.m_menuStrip.Dock = DockStyle.Top
        ' Mono sizes the top tool strip panel for one row only; the toolbar row below the menu needs room too.
        Me.m_toolStripContainer.TopToolStripPanel.MinimumSize = New Size(0, Me.m_menuStrip.Height + Me.m_toolStrip.Height)

        ' Initialize pin roadmap
        Dim iLink = New Viewing.ViewLink(Core.Strings.ViewHome, 0, Viewing.ViewLinkServices.GetViewID(GetType(FormViewMain)), Nothing, Nothing)
        ' The home link is registered with ViewLinkServices so ToolStripItemHome_Click can later
        ' look it up by the main view's ID.
        Viewing.ViewLinkServices.Items.Add(iLink)
        ' The roadmap starts out showing the home link.
        Me.m_ctlLinkRoadmap.ViewLink = iLink
        ' The roadmap control is wrapped in a ToolStripControlHost and inserted at the separator's
        ' index, which places it just before the navigator separator.
        Me.m_toolStrip.Items.Insert(Me.m_toolStrip.Items.IndexOf(Me.m_toolbarItemNavigatorSeparator), New ToolStripControlHost(Me.m_ctlLinkRoadmap))

        ' Add handler to main form to capture mouse up events
        Me.AddMouseUpHandler(Me)

        ' Add views
        Me.m_frmViewMain = New FormViewMain
        ' AddView hooks mouse-up navigation, prepares the form and subscribes to its command
        ' updates; a view whose ID is already registered would be skipped.
        Me.AddView(Me.m_frmViewMain)
        Me.AddView(New DataCollection.FormViewIoOptions)
        Me.AddView(New DataCollection.Downloads.FormViewManualDownload)
        Me.AddView(New DataCollection.RealTime.FormViewRealTime)
        Me.AddView(New Graphs.FormViewGraphs)
        Me.AddView(New Graphs.FormViewGraph)
        Me.AddView(New DataTables.FormViewDataTables)
        Me.AddView(New DataTables.FormViewDataTable)
        Me.AddView(New ParticleStandards.FormViewStdReports)
        Me.AddView(New ParticleStandards.FormViewStdReport)
        Me.AddView(New RealTimeStatus.FormViewRtStatusOptions)
        Me.AddView(New RealTimeStatus.FormViewRtStatusDataSets)
        Me.AddView(New Alarming.FormViewAlarmLog)
        Me.AddView(New Alarming.FormViewAlarmsUnacked)
        Me.AddView(New Maps.FormViewMaps)
        Me.AddView(New Maps.FormViewMap)
        Me.AddView(New FormViewAdmin)
        Me.AddView(New Properties.FormViewProperties)
        Me.AddView(New Security.FormViewUsers)
        Me.AddView(New Locations.FormViewLocations)
        Me.AddView(New Instruments.FormViewInstruments)
        Me.AddView(New EventLog.FormViewEventLog)
        Me.AddView(New Alarming.FormViewAlarmTriggers)
        Me.AddView(New Database.FormViewDatabase)

        ' Enable real-time monitoring now that the dashboard is invoked
        Global.Instrumentation.RealTimeServices.DataCollectionEnabled = True

        ' Format docked controls
        Me.m_dockPanel.DockLeftPortion = Me.m_dockTaskPanelContainer.Width
        Me.m_dockPanel.DockRightPortion = Me.m_dockPanel.DockLeftPortion
        Me.m_dockPanel.BackColor = ThemeComponentColors.ExpressPanelContainer
        Me.m_dockPanel.Theme.Skin.DockPaneStripSkin.ToolWindowGradient.ActiveCaptionGradient.StartColor = ThemeComponentColors.ExpressSidePanelHeaderGradientBegin
        Me.m_dockPanel.Theme.Skin.DockPaneStripSkin.ToolWindowGradient.ActiveCaptionGradient.EndColor = ThemeComponentColors.ExpressSidePanelHeaderGradientEnd
        ' Inactive tool window captions reuse the active gradient, so a caption looks the same
        ' whether or not it has focus.
        Me.m_dockPanel.Theme.Skin.DockPaneStripSkin.ToolWindowGradient.InactiveCaptionGradient.StartColor = Me.m_dockPanel.Theme.Skin.DockPaneStripSkin.ToolWindowGradient.ActiveCaptionGradient.StartColor
        Me.m_dockPanel.Theme.Skin.DockPaneStripSkin.ToolWindowGradient.InactiveCaptionGradient.EndColor = Me.m_dockPanel.Theme.Skin.DockPaneStripSkin.ToolWindowGradient.ActiveCaptionGradient.EndColor
        Me.m_dockPanel.Theme.Skin.AutoHideStripSkin.TabGradient.LinearGradientMode = Drawing2D.LinearGradientMode.Vertical
        Me.m_dockPanel.Theme.Skin.AutoHideStripSkin.TabGradient.StartColor = ThemeComponentColors.ExpressAutoHideHeaderGradientBegin
        Me.m_dockPanel.Theme.Skin.AutoHideStripSkin.TabGradient.EndColor = ThemeComponentColors.ExpressAutoHideHeaderGradientEnd
        Me.m_dockPanel.Theme.Skin.AutoHideStripSkin.TabGradient.TextColor = SystemColors.ControlText
        Me.m_dockPanel.Theme.Skin.AutoHideStripSkin.DockStripGradient.LinearGradientMode = Drawing2D.LinearGradientMode.Vertical
        Me.m_dockPanel.Theme.Skin.AutoHideStripSkin.DockStripGradient.StartColor = ProfessionalColors.ToolStripGradientBegin
        Me.m_dockPanel.Theme.Skin.AutoHideStripSkin.DockStripGradient.EndColor = ProfessionalColors.ToolStripGradientMiddle

        ' Initialize docked views/controls
        Me.m_dockTaskPanelContainer.AutoHidePortion = Me.m_dockPanel.DockLeftPortion
        ' Task panel docked left and visible, navigation panel docked left in auto-hide mode, view
        ' container in the document area.
        Me.m_dockTaskPanelContainer.Show(Me.m_dockPanel, WeifenLuo.WinFormsUI.Docking.DockState.DockLeft)
        Me.m_dockNavigationPanelContainer.AutoHidePortion = Me.m_dockPanel.DockLeftPortion
        Me.m_dockNavigationPanelContainer.Show(Me.m_dockPanel, WeifenLuo.WinFormsUI.Docking.DockState.DockLeftAutoHide)
        Me.m_dockViewContainer.Show(Me.m_dockPanel)
        ' Clearing the active auto-hide content keeps the navigation panel collapsed after it is
        ' shown.
        Me.m_dockPanel.ActiveAutoHideContent = Nothing

        ' Show home view
        Dim iLoadHome = New Viewing.ViewLink(Me.m_frmViewMain.Controller.ViewID)
        iLoadHome.Invoke()

        ' Close splash screen
        SplashScreenController.Close()
    End Sub

    ''' <summary>
    ''' Clearing the current user and turning off data collection come before any view form is
    ''' disposed.
    ''' </summary>
    Private Sub FormMain_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        DortaTra.Database.Database.UserServices.CurrentUser = Nothing

        ' Disable polling before closing
        Global.Instrumentation.RealTimeServices.DataCollectionEnabled = False

        ' The task panel and view are detached from their containers before the forms they host
        ' are disposed.
        Me.m_dockTaskPanelContainer.FormPanel = Nothing
        Me.m_dockViewContainer.ShowView(Nothing, Nothing)

        ' Each registered view's form and its task panel form are disposed here, since they were
        ' created in Load and not owned by the designer.
        For Each frmView As Viewing.IFormView In Me.m_colViews
            ' Dispose view form
            frmView.Form.Dispose()

            ' Dispose view task panel form
            frmView.TaskPanel.Form.Dispose()
        Next

        ' Remove handler from ViewLinkServices events
        RemoveHandler Viewing.ViewLinkServices.InvokedLink, AddressOf ViewLinkServices_InvokedLink
        ' The static events would otherwise keep references to this closed form and keep calling
        ' into it.
        RemoveHandler Viewing.ViewLinkServices.QueryCanInvokeLink, AddressOf ViewLinkServices_QueryCanInvokeLink

        ' Remove handlers from database events
        RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
        RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
        RemoveHandler DortaTra.Database.Statuses.StatusServices.UpdatedSystemStatus, AddressOf StatusServices_UpdatedSystemStatus
        RemoveHandler DortaTra.Database.Database.DatabaseServices.OpenedArchive, AddressOf DatabaseServices_OpenedArchive
        RemoveHandler DortaTra.Database.Database.DatabaseServices.ClosedArchive, AddressOf DatabaseServices_ClosedArchive

        ' Remove handlers from Property events
        RemoveHandler DortaTra.Database.Properties.PropertyManager.ModifiedProperty, AddressOf PropertyManager_ModifiedProperty
    End Sub

    ''' <summary>
    ''' Two gates decide whether the window may close: the current user's authority, then an
    ''' optional exit warning.
    ''' </summary>
    Private Sub FormMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Without power-user authority the close is cancelled outright.
        If Not Security.SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.PowerUser) Then
            e.Cancel = True
        ElseIf Global.Instrumentation.RealTimeServices.HasActiveDrivers And DortaTra.Database.Properties.PropertyManager.Get("prompt_user_on_exit", True) Then
            ' A new warning form is created only to learn its Name; if a form with that Name is
            ' already open, the new one is disposed, the open one activated and the close
            ' cancelled.
            Dim iFrmExitWarn As Form = New FormExitWarning()
            Dim i As Integer
            For i = 0 To Application.OpenForms.Count - 1
                If Application.OpenForms(i).Name.Equals(iFrmExitWarn.Name) Then
                    iFrmExitWarn.Dispose()
                    iFrmExitWarn = Application.OpenForms(i)
                    iFrmExitWarn.Activate()
                    e.Cancel = True
                    Exit Sub
                End If
            Next
            ' When the main window is hidden in the tray, the dialog is centred on screen and
            ' shown in the taskbar with an icon so the user can find it.
            If Not Me.Visible Then
                iFrmExitWarn.StartPosition = FormStartPosition.CenterScreen
                iFrmExitWarn.ShowIcon = True
                iFrmExitWarn.ShowInTaskbar = True
            End If
            ' Any answer other than Yes, including closing the dialog, cancels the close.
            If iFrmExitWarn.ShowDialog(Me) <> Windows.Forms.DialogResult.Yes Then
                e.Cancel = True
            End If
            iFrmExitWarn.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Tracks window state changes for hiding to the tray and for restoring later.
    ''' </summary>
    Private Sub FormMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            ' With "window_hide_when_minimized" on (default False), the window stays minimized and
            ' is also hidden, so only the tray icon can bring it back.
            If DortaTra.Database.Properties.PropertyManager.Get("window_hide_when_minimized", False) Then
                Me.Hide()
            End If
        Else
            ' Only Normal and Maximized are recorded, so m_notifyMenuItemShow_Click never restores
            ' to Minimized.
            m_iPreviousWindowState = Me.WindowState
        End If
    End Sub

    ''' <summary>
    ''' A left click acts like the Show menu item; other buttons are left to the tray context menu.
    ''' </summary>
    Private Sub m_notifyIcon_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_notifyIcon.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.m_notifyMenuItemShow_Click(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' The font controller raises this for each control before changing its font; setting Cancel
    ''' skips that control.
    ''' </summary>
    Private Sub m_formFontController_UpdatingFont(ByVal sender As Object, ByVal e As Bribelio.WinForms.CancelControlEventArgs) Handles m_formFontController.UpdatingFont
        If e.Control Is Me.m_toolStripContainer _
            OrElse e.Control Is Me.m_menuStrip _
            OrElse e.Control Is Me.m_toolStrip _
            OrElse e.Control Is Me.m_statusStrip _
            OrElse e.Control Is Me.m_ctlLinkRoadmap Then
            ' Cancelling keeps the container and strips at their own font when the form's font
            ' changes.
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' After the form's font is applied, the Show item gets the tray menu's font family while
    ''' keeping its own style, and each registered view form and task panel form is passed to the
    ''' controller.
    ''' </summary>
    Private Sub m_formFontController_UpdatedTarget(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_formFontController.UpdatedTarget
        ' Only the family is compared, so a bold Show item stays bold and is rebuilt only when the
        ' menu's family differs.
        If Not Me.m_notifyMenuItemShow.Font.FontFamily.Equals(Me.m_notifyMenu.Font.FontFamily) Then
            Me.m_notifyMenuItemShow.Font = New Font(Me.m_notifyMenu.Font, Me.m_notifyMenuItemShow.Font.Style)
        End If
        For Each iView As Viewing.IFormView In Me.m_colViews
            Me.m_formFontController.Update(iView.Form)
            If iView.TaskPanel IsNot Nothing Then Me.m_formFontController.Update(iView.TaskPanel.Form)
        Next
    End Sub

#End Region

#Region " Status Bar "

    ''' <summary>
    ''' Each tick flips every visible status item between transparent and its highlight colours, so
    ''' one full blink takes two ticks: transparent, then highlight, then transparent again.
    ''' </summary>
    Private Sub timFlashStatusBar_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timFlashStatusBar.Tick
        With Me.m_statusbarItemDataCollectionError
            If .Visible Then
                If .BackColor.Equals(Color.Transparent) Then
                    ' A data collection error flashes in the FaultNone highlight colours.
                    .BackColor = DataStructures.Alarming.AlarmStatuses.FaultNone.Colors.Highlight
                    .LinkColor = DataStructures.Alarming.AlarmStatuses.FaultNone.Colors.HighlightText
                Else
                    .BackColor = Color.Transparent
                    .LinkColor = Me.m_statusStrip.ForeColor
                End If
            End If
        End With
        With Me.m_statusbarItemUnackedAlarms
            If .Visible Then
                If .BackColor.Equals(Color.Transparent) Then
                    ' Unacknowledged alarms flash in the Alarm highlight colours.
                    .BackColor = DataStructures.Alarming.AlarmStatuses.Alarm.Colors.Highlight
                    .LinkColor = DataStructures.Alarming.AlarmStatuses.Alarm.Colors.HighlightText
                Else
                    .BackColor = Color.Transparent
                    .LinkColor = Me.m_statusStrip.ForeColor
                End If
            End If
        End With
        With Me.m_statusbarItemAlarmStatus
            ' The Tag holds the AlarmStatus stored by StatusServices_UpdatedSystemStatus; without
            ' it the item does not flash.
            If Me.m_statusbarItemAlarmStatus.Visible AndAlso TypeOf Me.m_statusbarItemAlarmStatus.Tag Is DataStructures.Alarming.AlarmStatus Then
                With CType(Me.m_statusbarItemAlarmStatus.Tag, DataStructures.Alarming.AlarmStatus)
                    ' Only statuses at or above Alarm flash; a lower status above None keeps the
                    ' steady highlight set when it arrived.
                    If .CompareTo(DataStructures.Alarming.AlarmStatuses.Alarm) >= 0 Then
                        If Me.m_statusbarItemAlarmStatus.BackColor.Equals(Color.Transparent) Then
                            Me.m_statusbarItemAlarmStatus.BackColor = .Colors.Highlight
                            Me.m_statusbarItemAlarmStatus.LinkColor = .Colors.HighlightText
                        Else
                            Me.m_statusbarItemAlarmStatus.BackColor = Color.Transparent
                            Me.m_statusbarItemAlarmStatus.LinkColor = Me.m_statusStrip.ForeColor
                        End If
                    End If
                End With
            End If
        End With
    End Sub

#End Region

#Region " Menu/Toolbar "

    ''' <summary>
    ''' Attached to the form and every child control, so the mouse side buttons navigate wherever
    ''' the pointer is.
    ''' </summary>
    Private Sub FormMain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' XButton1 goes back and XButton2 goes forward; the click handlers ignore their
            ' arguments, so Nothing is passed.
            If e.Button = System.Windows.Forms.MouseButtons.XButton1 Then
                ' Back button on mouse was pressed
                Me.ToolStripItemBack_Click(Nothing, Nothing)
            ElseIf e.Button = System.Windows.Forms.MouseButtons.XButton2 Then
                ' Forward button on mouse was pressed
                Me.ToolStripItemForward_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            ' Exceptions are only written to the console and the mouse event is otherwise ignored.
            System.Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the control tree recursively; controls added to a parent after this call get no
    ''' handler.
    ''' </summary>
    Private Sub AddMouseUpHandler(ByVal cntrl As System.Windows.Forms.Control)
        Try
            If cntrl Is Nothing Then Exit Sub
            ' Each call adds another handler, so handling the same control twice would navigate
            ' twice per click; AddView calls this only for views with a new ID.
            AddHandler cntrl.MouseUp, AddressOf FormMain_MouseUp
            If cntrl.Controls.Count > 0 Then
                ' Add handler to my children
                For Each cntrlChild As System.Windows.Forms.Control In cntrl.Controls
                    Me.AddMouseUpHandler(cntrlChild)
                Next
            End If
        Catch ex As Exception
            System.Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The back and forward buttons are re-evaluated after each move, since the history counts
    ''' change.
    ''' </summary>
    Private Sub ToolStripItemBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemBack.Click, m_toolbarItemBack.Click
        If m_navLinks IsNot Nothing Then
            m_navLinks.GoBack()
        End If
        Me.UpdateViewingButtons()
    End Sub

    Private Sub ToolStripItemForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemForward.Click, m_toolbarItemForward.Click
        If m_navLinks IsNot Nothing Then
            m_navLinks.GoForward()
        End If
        Me.UpdateViewingButtons()
    End Sub

    ''' <summary>
    ''' Sets CurrentLink to the home link registered in Load, then invokes it; when no link is
    ''' registered for the main view ID, nothing happens.
    ''' </summary>
    Private Sub ToolStripItemHome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemHome.Click, m_toolbarItemHome.Click
        If m_navLinks IsNot Nothing Then
            m_navLinks.CurrentLink = Viewing.ViewLinkServices.Items.GetByViewID(Viewing.ViewLinkServices.GetViewID(Me.m_frmViewMain))
            If m_navLinks.CurrentLink IsNot Nothing Then
                m_navLinks.CurrentLink.Invoke()
            End If
        End If
    End Sub

    ''' <summary>
    ''' New, Setup, Delete, SaveAs, Print and PrintPreview each go to the shown view's controller
    ''' through SendViewCommand; with no view shown they do nothing.
    ''' </summary>
    Private Sub ToolStripItemNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemNew.Click, m_toolbarItemNew.Click
        Me.SendViewCommand(Viewing.ViewCommandType.New)
    End Sub

    Private Sub ToolStripItemSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemSetup.Click, m_toolbarItemSetup.Click
        Me.SendViewCommand(Viewing.ViewCommandType.Setup)
    End Sub

    Private Sub ToolStripItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemDelete.Click, m_toolbarItemDelete.Click
        Me.SendViewCommand(Viewing.ViewCommandType.Delete)
    End Sub

    Private Sub ToolStripItemSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemSaveAs.Click, m_toolbarItemSaveAs.Click
        Me.SendViewCommand(Viewing.ViewCommandType.SaveAs)
    End Sub

    Private Sub ToolStripItemPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemPrint.Click, m_toolbarItemPrint.Click
        Me.SendViewCommand(Viewing.ViewCommandType.Print)
    End Sub

    Private Sub ToolStripItemPrintPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_menuItemPrintPreview.Click, m_toolbarItemPrintPreview.Click
        Me.SendViewCommand(Viewing.ViewCommandType.PrintPreview)
    End Sub

    ''' <summary>
    ''' The current user is cleared before the modal login form opens, so whoever was logged in
    ''' stays logged out until the form logs a user in.
    ''' </summary>
    Private Sub ToolStripItemLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemLogin.Click, m_toolbarItemLogin.Click
        DortaTra.Database.Database.UserServices.CurrentUser = Nothing
        Using itemForm As New Security.FormLogin
        If itemForm IsNot Nothing Then itemForm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The product website is opened through the shell's default handler.
    ''' </summary>
    Private Sub ToolStripItemWebsite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemWebsite.Click, m_toolbarItemWebsite.Click
        System.Diagnostics.Process.Start("http://www.northwind.example")
    End Sub

    ''' <summary>
    ''' Both full-screen items read their own Checked state after the click; the FullScreen setter
    ''' then brings the other item into step.
    ''' </summary>
    Private Sub MenuItemFullScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemFullScreen.Click
        Me.FullScreen = Me.m_menuItemFullScreen.Checked
    End Sub

    Private Sub ToolbarItemFullScreen_Click(sender As Object, e As EventArgs) Handles m_toolbarItemFullScreen.Click
        Me.FullScreen = Me.m_toolbarItemFullScreen.Checked
    End Sub

    ''' <summary>
    ''' The manual is a PDF in the startup folder opened by its shell file association; a failure
    ''' shows the shell's error dialog parented to this form, and exceptions are swallowed.
    ''' </summary>
    Private Sub ToolStripItemUserManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemManual.Click, m_toolbarItemManual.Click, m_notifyMenuItemManual.Click
        Try
            Dim itemProcess As System.Diagnostics.Process = New System.Diagnostics.Process
            If itemProcess IsNot Nothing Then
                itemProcess.StartInfo.UseShellExecute = True
                itemProcess.StartInfo.WorkingDirectory = Application.StartupPath
                itemProcess.StartInfo.FileName = "DortaTra.pdf"
                itemProcess.StartInfo.ErrorDialog = True
                itemProcess.StartInfo.ErrorDialogParentHandle = Me.Handle
                itemProcess.Start()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same single-instance check as the exit warning: an open About form with the same Name is
    ''' activated instead of showing a second one.
    ''' </summary>
    Private Sub ToolStripItemAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemAbout.Click, m_toolbarItemAbout.Click, m_notifyMenuItemAbout.Click
        Dim iFrmAbout As Form = New FormAbout()
        Dim i As Integer
        For i = 0 To Application.OpenForms.Count - 1
            If Application.OpenForms(i).Name.Equals(iFrmAbout.Name) Then
                iFrmAbout.Dispose()
                iFrmAbout = Application.OpenForms(i)
                iFrmAbout.Activate()
                Exit Sub
            End If
        Next
        ' When the main window is hidden, the dialog uses the default window location instead of
        ' its designer start position.
        If Not Me.Visible Then
            iFrmAbout.StartPosition = FormStartPosition.WindowsDefaultLocation
        End If
        iFrmAbout.ShowDialog(Me)
        iFrmAbout.Dispose()
    End Sub

    ''' <summary>
    ''' Exiting from the menu, toolbar or tray all pass through FormMain_Closing and its authority
    ''' and warning checks.
    ''' </summary>
    Private Sub ToolStripItemExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemExit.Click, m_toolbarItemExit.Click, m_notifyMenuItemExit.Click
        Me.Close()
    End Sub

#End Region

#Region " System Tray Icon "

    ''' <summary>
    ''' A minimized window is shown and restored to its last recorded state, falling back to Normal;
    ''' Activate then brings it to the front in every case.
    ''' </summary>
    Private Sub m_notifyMenuItemShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_notifyMenuItemShow.Click
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Show()
            If m_iPreviousWindowState <> FormWindowState.Minimized Then
                Me.WindowState = m_iPreviousWindowState
            Else
                Me.WindowState = FormWindowState.Normal
            End If
        End If
        Me.Activate()
    End Sub

    ''' <summary>
    ''' The status bar labels navigate only when the startup licence supports real-time data
    ''' collection; each builds a link from the target view's type and invokes it.
    ''' </summary>
    Private Sub m_statusbarItemDataCollectionError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_statusbarItemDataCollectionError.Click
        If DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.SupportsRealTimeDataCollection Then
            Dim iShowInstrumentDiagnostics As New Viewing.ViewLink(GetType(DataCollection.RealTime.FormViewRealTime))
            If iShowInstrumentDiagnostics IsNot Nothing Then iShowInstrumentDiagnostics.Invoke()
        End If
    End Sub

    Private Sub m_statusbarItemUnackedAlarms_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles m_statusbarItemUnackedAlarms.Click
        If DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.SupportsRealTimeDataCollection Then
            Dim iShowAlarmList As New Viewing.ViewLink(GetType(Alarming.FormViewAlarmsUnacked))
            If iShowAlarmList IsNot Nothing Then iShowAlarmList.Invoke()
        End If
    End Sub

    Private Sub m_statusbarItemAlarmStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_statusbarItemAlarmStatus.Click
        If DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.SupportsRealTimeDataCollection Then
            Dim iShowAlarmList As New Viewing.ViewLink(GetType(RealTimeStatus.FormViewRtStatusDataSets))
            If iShowAlarmList IsNot Nothing Then iShowAlarmList.Invoke()
        End If
    End Sub

#End Region

#Region " View Controls "

    ''' <summary>
    ''' Links whose view is not registered are ignored; otherwise the view's task panel and form
    ''' replace the ones currently docked.
    ''' </summary>
    Private Sub ViewLinkServices_InvokedLink(ByVal sender As Object, ByVal e As Viewing.EventArgsViewLink)
        If m_colViews IsNot Nothing AndAlso e IsNot Nothing Then
            Dim iFormView As Viewing.IFormView = m_colViews.GetByLink(e.ViewLink)
            If iFormView IsNot Nothing Then
                Me.m_dockTaskPanelContainer.FormPanel = iFormView.TaskPanel
                Me.m_dockViewContainer.ShowView(iFormView, e.ViewLink)
                ' During back/forward the navigator itself is invoking the link, so CurrentLink is
                ' left alone and the history is not rewritten.
                If Not Me.m_navLinks.IsInvokingLink Then Me.m_navLinks.CurrentLink = e.ViewLink
                Me.UpdateViewingButtons()
                If Me.m_ctlLinkRoadmap IsNot Nothing Then
                    Me.m_ctlLinkRoadmap.ViewLink = e.ViewLink
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Can only lower CanShow: a False from an earlier handler stays False, and a True becomes True
    ''' again only if a registered view's controller allows the link.
    ''' </summary>
    Private Sub ViewLinkServices_QueryCanInvokeLink(ByVal sender As Object, ByVal e As Viewing.EventArgsViewLinkCanShow)
        If e IsNot Nothing Then
            If e.CanShow Then
                ' Reset first so that links to unregistered views, or views without a controller,
                ' are refused.
                e.CanShow = False
                If m_colViews IsNot Nothing Then
                    Dim iFormView As Viewing.IFormView = m_colViews.GetByLink(e.ViewLink)
                    If iFormView IsNot Nothing AndAlso iFormView.Controller IsNot Nothing Then
                        e.CanShow = iFormView.Controller.CanShowView(e.ViewLink)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Views raise this to report whether a command is enabled; commands outside the six listed
    ''' change nothing.
    ''' </summary>
    Private Sub FormView_UpdateCommand(ByVal sender As Object, ByVal e As Viewing.EventArgsViewCommand)
        If m_colViews IsNot Nothing AndAlso sender IsNot Nothing AndAlso e IsNot Nothing Then
            Dim iFormView As Viewing.IFormView = m_colViews.GetShownFormView()
            ' Only the shown view may change the buttons; for example, a hidden graph view
            ' disabling Print leaves Print enabled for the data table view on screen.
            If sender Is iFormView Then
                Select Case e.Command
                    Case Viewing.ViewCommandType.New
                        Me.m_menuItemNew.Enabled = e.Enabled
                        Me.m_toolbarItemNew.Enabled = e.Enabled
                    Case Viewing.ViewCommandType.Setup
                        Me.m_menuItemSetup.Enabled = e.Enabled
                        Me.m_toolbarItemSetup.Enabled = e.Enabled
                    Case Viewing.ViewCommandType.Delete
                        Me.m_menuItemDelete.Enabled = e.Enabled
                        Me.m_toolbarItemDelete.Enabled = e.Enabled
                    Case Viewing.ViewCommandType.SaveAs
                        Me.m_menuItemSaveAs.Enabled = e.Enabled
                        Me.m_toolbarItemSaveAs.Enabled = e.Enabled
                    Case Viewing.ViewCommandType.Print
                        Me.m_menuItemPrint.Enabled = e.Enabled
                        Me.m_toolbarItemPrint.Enabled = e.Enabled
                    Case Viewing.ViewCommandType.PrintPreview
                        Me.m_menuItemPrintPreview.Enabled = e.Enabled
                        Me.m_toolbarItemPrintPreview.Enabled = e.Enabled
                End Select
            End If
        End If
    End Sub

#End Region

#Region " Database "

    ''' <summary>
    ''' The status bar user item keeps the shown user in its Tag so the next login can tell whether
    ''' the user changed.
    ''' </summary>
    Private Sub UserServices_UserLoggedIn(ByVal sender As Object, ByVal e As Global.Security.EventArgsUser)
        If e IsNot Nothing AndAlso e.User IsNot Nothing Then
            Dim iPreviousUser As Global.Security.ConfigUser = Nothing
            If Me.m_statusbarItemUser.Tag IsNot Nothing AndAlso (TypeOf Me.m_statusbarItemUser.Tag Is Global.Security.ConfigUser) Then iPreviousUser = Me.m_statusbarItemUser.Tag
            ' A logout log entry is written for the previous user only when a different user
            ' arrives; the same user again writes nothing.
            If iPreviousUser IsNot Nothing AndAlso Not e.User.Equals(iPreviousUser) Then
                DortaTra.Database.Database.LogServices.Write(iPreviousUser.NameFull, Logging.LogEntryType.Logout, String.Empty, False)
            End If
            ' A user with ID -1 gets the generic image and the not-logged-in text, yet is still
            ' stored in the Tag.
            If e.User.UserID = -1 Then
                Me.m_statusbarItemUser.Image = Images.User_16x16
                Me.m_statusbarItemUser.Text = DortaTra.Core.Strings.UserNotLoggedIn
                Me.m_statusbarItemUser.Tag = e.User
            Else
                ' Other users get the image the Users image list picks for them.
                Dim iImageIndex As Integer = WinForms.ImageLists.Users.GetImageIndexFrom(e.User)
                Me.m_statusbarItemUser.Image = DortaTra.WinForms.ImageLists.Users.ImageList_16x16.Images(iImageIndex)
                Me.m_statusbarItemUser.Text = e.User.NameFull
                Me.m_statusbarItemUser.Tag = e.User
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the user item, logs the logout and returns to the home view.
    ''' </summary>
    Private Sub UserServices_UserLoggedOut(ByVal sender As Object, ByVal e As Global.Security.EventArgsUser)
        Me.m_statusbarItemUser.Image = Images.User_16x16
        Me.m_statusbarItemUser.Text = DortaTra.Core.Strings.UserNotLoggedIn
        ' Clearing the Tag means the next login writes no second logout entry for this user.
        Me.m_statusbarItemUser.Tag = Nothing
        ' Reads e.User.NameFull, so the event must carry a user.
        DortaTra.Database.Database.LogServices.Write(e.User.NameFull, Logging.LogEntryType.Logout, String.Empty, False)

        ' Goes through ViewLinkServices.InvokeLink, so the home view is shown only if
        ' ViewLinkServices_QueryCanInvokeLink and the main view's controller allow it.
        If Me.m_frmViewMain IsNot Nothing AndAlso Me.m_frmViewMain.Controller IsNot Nothing Then Viewing.ViewLinkServices.InvokeLink(New Viewing.ViewLink(Me.m_frmViewMain.Controller.ViewID))
    End Sub

    ''' <summary>
    ''' Without a real-time licence, nothing here runs and the status items keep their designer
    ''' state.
    ''' </summary>
    Private Sub StatusServices_UpdatedSystemStatus(ByVal sender As Object, ByVal e As DataStructures.Statuses.EventArgsCurrentCompositeStateStatus(Of DataStructures.Statuses.CurrentSystemStatus))
        If DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.SupportsRealTimeDataCollection Then
            With Me.m_statusbarItemAlarmStatus
                Dim iPreviousAlarmStatus As DataStructures.Alarming.AlarmStatus = DataStructures.Alarming.AlarmStatuses.None
                ' The previously shown status comes from the Tag, or None when no status has been
                ' shown yet.
                If Me.m_statusbarItemAlarmStatus.Tag IsNot Nothing AndAlso TypeOf Me.m_statusbarItemAlarmStatus.Tag Is DataStructures.Alarming.AlarmStatus Then iPreviousAlarmStatus = Me.m_statusbarItemAlarmStatus.Tag
                ' The alarm status is read from StatusServices.SystemStatus, not from the event
                ' arguments.
                Dim iAlarmStatus As DataStructures.Alarming.AlarmStatus = DortaTra.Database.Statuses.StatusServices.SystemStatus.AlarmStatus
                ' Text and colours change only when the status changes, so repeated events do not
                ' reset the flashing colour set by the timer.
                If Not iPreviousAlarmStatus.Equals(iAlarmStatus) Then
                    ' Update text
                    Me.m_statusbarItemAlarmStatus.Text = iAlarmStatus.Name
                    Me.m_statusbarItemAlarmStatus.Tag = iAlarmStatus

                    ' A status above None is shown in its highlight colours; None hides the item.
                    If iAlarmStatus.CompareTo(DataStructures.Alarming.AlarmStatuses.None) > 0 Then
                        Me.m_statusbarItemAlarmStatus.BackColor = iAlarmStatus.Colors.Highlight
                        Me.m_statusbarItemAlarmStatus.LinkColor = iAlarmStatus.Colors.HighlightText
                        .Available = True
                    Else
                        Me.m_statusbarItemAlarmStatus.BackColor = Color.Transparent
                        Me.m_statusbarItemAlarmStatus.LinkColor = Me.m_statusStrip.ForeColor
                        .Available = False
                    End If
                End If

                ' A composite state without the UnackedAlarmsExist entry leaves the label's
                ' visibility unchanged.
                Dim oState As DataStructures.Statuses.CurrentStateStatus = CType(e.Status, DataStructures.Statuses.CurrentCompositeStateStatus).AllStates.Item(DataStructures.Statuses.StateTypes.UnackedAlarmsExist)
                If oState IsNot Nothing Then Me.m_statusbarItemUnackedAlarms.Available = oState.IsActive()

                oState = CType(e.Status, DataStructures.Statuses.CurrentCompositeStateStatus).AllStates.Item(DataStructures.Statuses.StateTypes.DataCollectionError)
                If oState IsNot Nothing Then Me.m_statusbarItemDataCollectionError.Available = oState.IsActive()
                ' Mono lays the strip out again only for items already placed on it, so a label
                ' that was hidden stays off the strip until it is laid out here.
                Me.m_statusStrip.PerformLayout()

                ' Runs after the labels are updated, because UpdateNotifyIcon reads their
                ' Available flags.
                Me.UpdateNotifyIcon()
            End With
        End If
    End Sub

    ''' <summary>
    ''' The archive label shows while an archive database is open and is hidden again when it
    ''' closes.
    ''' </summary>
    Private Sub DatabaseServices_OpenedArchive(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.m_statusbarItemArchive.Text = DortaTra.Core.Strings.DatabaseTypeArchive
        Me.m_statusbarItemArchive.Available = True
        Me.m_statusStrip.PerformLayout()
    End Sub

    Private Sub DatabaseServices_ClosedArchive(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.m_statusbarItemArchive.Available = False
    End Sub

#End Region

#Region " Properties "

    Private Sub PropertyManager_ModifiedProperty(ByVal sender As Object, ByVal e As DortaTra.Database.Properties.EventArgsProperty)
        ' Only the "login_enable" property matters here. If it is unset, login counts as enabled.
        If e IsNot Nothing AndAlso e.Key IsNot Nothing AndAlso "login_enable".Equals(e.Key) Then
            Me.m_menuItemLogin.Enabled = DortaTra.Database.Properties.PropertyManager.[Get](e.Key, True)
            ' The toolbar login button mirrors the menu item.
            Me.m_toolbarItemLogin.Enabled = Me.m_menuItemLogin.Enabled
        End If
    End Sub

#End Region

#Region " Helper Functions "

    ''' <summary>
    ''' Registers a view once: hooks mouse-up navigation, prepares its form for hosting, adds it to
    ''' m_colViews and listens for its command updates.
    ''' </summary>
    Private Sub AddView(ByVal frmView As Viewing.IFormView)
        ' A view without a controller, or whose view ID is already registered, is skipped
        ' silently.
        If m_colViews IsNot Nothing AndAlso frmView IsNot Nothing AndAlso frmView.Controller IsNot Nothing AndAlso Not m_colViews.Contains(frmView.Controller.ViewID) Then
            ' Add views mouse-up event to main form's handler for back/forward buttons
            Me.AddMouseUpHandler(If(frmView IsNot Nothing, frmView.Form, Nothing))
            Me.AddMouseUpHandler(If(frmView IsNot Nothing, If(frmView.TaskPanel IsNot Nothing, frmView.TaskPanel.Form, Nothing), Nothing))

            ' Prepare view and add to collection
            With frmView.Form
                ' A non-top-level, borderless form can be hosted inside the dock view container.
                .TopLevel = False
                .FormBorderStyle = Windows.Forms.FormBorderStyle.None
                ' Making the form visible once creates it and runs its Load before it is hidden
                ' again until the view container shows it.
                .Visible = True
                .Visible = False
                m_colViews.Add(frmView)
            End With

            ' Add handler to new view
            AddHandler frmView.UpdateCommand, AddressOf FormView_UpdateCommand
        End If
    End Sub

    ''' <summary>
    ''' Forwards a command to the controller of the view currently shown, if there is one.
    ''' </summary>
    Private Sub SendViewCommand(ByVal iCommand As Viewing.ViewCommandType)
        If m_colViews IsNot Nothing Then
            Dim iFormView As Viewing.IFormView = m_colViews.GetShownFormView()
            If iFormView IsNot Nothing AndAlso iFormView.Controller IsNot Nothing Then
                iFormView.Controller.SendCommand(iCommand)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Back and forward are enabled only while the navigator has links in that direction.
    ''' </summary>
    Private Sub UpdateViewingButtons()
        Dim blnEnable As Boolean = m_navLinks.BackLinks.Count > 0
        Me.m_menuItemBack.Enabled = blnEnable
        Me.m_toolbarItemBack.Enabled = blnEnable
        blnEnable = m_navLinks.ForwardLinks.Count > 0
        Me.m_menuItemForward.Enabled = blnEnable
        Me.m_toolbarItemForward.Enabled = blnEnable
    End Sub

    ''' <summary>
    ''' Builds the tray tooltip and icon with one source in priority order: data collection error,
    ''' then unacknowledged alarms, then alarm status, else the product name alone with the normal
    ''' icon.
    ''' </summary>
    Private Sub UpdateNotifyIcon()
        Dim iBuilder As New Text.StringBuilder
        iBuilder.Append(AppInfo.ProductName)
        Dim iIcon As Icon
        If Me.m_statusbarItemDataCollectionError.Available Then
            iBuilder.Append(System.Environment.NewLine)
            iBuilder.Append(Me.m_statusbarItemDataCollectionError.Text)
            iIcon = SystemTrayIcons.Error
        ElseIf Me.m_statusbarItemUnackedAlarms.Available Then
            iBuilder.Append(System.Environment.NewLine)
            iBuilder.Append(Me.m_statusbarItemUnackedAlarms.Text)
            iIcon = SystemTrayIcons.Alarm
        ElseIf Me.m_statusbarItemAlarmStatus.Available Then
            iBuilder.Append(System.Environment.NewLine)
            iBuilder.AppendFormat(DortaTra.Core.Strings.SystemTrayStatus, Me.m_statusbarItemAlarmStatus.Text)
            ' The alarm-status case uses the Alarm icon only when the system status equals Alarm;
            ' any other shown status uses the normal icon.
            If DortaTra.Database.Statuses.StatusServices.SystemStatus.AlarmStatus.Equals(DataStructures.Alarming.AlarmStatuses.Alarm, True) Then
                iIcon = SystemTrayIcons.Alarm
            Else
                iIcon = SystemTrayIcons.Normal
            End If
        Else
            iIcon = SystemTrayIcons.Normal
        End If
        ' NotifyIcon.Text accepts at most 63 characters, so the tooltip is cut there; for example,
        ' a 20-character name, a 2-character newline and a 50-character label make 72 characters,
        ' of which the last 9 are removed.
        If iBuilder.Length > 63 Then
            iBuilder.Remove(63, iBuilder.Length - 63)
        End If
        Me.m_notifyIcon.Icon = iIcon
        Me.m_notifyIcon.Text = iBuilder.ToString()
    End Sub

    ''' <summary>
    ''' Full screen is read from the border style: no border counts as full screen.
    ''' </summary>
    Public Property FullScreen() As Boolean
        Get
            Return Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        End Get
        Set(blnFullScreen As Boolean)
            ' Returning early when nothing changes keeps the window state untouched when the check
            ' items set a value the form already has.
            If blnFullScreen = Me.FullScreen Then Exit Property
            ' Both check items are brought into step with the new value.
            If Me.m_menuItemFullScreen.Checked <> blnFullScreen Then Me.m_menuItemFullScreen.Checked = blnFullScreen
            If Me.m_toolbarItemFullScreen.Checked <> blnFullScreen Then Me.m_toolbarItemFullScreen.Checked = blnFullScreen

            Me.m_menuStrip.Visible = Not blnFullScreen
            ' With the menu hidden, the toolbar Exit button becomes the visible way to exit.
            Me.m_toolbarItemExit.Visible = blnFullScreen

            If blnFullScreen Then
                ' A window already maximized is set to Normal first, so maximizing it again after
                ' removing the border resizes it to the borderless full screen.
                If Me.WindowState = FormWindowState.Maximized Then
                    Me.WindowState = FormWindowState.Normal
                End If
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                Me.WindowState = FormWindowState.Maximized
            Else
                ' Leaving full screen always returns to a sizable Normal window, not to the state
                ' before full screen.
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
                Me.WindowState = FormWindowState.Normal
            End If
        End Set
    End Property

#End Region

End Class
