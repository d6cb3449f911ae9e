Namespace RealTimeStatus
Partial Class FormPanelRtStatusDataSets
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblFilterLocation As System.Windows.Forms.Label
    Friend WithEvents cmbFilterLocation As System.Windows.Forms.ComboBox
    Friend WithEvents lblFilterInstrument As System.Windows.Forms.Label
    Friend WithEvents cmbFilterInstrument As System.Windows.Forms.ComboBox
    Friend WithEvents lblFilterDataType As System.Windows.Forms.Label
    Friend WithEvents cmbFilterDataType As System.Windows.Forms.ComboBox
    Friend WithEvents lnkViewAlarmTriggers As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents boxTasks As Bribelio.WinForms.TaskPanel
    Friend WithEvents boxFilter As Bribelio.WinForms.TaskPanel
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents cmbFilterAlarmGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblFilterAlarmGroup As System.Windows.Forms.Label
    Friend WithEvents lnkViewAlarmLog As Bribelio.WinForms.ImageLinkLabel

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPanelRtStatusDataSets))
		Me.cmbFilterDataType = New System.Windows.Forms.ComboBox()
		Me.lblFilterDataType = New System.Windows.Forms.Label()
		Me.cmbFilterInstrument = New System.Windows.Forms.ComboBox()
		Me.lblFilterInstrument = New System.Windows.Forms.Label()
		Me.cmbFilterLocation = New System.Windows.Forms.ComboBox()
		Me.lblFilterLocation = New System.Windows.Forms.Label()
		Me.lnkViewAlarmLog = New Bribelio.WinForms.ImageLinkLabel()
		Me.lnkViewAlarmTriggers = New Bribelio.WinForms.ImageLinkLabel()
		Me.boxTasks = New Bribelio.WinForms.TaskPanel()
		Me.boxFilter = New Bribelio.WinForms.TaskPanel()
		Me.cmbFilterAlarmGroup = New System.Windows.Forms.ComboBox()
		Me.lblFilterAlarmGroup = New System.Windows.Forms.Label()
		Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
		Me.boxTasks.SuspendLayout()
		Me.boxFilter.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmbFilterDataType
		'
		resources.ApplyResources(Me.cmbFilterDataType, "cmbFilterDataType")
		Me.cmbFilterDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbFilterDataType.Name = "cmbFilterDataType"
		Me.cmbFilterDataType.Sorted = True
		'
		'lblFilterDataType
		'
		resources.ApplyResources(Me.lblFilterDataType, "lblFilterDataType")
		Me.lblFilterDataType.Name = "lblFilterDataType"
		'
		'cmbFilterInstrument
		'
		resources.ApplyResources(Me.cmbFilterInstrument, "cmbFilterInstrument")
		Me.cmbFilterInstrument.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbFilterInstrument.Name = "cmbFilterInstrument"
		Me.cmbFilterInstrument.Sorted = True
		'
		'lblFilterInstrument
		'
		resources.ApplyResources(Me.lblFilterInstrument, "lblFilterInstrument")
		Me.lblFilterInstrument.Name = "lblFilterInstrument"
		'
		'cmbFilterLocation
		'
		resources.ApplyResources(Me.cmbFilterLocation, "cmbFilterLocation")
		Me.cmbFilterLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbFilterLocation.Name = "cmbFilterLocation"
		Me.cmbFilterLocation.Sorted = True
		'
		'lblFilterLocation
		'
		resources.ApplyResources(Me.lblFilterLocation, "lblFilterLocation")
		Me.lblFilterLocation.Name = "lblFilterLocation"
		'
		'lnkViewAlarmLog
		'
		resources.ApplyResources(Me.lnkViewAlarmLog, "lnkViewAlarmLog")
		Me.lnkViewAlarmLog.AutoEllipsis = True
		Me.lnkViewAlarmLog.Cursor = System.Windows.Forms.Cursors.Hand
		Me.lnkViewAlarmLog.Image = Images.ViewAlarmLog_16x16
		Me.lnkViewAlarmLog.Name = "lnkViewAlarmLog"
		'
		'lnkViewAlarmTriggers
		'
		resources.ApplyResources(Me.lnkViewAlarmTriggers, "lnkViewAlarmTriggers")
		Me.lnkViewAlarmTriggers.AutoEllipsis = True
		Me.lnkViewAlarmTriggers.Cursor = System.Windows.Forms.Cursors.Hand
		Me.lnkViewAlarmTriggers.Image = Images.ViewAlarmTriggers_16x16
		Me.lnkViewAlarmTriggers.Name = "lnkViewAlarmTriggers"
		'
		'boxTasks
		'
		Me.boxTasks.BackColor = System.Drawing.Color.Transparent
		Me.boxTasks.BorderColor = System.Drawing.SystemColors.InactiveCaption
		Me.boxTasks.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
		Me.boxTasks.Controls.Add(Me.lnkViewAlarmLog)
		Me.boxTasks.Controls.Add(Me.lnkViewAlarmTriggers)
		resources.ApplyResources(Me.boxTasks, "boxTasks")
		Me.boxTasks.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
		Me.boxTasks.HeaderImage = Images.Tasks_32x32
		Me.boxTasks.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
		Me.boxTasks.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
		Me.boxTasks.Name = "boxTasks"
		Me.boxTasks.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
		Me.boxTasks.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
		'
		'boxFilter
		'
		Me.boxFilter.BackColor = System.Drawing.Color.Transparent
		Me.boxFilter.BorderColor = System.Drawing.SystemColors.InactiveCaption
		Me.boxFilter.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
		Me.boxFilter.Controls.Add(Me.cmbFilterAlarmGroup)
		Me.boxFilter.Controls.Add(Me.lblFilterAlarmGroup)
		Me.boxFilter.Controls.Add(Me.cmbFilterDataType)
		Me.boxFilter.Controls.Add(Me.lblFilterLocation)
		Me.boxFilter.Controls.Add(Me.lblFilterDataType)
		Me.boxFilter.Controls.Add(Me.cmbFilterLocation)
		Me.boxFilter.Controls.Add(Me.cmbFilterInstrument)
		Me.boxFilter.Controls.Add(Me.lblFilterInstrument)
		resources.ApplyResources(Me.boxFilter, "boxFilter")
		Me.boxFilter.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
		Me.boxFilter.HeaderImage = Images.Filter_32x32
		Me.boxFilter.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
		Me.boxFilter.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
		Me.boxFilter.Name = "boxFilter"
		Me.boxFilter.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
		Me.boxFilter.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
		'
		'cmbFilterAlarmGroup
		'
		resources.ApplyResources(Me.cmbFilterAlarmGroup, "cmbFilterAlarmGroup")
		Me.cmbFilterAlarmGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbFilterAlarmGroup.FormattingEnabled = True
		Me.cmbFilterAlarmGroup.Name = "cmbFilterAlarmGroup"
		Me.cmbFilterAlarmGroup.Sorted = True
		'
		'lblFilterAlarmGroup
		'
		resources.ApplyResources(Me.lblFilterAlarmGroup, "lblFilterAlarmGroup")
		Me.lblFilterAlarmGroup.Name = "lblFilterAlarmGroup"
		'
		'BackgroundExtender1
		'
		Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
		Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
		Me.BackgroundExtender1.ControlToExtend = Me
		Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
		Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
		'
		'FormPanelRtStatusDataSets
		'
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.ControlBox = False
		Me.Controls.Add(Me.boxFilter)
		Me.Controls.Add(Me.boxTasks)
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormPanelRtStatusDataSets"
		Me.ShowInTaskbar = False
		Me.boxTasks.ResumeLayout(False)
		Me.boxFilter.ResumeLayout(False)
		Me.boxFilter.PerformLayout()
		Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
