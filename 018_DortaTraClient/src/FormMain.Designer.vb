<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        Dim ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
        Dim EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        Dim ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
        Dim ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        Dim ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
        Dim HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        Dim ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
        Dim m_statusbarItemSpacer As System.Windows.Forms.ToolStripStatusLabel
        Dim DockPanelSkin1 As WeifenLuo.WinFormsUI.Docking.DockPanelSkin = New WeifenLuo.WinFormsUI.Docking.DockPanelSkin()
        Dim AutoHideStripSkin1 As WeifenLuo.WinFormsUI.Docking.AutoHideStripSkin = New WeifenLuo.WinFormsUI.Docking.AutoHideStripSkin()
        Dim DockPanelGradient1 As WeifenLuo.WinFormsUI.Docking.DockPanelGradient = New WeifenLuo.WinFormsUI.Docking.DockPanelGradient()
        Dim TabGradient1 As WeifenLuo.WinFormsUI.Docking.TabGradient = New WeifenLuo.WinFormsUI.Docking.TabGradient()
        Dim DockPaneStripSkin1 As WeifenLuo.WinFormsUI.Docking.DockPaneStripSkin = New WeifenLuo.WinFormsUI.Docking.DockPaneStripSkin()
        Dim DockPaneStripGradient1 As WeifenLuo.WinFormsUI.Docking.DockPaneStripGradient = New WeifenLuo.WinFormsUI.Docking.DockPaneStripGradient()
        Dim TabGradient2 As WeifenLuo.WinFormsUI.Docking.TabGradient = New WeifenLuo.WinFormsUI.Docking.TabGradient()
        Dim DockPanelGradient2 As WeifenLuo.WinFormsUI.Docking.DockPanelGradient = New WeifenLuo.WinFormsUI.Docking.DockPanelGradient()
        Dim TabGradient3 As WeifenLuo.WinFormsUI.Docking.TabGradient = New WeifenLuo.WinFormsUI.Docking.TabGradient()
        Dim DockPaneStripToolWindowGradient1 As WeifenLuo.WinFormsUI.Docking.DockPaneStripToolWindowGradient = New WeifenLuo.WinFormsUI.Docking.DockPaneStripToolWindowGradient()
        Dim TabGradient4 As WeifenLuo.WinFormsUI.Docking.TabGradient = New WeifenLuo.WinFormsUI.Docking.TabGradient()
        Dim TabGradient5 As WeifenLuo.WinFormsUI.Docking.TabGradient = New WeifenLuo.WinFormsUI.Docking.TabGradient()
        Dim DockPanelGradient3 As WeifenLuo.WinFormsUI.Docking.DockPanelGradient = New WeifenLuo.WinFormsUI.Docking.DockPanelGradient()
        Dim TabGradient6 As WeifenLuo.WinFormsUI.Docking.TabGradient = New WeifenLuo.WinFormsUI.Docking.TabGradient()
        Dim TabGradient7 As WeifenLuo.WinFormsUI.Docking.TabGradient = New WeifenLuo.WinFormsUI.Docking.TabGradient()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.m_menuItemNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemPrintPreview = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemLogin = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemBack = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemForward = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemHome = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemWebsite = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemFullScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuStrip = New System.Windows.Forms.MenuStrip()
        Me.m_statusStrip = New System.Windows.Forms.StatusStrip()
        Me.m_statusbarItemUser = New System.Windows.Forms.ToolStripStatusLabel()
        Me.m_statusbarItemArchive = New System.Windows.Forms.ToolStripStatusLabel()
        Me.m_statusbarItemUnackedAlarms = New System.Windows.Forms.ToolStripStatusLabel()
        Me.m_statusbarItemDataCollectionError = New System.Windows.Forms.ToolStripStatusLabel()
        Me.m_statusbarItemAlarmStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.m_toolStrip = New System.Windows.Forms.ToolStrip()
        Me.m_toolbarItemBack = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemForward = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemHome = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemNew = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemSetup = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemDelete = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemSaveAs = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemPrint = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemPrintPreview = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemLogin = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemWebsite = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemManual = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemAbout = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemExit = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemFullScreen = New System.Windows.Forms.ToolStripButton()
        Me.m_toolbarItemNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.timFlashStatusBar = New System.Windows.Forms.Timer(Me.components)
        Me.m_toolStripContainer = New System.Windows.Forms.ToolStripContainer()
        Me.m_dockPanel = New WeifenLuo.WinFormsUI.Docking.DockPanel()
        Me.m_notifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.m_notifyMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.m_notifyMenuItemShow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.m_notifyMenuItemManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_notifyMenuItemAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.m_notifyMenuItemExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_formFontController = New Bribelio.WinForms.FontController(Me.components)
        FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        m_statusbarItemSpacer = New System.Windows.Forms.ToolStripStatusLabel()
        Me.m_menuStrip.SuspendLayout()
        Me.m_statusStrip.SuspendLayout()
        Me.m_toolStrip.SuspendLayout()
        Me.m_toolStripContainer.BottomToolStripPanel.SuspendLayout()
        Me.m_toolStripContainer.ContentPanel.SuspendLayout()
        Me.m_toolStripContainer.TopToolStripPanel.SuspendLayout()
        Me.m_toolStripContainer.SuspendLayout()
        Me.m_notifyMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'FileToolStripMenuItem
        '
        FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_menuItemNew, ToolStripSeparator1, Me.m_menuItemSaveAs, Me.m_menuItemPrint, Me.m_menuItemPrintPreview, ToolStripSeparator2, Me.m_menuItemLogin, ToolStripSeparator3, Me.m_menuItemExit})
        FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        FileToolStripMenuItem.Text = "&File"
        '
        'm_menuItemNew
        '
        Me.m_menuItemNew.Image = Images.New_16x16
        Me.m_menuItemNew.Name = "m_menuItemNew"
        Me.m_menuItemNew.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N
        Me.m_menuItemNew.Size = New System.Drawing.Size(163, 22)
        Me.m_menuItemNew.Text = "&New..."
        '
        'ToolStripSeparator1
        '
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New System.Drawing.Size(160, 6)
        '
        'm_menuItemSaveAs
        '
        Me.m_menuItemSaveAs.Image = Images.Save_16x16
        Me.m_menuItemSaveAs.Name = "m_menuItemSaveAs"
        Me.m_menuItemSaveAs.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S
        Me.m_menuItemSaveAs.Size = New System.Drawing.Size(163, 22)
        Me.m_menuItemSaveAs.Text = "&Save As..."
        '
        'm_menuItemPrint
        '
        Me.m_menuItemPrint.Image = Images.Print_16x16
        Me.m_menuItemPrint.Name = "m_menuItemPrint"
        Me.m_menuItemPrint.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P
        Me.m_menuItemPrint.Size = New System.Drawing.Size(163, 22)
        Me.m_menuItemPrint.Text = "&Print..."
        '
        'm_menuItemPrintPreview
        '
        Me.m_menuItemPrintPreview.Image = Images.PrintPreview_16x16
        Me.m_menuItemPrintPreview.Name = "m_menuItemPrintPreview"
        Me.m_menuItemPrintPreview.Size = New System.Drawing.Size(163, 22)
        Me.m_menuItemPrintPreview.Text = "Print Pre&view..."
        '
        'ToolStripSeparator2
        '
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New System.Drawing.Size(160, 6)
        '
        'm_menuItemLogin
        '
        Me.m_menuItemLogin.Image = Images.Logon_16x16
        Me.m_menuItemLogin.Name = "m_menuItemLogin"
        Me.m_menuItemLogin.Size = New System.Drawing.Size(163, 22)
        Me.m_menuItemLogin.Text = "&Login..."
        '
        'ToolStripSeparator3
        '
        ToolStripSeparator3.Name = "ToolStripSeparator3"
        ToolStripSeparator3.Size = New System.Drawing.Size(160, 6)
        '
        'm_menuItemExit
        '
        Me.m_menuItemExit.Name = "m_menuItemExit"
        Me.m_menuItemExit.Size = New System.Drawing.Size(163, 22)
        Me.m_menuItemExit.Text = "E&xit"
        '
        'EditToolStripMenuItem
        '
        EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_menuItemSetup, ToolStripSeparator4, Me.m_menuItemDelete})
        EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        EditToolStripMenuItem.Text = "&Edit"
        '
        'm_menuItemSetup
        '
        Me.m_menuItemSetup.Image = Images.Properties_16x16
        Me.m_menuItemSetup.Name = "m_menuItemSetup"
        Me.m_menuItemSetup.Size = New System.Drawing.Size(113, 22)
        Me.m_menuItemSetup.Text = "&Setup..."
        '
        'ToolStripSeparator4
        '
        ToolStripSeparator4.Name = "ToolStripSeparator4"
        ToolStripSeparator4.Size = New System.Drawing.Size(110, 6)
        '
        'm_menuItemDelete
        '
        Me.m_menuItemDelete.Image = Images.Delete_16x16
        Me.m_menuItemDelete.Name = "m_menuItemDelete"
        Me.m_menuItemDelete.Size = New System.Drawing.Size(113, 22)
        Me.m_menuItemDelete.Text = "&Delete"
        '
        'ViewToolStripMenuItem
        '
        ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {ToolStripMenuItem1, Me.m_menuItemWebsite, Me.m_menuItemFullScreen})
        ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        ViewToolStripMenuItem.Text = "&View"
        '
        'ToolStripMenuItem1
        '
        ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_menuItemBack, Me.m_menuItemForward, Me.m_menuItemHome})
        ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        ToolStripMenuItem1.Size = New System.Drawing.Size(178, 22)
        ToolStripMenuItem1.Text = "&Go To"
        '
        'm_menuItemBack
        '
        Me.m_menuItemBack.Image = Images.NavigateBack_16x16
        Me.m_menuItemBack.Name = "m_menuItemBack"
        Me.m_menuItemBack.ShortcutKeys = System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Left
        Me.m_menuItemBack.Size = New System.Drawing.Size(175, 22)
        Me.m_menuItemBack.Text = "&Back"
        '
        'm_menuItemForward
        '
        Me.m_menuItemForward.Image = Images.NavigateForward_16x16
        Me.m_menuItemForward.Name = "m_menuItemForward"
        Me.m_menuItemForward.ShortcutKeys = System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Right
        Me.m_menuItemForward.Size = New System.Drawing.Size(175, 22)
        Me.m_menuItemForward.Text = "&Forward"
        '
        'm_menuItemHome
        '
        Me.m_menuItemHome.Image = Images.Home_16x16
        Me.m_menuItemHome.Name = "m_menuItemHome"
        Me.m_menuItemHome.Size = New System.Drawing.Size(175, 22)
        Me.m_menuItemHome.Text = "&Home"
        '
        'm_menuItemWebsite
        '
        Me.m_menuItemWebsite.Image = Images.Website_16x16
        Me.m_menuItemWebsite.Name = "m_menuItemWebsite"
        Me.m_menuItemWebsite.Size = New System.Drawing.Size(178, 22)
        Me.m_menuItemWebsite.Text = "Northwind &Website"
        '
        'm_menuItemFullScreen
        '
        Me.m_menuItemFullScreen.CheckOnClick = True
        Me.m_menuItemFullScreen.Image = Images.FullScreen_16x16
        Me.m_menuItemFullScreen.Name = "m_menuItemFullScreen"
        Me.m_menuItemFullScreen.ShortcutKeys = System.Windows.Forms.Keys.F11
        Me.m_menuItemFullScreen.Size = New System.Drawing.Size(178, 22)
        Me.m_menuItemFullScreen.Text = "&Full Screen"
        '
        'HelpToolStripMenuItem
        '
        HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_menuItemManual, Me.m_menuItemAbout})
        HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        HelpToolStripMenuItem.Text = "&Help"
        '
        'm_menuItemManual
        '
        Me.m_menuItemManual.Image = Images.Help_16x16
        Me.m_menuItemManual.Name = "m_menuItemManual"
        Me.m_menuItemManual.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.m_menuItemManual.Size = New System.Drawing.Size(168, 22)
        Me.m_menuItemManual.Text = "User &Manual..."
        '
        'm_menuItemAbout
        '
        Me.m_menuItemAbout.Image = Images.About_16x16
        Me.m_menuItemAbout.Name = "m_menuItemAbout"
        Me.m_menuItemAbout.Size = New System.Drawing.Size(168, 22)
        Me.m_menuItemAbout.Text = "&About..."
        '
        'ToolStripSeparator5
        '
        ToolStripSeparator5.Name = "ToolStripSeparator5"
        ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator6
        '
        ToolStripSeparator6.Name = "ToolStripSeparator6"
        ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator7
        '
        ToolStripSeparator7.Name = "ToolStripSeparator7"
        ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator8
        '
        ToolStripSeparator8.Name = "ToolStripSeparator8"
        ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator9
        '
        ToolStripSeparator9.Name = "ToolStripSeparator9"
        ToolStripSeparator9.Size = New System.Drawing.Size(6, 25)
        '
        'm_statusbarItemSpacer
        '
        m_statusbarItemSpacer.Name = "m_statusbarItemSpacer"
        m_statusbarItemSpacer.Size = New System.Drawing.Size(794, 17)
        m_statusbarItemSpacer.Spring = True
        '
        'm_menuStrip
        '
        Me.m_menuStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.m_menuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {FileToolStripMenuItem, EditToolStripMenuItem, ViewToolStripMenuItem, HelpToolStripMenuItem})
        Me.m_menuStrip.Location = New System.Drawing.Point(0, 0)
        Me.m_menuStrip.Name = "m_menuStrip"
        Me.m_menuStrip.Size = New System.Drawing.Size(892, 24)
        Me.m_menuStrip.TabIndex = 0
        Me.m_menuStrip.Text = "MenuStrip1"
        '
        'm_statusStrip
        '
        Me.m_statusStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.m_statusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_statusbarItemUser, m_statusbarItemSpacer, Me.m_statusbarItemArchive, Me.m_statusbarItemUnackedAlarms, Me.m_statusbarItemDataCollectionError, Me.m_statusbarItemAlarmStatus})
        Me.m_statusStrip.Location = New System.Drawing.Point(0, 0)
        Me.m_statusStrip.Name = "m_statusStrip"
        Me.m_statusStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.m_statusStrip.Size = New System.Drawing.Size(892, 22)
        Me.m_statusStrip.TabIndex = 2
        Me.m_statusStrip.Text = "StatusStrip1"
        '
        'm_statusbarItemUser
        '
        Me.m_statusbarItemUser.Name = "m_statusbarItemUser"
        Me.m_statusbarItemUser.Size = New System.Drawing.Size(83, 17)
        Me.m_statusbarItemUser.Text = "Not Logged In"
        Me.m_statusbarItemUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'm_statusbarItemArchive
        '
        Me.m_statusbarItemArchive.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.m_statusbarItemArchive.Image = Images.ViewDatabase_16x16
        Me.m_statusbarItemArchive.Name = "m_statusbarItemArchive"
        Me.m_statusbarItemArchive.Size = New System.Drawing.Size(67, 20)
        Me.m_statusbarItemArchive.Text = "Archive"
        Me.m_statusbarItemArchive.Visible = False
        '
        'm_statusbarItemUnackedAlarms
        '
        Me.m_statusbarItemUnackedAlarms.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.m_statusbarItemUnackedAlarms.IsLink = True
        Me.m_statusbarItemUnackedAlarms.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.m_statusbarItemUnackedAlarms.Name = "m_statusbarItemUnackedAlarms"
        Me.m_statusbarItemUnackedAlarms.Size = New System.Drawing.Size(169, 19)
        Me.m_statusbarItemUnackedAlarms.Text = "Unacknowledged Alarms Exist"
        Me.m_statusbarItemUnackedAlarms.Visible = False
        '
        'm_statusbarItemDataCollectionError
        '
        Me.m_statusbarItemDataCollectionError.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.m_statusbarItemDataCollectionError.IsLink = True
        Me.m_statusbarItemDataCollectionError.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.m_statusbarItemDataCollectionError.Name = "m_statusbarItemDataCollectionError"
        Me.m_statusbarItemDataCollectionError.Size = New System.Drawing.Size(120, 19)
        Me.m_statusbarItemDataCollectionError.Text = "Data Collection Error"
        Me.m_statusbarItemDataCollectionError.Visible = False
        '
        'm_statusbarItemAlarmStatus
        '
        Me.m_statusbarItemAlarmStatus.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.m_statusbarItemAlarmStatus.IsLink = True
        Me.m_statusbarItemAlarmStatus.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.m_statusbarItemAlarmStatus.Name = "m_statusbarItemAlarmStatus"
        Me.m_statusbarItemAlarmStatus.Size = New System.Drawing.Size(78, 19)
        Me.m_statusbarItemAlarmStatus.Text = "Alarm Status"
        Me.m_statusbarItemAlarmStatus.Visible = False
        '
        'm_toolStrip
        '
        Me.m_toolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.m_toolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.m_toolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_toolbarItemBack, Me.m_toolbarItemForward, Me.m_toolbarItemHome, ToolStripSeparator5, Me.m_toolbarItemNew, Me.m_toolbarItemSetup, Me.m_toolbarItemDelete, ToolStripSeparator6, Me.m_toolbarItemSaveAs, Me.m_toolbarItemPrint, Me.m_toolbarItemPrintPreview, ToolStripSeparator7, Me.m_toolbarItemLogin, ToolStripSeparator8, Me.m_toolbarItemWebsite, Me.m_toolbarItemManual, Me.m_toolbarItemAbout, ToolStripSeparator9, Me.m_toolbarItemExit, Me.m_toolbarItemFullScreen, Me.m_toolbarItemNavigatorSeparator})
        Me.m_toolStrip.Location = New System.Drawing.Point(0, 24)
        Me.m_toolStrip.Name = "m_toolStrip"
        Me.m_toolStrip.Size = New System.Drawing.Size(892, 25)
        Me.m_toolStrip.Stretch = True
        Me.m_toolStrip.TabIndex = 1
        '
        'm_toolbarItemBack
        '
        Me.m_toolbarItemBack.Image = Images.NavigateBack_16x16
        Me.m_toolbarItemBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemBack.Name = "m_toolbarItemBack"
        Me.m_toolbarItemBack.Size = New System.Drawing.Size(52, 22)
        Me.m_toolbarItemBack.Text = "Back"
        '
        'm_toolbarItemForward
        '
        Me.m_toolbarItemForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemForward.Image = Images.NavigateForward_16x16
        Me.m_toolbarItemForward.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemForward.Name = "m_toolbarItemForward"
        Me.m_toolbarItemForward.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemForward.Text = "Forward"
        '
        'm_toolbarItemHome
        '
        Me.m_toolbarItemHome.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemHome.Image = Images.Home_16x16
        Me.m_toolbarItemHome.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemHome.Name = "m_toolbarItemHome"
        Me.m_toolbarItemHome.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemHome.Text = "Home"
        '
        'm_toolbarItemNew
        '
        Me.m_toolbarItemNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemNew.Image = Images.New_16x16
        Me.m_toolbarItemNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemNew.Name = "m_toolbarItemNew"
        Me.m_toolbarItemNew.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemNew.Text = "New"
        '
        'm_toolbarItemSetup
        '
        Me.m_toolbarItemSetup.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemSetup.Image = Images.Properties_16x16
        Me.m_toolbarItemSetup.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemSetup.Name = "m_toolbarItemSetup"
        Me.m_toolbarItemSetup.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemSetup.Text = "Setup"
        '
        'm_toolbarItemDelete
        '
        Me.m_toolbarItemDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemDelete.Image = Images.Delete_16x16
        Me.m_toolbarItemDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemDelete.Name = "m_toolbarItemDelete"
        Me.m_toolbarItemDelete.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemDelete.Text = "Delete"
        '
        'm_toolbarItemSaveAs
        '
        Me.m_toolbarItemSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemSaveAs.Image = Images.Save_16x16
        Me.m_toolbarItemSaveAs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemSaveAs.Name = "m_toolbarItemSaveAs"
        Me.m_toolbarItemSaveAs.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemSaveAs.Text = "Save As"
        '
        'm_toolbarItemPrint
        '
        Me.m_toolbarItemPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemPrint.Image = Images.Print_16x16
        Me.m_toolbarItemPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemPrint.Name = "m_toolbarItemPrint"
        Me.m_toolbarItemPrint.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemPrint.Text = "Print"
        '
        'm_toolbarItemPrintPreview
        '
        Me.m_toolbarItemPrintPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemPrintPreview.Image = Images.PrintPreview_16x16
        Me.m_toolbarItemPrintPreview.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemPrintPreview.Name = "m_toolbarItemPrintPreview"
        Me.m_toolbarItemPrintPreview.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemPrintPreview.Text = "Print Preview"
        '
        'm_toolbarItemLogin
        '
        Me.m_toolbarItemLogin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemLogin.Image = Images.Logon_16x16
        Me.m_toolbarItemLogin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemLogin.Name = "m_toolbarItemLogin"
        Me.m_toolbarItemLogin.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemLogin.Text = "Login/Logout"
        '
        'm_toolbarItemWebsite
        '
        Me.m_toolbarItemWebsite.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemWebsite.Image = Images.Website_16x16
        Me.m_toolbarItemWebsite.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemWebsite.Name = "m_toolbarItemWebsite"
        Me.m_toolbarItemWebsite.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemWebsite.Text = "Northwind Website"
        '
        'm_toolbarItemManual
        '
        Me.m_toolbarItemManual.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemManual.Image = Images.Help_16x16
        Me.m_toolbarItemManual.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemManual.Name = "m_toolbarItemManual"
        Me.m_toolbarItemManual.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemManual.Text = "User Manual"
        '
        'm_toolbarItemAbout
        '
        Me.m_toolbarItemAbout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemAbout.Image = Images.About_16x16
        Me.m_toolbarItemAbout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemAbout.Name = "m_toolbarItemAbout"
        Me.m_toolbarItemAbout.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemAbout.Text = "About"
        '
        'm_toolbarItemExit
        '
        Me.m_toolbarItemExit.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.m_toolbarItemExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_toolbarItemExit.Image = Images.Close_16x16
        Me.m_toolbarItemExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemExit.Name = "m_toolbarItemExit"
        Me.m_toolbarItemExit.Size = New System.Drawing.Size(23, 22)
        Me.m_toolbarItemExit.Text = "Exit"
        Me.m_toolbarItemExit.Visible = False
        '
        'm_toolbarItemFullScreen
        '
        Me.m_toolbarItemFullScreen.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.m_toolbarItemFullScreen.CheckOnClick = True
        Me.m_toolbarItemFullScreen.Image = Images.FullScreen_16x16
        Me.m_toolbarItemFullScreen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_toolbarItemFullScreen.Name = "m_toolbarItemFullScreen"
        Me.m_toolbarItemFullScreen.Size = New System.Drawing.Size(84, 22)
        Me.m_toolbarItemFullScreen.Text = "Full Screen"
        '
        'm_toolbarItemNavigatorSeparator
        '
        Me.m_toolbarItemNavigatorSeparator.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.m_toolbarItemNavigatorSeparator.Name = "m_toolbarItemNavigatorSeparator"
        Me.m_toolbarItemNavigatorSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'timFlashStatusBar
        '
        Me.timFlashStatusBar.Enabled = True
        Me.timFlashStatusBar.Interval = 500
        '
        'm_toolStripContainer
        '
        '
        'm_toolStripContainer.BottomToolStripPanel
        '
        Me.m_toolStripContainer.BottomToolStripPanel.Controls.Add(Me.m_statusStrip)
        '
        'm_toolStripContainer.ContentPanel
        '
        Me.m_toolStripContainer.ContentPanel.Controls.Add(Me.m_dockPanel)
        Me.m_toolStripContainer.ContentPanel.Size = New System.Drawing.Size(892, 495)
        Me.m_toolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_toolStripContainer.Location = New System.Drawing.Point(0, 0)
        Me.m_toolStripContainer.Name = "m_toolStripContainer"
        Me.m_toolStripContainer.Size = New System.Drawing.Size(892, 566)
        Me.m_toolStripContainer.TabIndex = 0
        Me.m_toolStripContainer.Text = "ToolStripContainer1"
        '
        'm_toolStripContainer.TopToolStripPanel
        '
        Me.m_toolStripContainer.TopToolStripPanel.Controls.Add(Me.m_menuStrip)
        Me.m_toolStripContainer.TopToolStripPanel.Controls.Add(Me.m_toolStrip)
        '
        'm_dockPanel
        '
        Me.m_dockPanel.ActiveAutoHideContent = Nothing
        Me.m_dockPanel.BackColor = System.Drawing.SystemColors.Control
        Me.m_dockPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_dockPanel.DockBackColor = System.Drawing.SystemColors.Control
        Me.m_dockPanel.DocumentStyle = WeifenLuo.WinFormsUI.Docking.DocumentStyle.DockingWindow
        Me.m_dockPanel.Location = New System.Drawing.Point(0, 0)
        Me.m_dockPanel.Name = "m_dockPanel"
        Me.m_dockPanel.Size = New System.Drawing.Size(892, 495)
        DockPanelGradient1.EndColor = System.Drawing.SystemColors.ControlLight
        DockPanelGradient1.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        DockPanelGradient1.StartColor = System.Drawing.SystemColors.ControlLight
        AutoHideStripSkin1.DockStripGradient = DockPanelGradient1
        TabGradient1.EndColor = System.Drawing.SystemColors.Control
        TabGradient1.StartColor = System.Drawing.SystemColors.Control
        TabGradient1.TextColor = System.Drawing.SystemColors.ControlDarkDark
        AutoHideStripSkin1.TabGradient = TabGradient1
        DockPanelSkin1.AutoHideStripSkin = AutoHideStripSkin1
        TabGradient2.EndColor = System.Drawing.SystemColors.ControlLightLight
        TabGradient2.StartColor = System.Drawing.SystemColors.ControlLightLight
        TabGradient2.TextColor = System.Drawing.SystemColors.ControlText
        DockPaneStripGradient1.ActiveTabGradient = TabGradient2
        DockPanelGradient2.EndColor = System.Drawing.SystemColors.Control
        DockPanelGradient2.StartColor = System.Drawing.SystemColors.Control
        DockPaneStripGradient1.DockStripGradient = DockPanelGradient2
        TabGradient3.EndColor = System.Drawing.SystemColors.ControlLight
        TabGradient3.StartColor = System.Drawing.SystemColors.ControlLight
        TabGradient3.TextColor = System.Drawing.SystemColors.ControlText
        DockPaneStripGradient1.InactiveTabGradient = TabGradient3
        DockPaneStripSkin1.DocumentGradient = DockPaneStripGradient1
        TabGradient4.EndColor = System.Drawing.SystemColors.ActiveCaption
        TabGradient4.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        TabGradient4.StartColor = System.Drawing.SystemColors.GradientActiveCaption
        TabGradient4.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        DockPaneStripToolWindowGradient1.ActiveCaptionGradient = TabGradient4
        TabGradient5.EndColor = System.Drawing.SystemColors.Control
        TabGradient5.StartColor = System.Drawing.SystemColors.Control
        TabGradient5.TextColor = System.Drawing.SystemColors.ControlText
        DockPaneStripToolWindowGradient1.ActiveTabGradient = TabGradient5
        DockPanelGradient3.EndColor = System.Drawing.SystemColors.Control
        DockPanelGradient3.StartColor = System.Drawing.SystemColors.Control
        DockPaneStripToolWindowGradient1.DockStripGradient = DockPanelGradient3
        TabGradient6.EndColor = System.Drawing.SystemColors.ActiveCaption
        TabGradient6.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        TabGradient6.StartColor = System.Drawing.SystemColors.GradientActiveCaption
        TabGradient6.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        DockPaneStripToolWindowGradient1.InactiveCaptionGradient = TabGradient6
        TabGradient7.EndColor = System.Drawing.Color.Transparent
        TabGradient7.StartColor = System.Drawing.Color.Transparent
        TabGradient7.TextColor = System.Drawing.SystemColors.ControlDarkDark
        DockPaneStripToolWindowGradient1.InactiveTabGradient = TabGradient7
        DockPaneStripSkin1.ToolWindowGradient = DockPaneStripToolWindowGradient1
        DockPanelSkin1.DockPaneStripSkin = DockPaneStripSkin1
        Me.m_dockPanel.Theme = New WeifenLuo.WinFormsUI.Docking.VS2005Theme(DockPanelSkin1)
        Me.m_dockPanel.TabIndex = 0
        '
        'm_notifyIcon
        '
        Me.m_notifyIcon.ContextMenuStrip = Me.m_notifyMenu
        '
        'm_notifyMenu
        '
        Me.m_notifyMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_notifyMenuItemShow, Me.ToolStripSeparator10, Me.m_notifyMenuItemManual, Me.m_notifyMenuItemAbout, Me.ToolStripSeparator11, Me.m_notifyMenuItemExit})
        Me.m_notifyMenu.Name = "m_notifyMenu"
        Me.m_notifyMenu.Size = New System.Drawing.Size(188, 104)
        '
        'm_notifyMenuItemShow
        '
        Me.m_notifyMenuItemShow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.m_notifyMenuItemShow.Image = Images.Window_16x16
        Me.m_notifyMenuItemShow.Name = "m_notifyMenuItemShow"
        Me.m_notifyMenuItemShow.Size = New System.Drawing.Size(187, 22)
        Me.m_notifyMenuItemShow.Text = "Show {0}"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(184, 6)
        '
        'm_notifyMenuItemManual
        '
        Me.m_notifyMenuItemManual.Image = Images.Help_16x16
        Me.m_notifyMenuItemManual.Name = "m_notifyMenuItemManual"
        Me.m_notifyMenuItemManual.Size = New System.Drawing.Size(187, 22)
        Me.m_notifyMenuItemManual.Text = "Open User Manual..."
        '
        'm_notifyMenuItemAbout
        '
        Me.m_notifyMenuItemAbout.Image = Images.About_16x16
        Me.m_notifyMenuItemAbout.Name = "m_notifyMenuItemAbout"
        Me.m_notifyMenuItemAbout.Size = New System.Drawing.Size(187, 22)
        Me.m_notifyMenuItemAbout.Text = "About this Software..."
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(184, 6)
        '
        'm_notifyMenuItemExit
        '
        Me.m_notifyMenuItemExit.Name = "m_notifyMenuItemExit"
        Me.m_notifyMenuItemExit.Size = New System.Drawing.Size(187, 22)
        Me.m_notifyMenuItemExit.Text = "Exit"
        '
        'm_formFontController
        '
        Me.m_formFontController.Target = Me
        '
        'FormMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(892, 566)
        Me.Controls.Add(Me.m_toolStripContainer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.m_menuStrip
        Me.Name = "FormMain"
        Me.Text = "DortaTra"
        Me.m_menuStrip.ResumeLayout(False)
        Me.m_menuStrip.PerformLayout()
        Me.m_statusStrip.ResumeLayout(False)
        Me.m_statusStrip.PerformLayout()
        Me.m_toolStrip.ResumeLayout(False)
        Me.m_toolStrip.PerformLayout()
        Me.m_toolStripContainer.BottomToolStripPanel.ResumeLayout(False)
        Me.m_toolStripContainer.BottomToolStripPanel.PerformLayout()
        Me.m_toolStripContainer.ContentPanel.ResumeLayout(False)
        Me.m_toolStripContainer.TopToolStripPanel.ResumeLayout(False)
        Me.m_toolStripContainer.TopToolStripPanel.PerformLayout()
        Me.m_toolStripContainer.ResumeLayout(False)
        Me.m_toolStripContainer.PerformLayout()
        Me.m_notifyMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents m_toolStripContainer As System.Windows.Forms.ToolStripContainer
    Friend WithEvents m_dockPanel As WeifenLuo.WinFormsUI.Docking.DockPanel
    Friend WithEvents m_menuItemNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemLogin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemBack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemForward As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemHome As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemWebsite As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemManual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_toolbarItemBack As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemHome As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemSetup As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemSaveAs As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemLogin As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemWebsite As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemManual As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemAbout As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_statusbarItemUser As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents m_statusbarItemArchive As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents m_statusbarItemUnackedAlarms As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents m_statusbarItemAlarmStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents m_statusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents m_toolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents m_statusbarItemDataCollectionError As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents m_notifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents m_menuItemFullScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_toolbarItemExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemFullScreen As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_toolbarItemNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents m_menuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents m_notifyMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents m_notifyMenuItemShow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents m_notifyMenuItemManual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_notifyMenuItemAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents m_notifyMenuItemExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_formFontController As Bribelio.WinForms.FontController
    Friend WithEvents m_menuItemPrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_toolbarItemPrintPreview As System.Windows.Forms.ToolStripButton
    Friend WithEvents timFlashStatusBar As System.Windows.Forms.Timer
End Class
