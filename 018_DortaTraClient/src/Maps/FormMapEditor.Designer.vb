Namespace Maps
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMapEditor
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

  Friend WithEvents canvasMap As UMD.HCIL.Piccolo.PCanvas
  Friend WithEvents lnkSetBackground As Bribelio.WinForms.ImageLinkLabel
  Friend WithEvents lnkRemoveBackground As Bribelio.WinForms.ImageLinkLabel
  Friend WithEvents lnkAddItem As Bribelio.WinForms.ImageLinkLabel
  Friend WithEvents lnkSetupItem As Bribelio.WinForms.ImageLinkLabel
  Friend WithEvents lnkDeleteItem As Bribelio.WinForms.ImageLinkLabel
  Friend WithEvents lblBackground As System.Windows.Forms.Label
  Friend WithEvents dlgFileOpen As System.Windows.Forms.OpenFileDialog
  Friend WithEvents pnlSide As System.Windows.Forms.Panel
  Friend WithEvents grpButtons As System.Windows.Forms.GroupBox
  Friend WithEvents btnOK As System.Windows.Forms.Button
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents boxBackground As Bribelio.WinForms.TaskPanel
  Friend WithEvents linBackground As Bribelio.WinForms.DividerLabel
  Friend WithEvents boxMapItems As Bribelio.WinForms.TaskPanel
  Friend WithEvents pnlTasks As System.Windows.Forms.Panel
  Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
  Friend WithEvents m_contextMenu As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents m_menuItemProperties As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents m_menuItemDelete As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents m_fontController As Bribelio.WinForms.FontController
  Friend WithEvents splitterBar As System.Windows.Forms.Splitter

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMapEditor))
    Me.lnkDeleteItem = New Bribelio.WinForms.ImageLinkLabel()
    Me.lnkSetupItem = New Bribelio.WinForms.ImageLinkLabel()
    Me.lnkAddItem = New Bribelio.WinForms.ImageLinkLabel()
    Me.lblBackground = New System.Windows.Forms.Label()
    Me.lnkRemoveBackground = New Bribelio.WinForms.ImageLinkLabel()
    Me.lnkSetBackground = New Bribelio.WinForms.ImageLinkLabel()
    Me.canvasMap = New UMD.HCIL.Piccolo.PCanvas()
    Me.m_contextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.m_menuItemProperties = New System.Windows.Forms.ToolStripMenuItem()
    Me.m_menuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
    Me.dlgFileOpen = New System.Windows.Forms.OpenFileDialog()
    Me.pnlSide = New System.Windows.Forms.Panel()
    Me.grpButtons = New System.Windows.Forms.GroupBox()
    Me.btnOK = New System.Windows.Forms.Button()
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.pnlTasks = New System.Windows.Forms.Panel()
    Me.boxMapItems = New Bribelio.WinForms.TaskPanel()
    Me.boxBackground = New Bribelio.WinForms.TaskPanel()
    Me.linBackground = New Bribelio.WinForms.DividerLabel()
    Me.splitterBar = New System.Windows.Forms.Splitter()
    Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
    Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
    Me.m_contextMenu.SuspendLayout()
    Me.pnlSide.SuspendLayout()
    Me.grpButtons.SuspendLayout()
    Me.pnlTasks.SuspendLayout()
    Me.boxMapItems.SuspendLayout()
    Me.boxBackground.SuspendLayout()
    Me.SuspendLayout()
    '
    'lnkDeleteItem
    '
    resources.ApplyResources(Me.lnkDeleteItem, "lnkDeleteItem")
    Me.lnkDeleteItem.AutoEllipsis = True
    Me.lnkDeleteItem.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkDeleteItem.Image = Images.Delete_16x16
    Me.lnkDeleteItem.Name = "lnkDeleteItem"
    '
    'lnkSetupItem
    '
    resources.ApplyResources(Me.lnkSetupItem, "lnkSetupItem")
    Me.lnkSetupItem.AutoEllipsis = True
    Me.lnkSetupItem.BackColor = System.Drawing.Color.Transparent
    Me.lnkSetupItem.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkSetupItem.Image = Images.Properties_16x16
    Me.lnkSetupItem.Name = "lnkSetupItem"
    '
    'lnkAddItem
    '
    resources.ApplyResources(Me.lnkAddItem, "lnkAddItem")
    Me.lnkAddItem.AutoEllipsis = True
    Me.lnkAddItem.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkAddItem.Image = Images.New_16x16
    Me.lnkAddItem.Name = "lnkAddItem"
    '
    'lblBackground
    '
    resources.ApplyResources(Me.lblBackground, "lblBackground")
    Me.lblBackground.AutoEllipsis = True
    Me.lblBackground.Name = "lblBackground"
    '
    'lnkRemoveBackground
    '
    resources.ApplyResources(Me.lnkRemoveBackground, "lnkRemoveBackground")
    Me.lnkRemoveBackground.AutoEllipsis = True
    Me.lnkRemoveBackground.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkRemoveBackground.Image = Images.Delete_16x16
    Me.lnkRemoveBackground.Name = "lnkRemoveBackground"
    '
    'lnkSetBackground
    '
    resources.ApplyResources(Me.lnkSetBackground, "lnkSetBackground")
    Me.lnkSetBackground.AutoEllipsis = True
    Me.lnkSetBackground.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkSetBackground.Image = Images.ViewMap_16x16
    Me.lnkSetBackground.Name = "lnkSetBackground"
    '
    'canvasMap
    '
    Me.canvasMap.AllowDrop = True
    Me.canvasMap.BackColor = System.Drawing.Color.White
    Me.canvasMap.ContextMenuStrip = Me.m_contextMenu
    resources.ApplyResources(Me.canvasMap, "canvasMap")
    Me.canvasMap.GridFitText = False
    Me.canvasMap.Name = "canvasMap"
    Me.canvasMap.RegionManagement = True
    '
    'm_contextMenu
    '
    Me.m_contextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_menuItemProperties, Me.m_menuItemDelete})
    Me.m_contextMenu.Name = "m_contextMenu"
    resources.ApplyResources(Me.m_contextMenu, "m_contextMenu")
    '
    'm_menuItemProperties
    '
    Me.m_menuItemProperties.Image = Images.Properties_16x16
    Me.m_menuItemProperties.Name = "m_menuItemProperties"
    resources.ApplyResources(Me.m_menuItemProperties, "m_menuItemProperties")
    '
    'm_menuItemDelete
    '
    Me.m_menuItemDelete.Image = Images.Delete_16x16
    Me.m_menuItemDelete.Name = "m_menuItemDelete"
    resources.ApplyResources(Me.m_menuItemDelete, "m_menuItemDelete")
    '
    'pnlSide
    '
    Me.pnlSide.BackColor = System.Drawing.Color.Transparent
    Me.pnlSide.Controls.Add(Me.grpButtons)
    Me.pnlSide.Controls.Add(Me.pnlTasks)
    resources.ApplyResources(Me.pnlSide, "pnlSide")
    Me.pnlSide.Name = "pnlSide"
    '
    'grpButtons
    '
    Me.grpButtons.Controls.Add(Me.btnOK)
    Me.grpButtons.Controls.Add(Me.btnCancel)
    resources.ApplyResources(Me.grpButtons, "grpButtons")
    Me.grpButtons.Name = "grpButtons"
    Me.grpButtons.TabStop = False
    '
    'btnOK
    '
    resources.ApplyResources(Me.btnOK, "btnOK")
    Me.btnOK.Name = "btnOK"
    '
    'btnCancel
    '
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    resources.ApplyResources(Me.btnCancel, "btnCancel")
    Me.btnCancel.Name = "btnCancel"
    '
    'pnlTasks
    '
    Me.pnlTasks.BackColor = System.Drawing.Color.Transparent
    Me.pnlTasks.Controls.Add(Me.boxMapItems)
    Me.pnlTasks.Controls.Add(Me.boxBackground)
    resources.ApplyResources(Me.pnlTasks, "pnlTasks")
    Me.pnlTasks.Name = "pnlTasks"
    '
    'boxMapItems
    '
    Me.boxMapItems.BackColor = System.Drawing.Color.Transparent
    Me.boxMapItems.BorderColor = System.Drawing.SystemColors.InactiveCaption
    Me.boxMapItems.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
    Me.boxMapItems.Controls.Add(Me.lnkDeleteItem)
    Me.boxMapItems.Controls.Add(Me.lnkAddItem)
    Me.boxMapItems.Controls.Add(Me.lnkSetupItem)
    resources.ApplyResources(Me.boxMapItems, "boxMapItems")
    Me.boxMapItems.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
    Me.boxMapItems.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.boxMapItems.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
    Me.boxMapItems.Name = "boxMapItems"
    Me.boxMapItems.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
    Me.boxMapItems.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
    '
    'boxBackground
    '
    Me.boxBackground.BackColor = System.Drawing.Color.Transparent
    Me.boxBackground.BorderColor = System.Drawing.SystemColors.InactiveCaption
    Me.boxBackground.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
    Me.boxBackground.Controls.Add(Me.lblBackground)
    Me.boxBackground.Controls.Add(Me.linBackground)
    Me.boxBackground.Controls.Add(Me.lnkSetBackground)
    Me.boxBackground.Controls.Add(Me.lnkRemoveBackground)
    resources.ApplyResources(Me.boxBackground, "boxBackground")
    Me.boxBackground.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
    Me.boxBackground.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.boxBackground.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
    Me.boxBackground.Name = "boxBackground"
    Me.boxBackground.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
    Me.boxBackground.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
    '
    'linBackground
    '
    resources.ApplyResources(Me.linBackground, "linBackground")
    Me.linBackground.Name = "linBackground"
    '
    'splitterBar
    '
    resources.ApplyResources(Me.splitterBar, "splitterBar")
    Me.splitterBar.Name = "splitterBar"
    Me.splitterBar.TabStop = False
    '
    'BackgroundExtender1
    '
    Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
    Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
    Me.BackgroundExtender1.ControlToExtend = Me.pnlTasks
    Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
    Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
    '
    'm_fontController
    '
    Me.m_fontController.Target = Me
    '
    'FormMapEditor
    '
    Me.AcceptButton = Me.btnOK
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.CancelButton = Me.btnCancel
    Me.Controls.Add(Me.splitterBar)
    Me.Controls.Add(Me.canvasMap)
    Me.Controls.Add(Me.pnlSide)
    Me.MinimizeBox = False
    Me.Name = "FormMapEditor"
    Me.ShowInTaskbar = False
    Me.m_contextMenu.ResumeLayout(False)
    Me.pnlSide.ResumeLayout(False)
    Me.grpButtons.ResumeLayout(False)
    Me.pnlTasks.ResumeLayout(False)
    Me.boxMapItems.ResumeLayout(False)
    Me.boxBackground.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
End Namespace
