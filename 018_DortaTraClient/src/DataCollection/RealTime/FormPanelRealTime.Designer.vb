Imports System.ComponentModel
Imports Bribelio.Core
Imports Bribelio.WinForms
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Instrumentation.IO
Imports DortaTra.DataStructures.Locations
Imports DortaTra.Database
Imports DortaTra.Database.Instrumentation
Imports DortaTra.Database.Locations
Namespace DataCollection.RealTime
Partial Class FormPanelRealTime
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FormPanelRealTime))
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.boxDetails = New Bribelio.WinForms.TaskPanel()
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.boxInstrument = New Bribelio.WinForms.TaskPanel()
        Me.lnkStopValidationMode = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkStartValidationMode = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkResumeSamplingInstrument = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkPauseSamplingInstrument = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkStopSamplingInstrument = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkStartSamplingInstrument = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkRemoveInstrument = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkDisableInstrument = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkEnableInstrument = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkSetupInstrument = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkAddInstrument = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxConnection = New Bribelio.WinForms.TaskPanel()
        Me.lnkRemoveConn = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkDisableConn = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkEnableConn = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkSetupConn = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkDiscoverApexs = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkAddConnEthernet = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkAddConnSerial = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxDetails.SuspendLayout()
        Me.boxInstrument.SuspendLayout()
        Me.boxConnection.SuspendLayout()
        Me.SuspendLayout()
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'boxDetails
        '
        Me.boxDetails.BackColor = System.Drawing.Color.Transparent
        Me.boxDetails.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxDetails.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxDetails.Controls.Add(Me.lblDetails)
        resources.ApplyResources(Me.boxDetails, "boxDetails")
        Me.boxDetails.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.HeaderImage = Images.Details_32x32
        Me.boxDetails.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxDetails.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxDetails.Name = "boxDetails"
        Me.boxDetails.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressSpecial
        '
        'lblDetails
        '
        resources.ApplyResources(Me.lblDetails, "lblDetails")
        Me.lblDetails.AutoEllipsis = True
        Me.lblDetails.Name = "lblDetails"
        '
        'boxInstrument
        '
        Me.boxInstrument.BackColor = System.Drawing.Color.Transparent
        Me.boxInstrument.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxInstrument.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxInstrument.Controls.Add(Me.lnkStopValidationMode)
        Me.boxInstrument.Controls.Add(Me.lnkStartValidationMode)
        Me.boxInstrument.Controls.Add(Me.lnkResumeSamplingInstrument)
        Me.boxInstrument.Controls.Add(Me.lnkPauseSamplingInstrument)
        Me.boxInstrument.Controls.Add(Me.lnkStopSamplingInstrument)
        Me.boxInstrument.Controls.Add(Me.lnkStartSamplingInstrument)
        Me.boxInstrument.Controls.Add(Me.lnkRemoveInstrument)
        Me.boxInstrument.Controls.Add(Me.lnkDisableInstrument)
        Me.boxInstrument.Controls.Add(Me.lnkEnableInstrument)
        Me.boxInstrument.Controls.Add(Me.lnkSetupInstrument)
        Me.boxInstrument.Controls.Add(Me.lnkAddInstrument)
        resources.ApplyResources(Me.boxInstrument, "boxInstrument")
        Me.boxInstrument.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxInstrument.HeaderImage = Images.ViewInstruments_32x32
        Me.boxInstrument.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxInstrument.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxInstrument.Name = "boxInstrument"
        Me.boxInstrument.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxInstrument.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressSpecial
        '
        'lnkStopValidationMode
        '
        Me.lnkStopValidationMode.AutoEllipsis = True
        Me.lnkStopValidationMode.BackColor = System.Drawing.Color.Transparent
        Me.lnkStopValidationMode.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkStopValidationMode, "lnkStopValidationMode")
        Me.lnkStopValidationMode.Image = Icons.StopSampling_16x16
        Me.lnkStopValidationMode.Name = "lnkStopValidationMode"
        '
        'lnkStartValidationMode
        '
        Me.lnkStartValidationMode.AutoEllipsis = True
        Me.lnkStartValidationMode.BackColor = System.Drawing.Color.Transparent
        Me.lnkStartValidationMode.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkStartValidationMode, "lnkStartValidationMode")
        Me.lnkStartValidationMode.Image = Icons.StartSampling_16x16
        Me.lnkStartValidationMode.Name = "lnkStartValidationMode"
        '
        'lnkResumeSamplingInstrument
        '
        Me.lnkResumeSamplingInstrument.AutoEllipsis = True
        Me.lnkResumeSamplingInstrument.BackColor = System.Drawing.Color.Transparent
        Me.lnkResumeSamplingInstrument.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkResumeSamplingInstrument, "lnkResumeSamplingInstrument")
        Me.lnkResumeSamplingInstrument.Image = Icons.ResumeSampling_16x16
        Me.lnkResumeSamplingInstrument.Name = "lnkResumeSamplingInstrument"
        '
        'lnkPauseSamplingInstrument
        '
        Me.lnkPauseSamplingInstrument.AutoEllipsis = True
        Me.lnkPauseSamplingInstrument.BackColor = System.Drawing.Color.Transparent
        Me.lnkPauseSamplingInstrument.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkPauseSamplingInstrument, "lnkPauseSamplingInstrument")
        Me.lnkPauseSamplingInstrument.Image = Icons.Pause_16x16
        Me.lnkPauseSamplingInstrument.Name = "lnkPauseSamplingInstrument"
        '
        'lnkStopSamplingInstrument
        '
        Me.lnkStopSamplingInstrument.AutoEllipsis = True
        Me.lnkStopSamplingInstrument.BackColor = System.Drawing.Color.Transparent
        Me.lnkStopSamplingInstrument.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkStopSamplingInstrument, "lnkStopSamplingInstrument")
        Me.lnkStopSamplingInstrument.Image = Icons.StopSampling_16x16
        Me.lnkStopSamplingInstrument.Name = "lnkStopSamplingInstrument"
        '
        'lnkStartSamplingInstrument
        '
        Me.lnkStartSamplingInstrument.AutoEllipsis = True
        Me.lnkStartSamplingInstrument.BackColor = System.Drawing.Color.Transparent
        Me.lnkStartSamplingInstrument.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkStartSamplingInstrument, "lnkStartSamplingInstrument")
        Me.lnkStartSamplingInstrument.Image = Icons.StartSampling_16x16
        Me.lnkStartSamplingInstrument.Name = "lnkStartSamplingInstrument"
        '
        'lnkRemoveInstrument
        '
        Me.lnkRemoveInstrument.AutoEllipsis = True
        Me.lnkRemoveInstrument.BackColor = System.Drawing.Color.Transparent
        Me.lnkRemoveInstrument.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkRemoveInstrument, "lnkRemoveInstrument")
        Me.lnkRemoveInstrument.Image = Images.Delete_16x16
        Me.lnkRemoveInstrument.Name = "lnkRemoveInstrument"
        '
        'lnkDisableInstrument
        '
        Me.lnkDisableInstrument.AutoEllipsis = True
        Me.lnkDisableInstrument.BackColor = System.Drawing.Color.Transparent
        Me.lnkDisableInstrument.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkDisableInstrument, "lnkDisableInstrument")
        Me.lnkDisableInstrument.Image = Images.Stop_16x16
        Me.lnkDisableInstrument.Name = "lnkDisableInstrument"
        '
        'lnkEnableInstrument
        '
        Me.lnkEnableInstrument.AutoEllipsis = True
        Me.lnkEnableInstrument.BackColor = System.Drawing.Color.Transparent
        Me.lnkEnableInstrument.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkEnableInstrument, "lnkEnableInstrument")
        Me.lnkEnableInstrument.Image = Images.Start_16x16
        Me.lnkEnableInstrument.Name = "lnkEnableInstrument"
        '
        'lnkSetupInstrument
        '
        Me.lnkSetupInstrument.AutoEllipsis = True
        Me.lnkSetupInstrument.BackColor = System.Drawing.Color.Transparent
        Me.lnkSetupInstrument.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkSetupInstrument, "lnkSetupInstrument")
        Me.lnkSetupInstrument.Image = Images.Properties_16x16
        Me.lnkSetupInstrument.Name = "lnkSetupInstrument"
        '
        'lnkAddInstrument
        '
        Me.lnkAddInstrument.AutoEllipsis = True
        Me.lnkAddInstrument.BackColor = System.Drawing.Color.Transparent
        Me.lnkAddInstrument.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkAddInstrument, "lnkAddInstrument")
        Me.lnkAddInstrument.Image = Images.ViewInstruments_16x16
        Me.lnkAddInstrument.Name = "lnkAddInstrument"
        '
        'boxConnection
        '
        Me.boxConnection.BackColor = System.Drawing.Color.Transparent
        Me.boxConnection.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxConnection.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxConnection.Controls.Add(Me.lnkRemoveConn)
        Me.boxConnection.Controls.Add(Me.lnkDisableConn)
        Me.boxConnection.Controls.Add(Me.lnkEnableConn)
        Me.boxConnection.Controls.Add(Me.lnkSetupConn)
        Me.boxConnection.Controls.Add(Me.lnkDiscoverApexs)
        Me.boxConnection.Controls.Add(Me.lnkAddConnEthernet)
        Me.boxConnection.Controls.Add(Me.lnkAddConnSerial)
        resources.ApplyResources(Me.boxConnection, "boxConnection")
        Me.boxConnection.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxConnection.HeaderImage = Images.SerialPort_32x32
        Me.boxConnection.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxConnection.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxConnection.Name = "boxConnection"
        Me.boxConnection.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxConnection.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressSpecial
        '
        'lnkRemoveConn
        '
        Me.lnkRemoveConn.AutoEllipsis = True
        Me.lnkRemoveConn.BackColor = System.Drawing.Color.Transparent
        Me.lnkRemoveConn.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkRemoveConn, "lnkRemoveConn")
        Me.lnkRemoveConn.Image = Images.Delete_16x16
        Me.lnkRemoveConn.Name = "lnkRemoveConn"
        '
        'lnkDisableConn
        '
        Me.lnkDisableConn.AutoEllipsis = True
        Me.lnkDisableConn.BackColor = System.Drawing.Color.Transparent
        Me.lnkDisableConn.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkDisableConn, "lnkDisableConn")
        Me.lnkDisableConn.Image = Images.Disable_16x16
        Me.lnkDisableConn.Name = "lnkDisableConn"
        '
        'lnkEnableConn
        '
        Me.lnkEnableConn.AutoEllipsis = True
        Me.lnkEnableConn.BackColor = System.Drawing.Color.Transparent
        Me.lnkEnableConn.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkEnableConn, "lnkEnableConn")
        Me.lnkEnableConn.Image = Images.Enable_16x16
        Me.lnkEnableConn.Name = "lnkEnableConn"
        '
        'lnkSetupConn
        '
        Me.lnkSetupConn.AutoEllipsis = True
        Me.lnkSetupConn.BackColor = System.Drawing.Color.Transparent
        Me.lnkSetupConn.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkSetupConn, "lnkSetupConn")
        Me.lnkSetupConn.Image = Images.Properties_16x16
        Me.lnkSetupConn.Name = "lnkSetupConn"
        '
        'lnkDiscoverApexs
        '
        Me.lnkDiscoverApexs.AutoEllipsis = True
        Me.lnkDiscoverApexs.BackColor = System.Drawing.Color.Transparent
        Me.lnkDiscoverApexs.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkDiscoverApexs, "lnkDiscoverApexs")
        Me.lnkDiscoverApexs.Image = Images.Zoom_16x16
        Me.lnkDiscoverApexs.Name = "lnkDiscoverApexs"
        '
        'lnkAddConnEthernet
        '
        Me.lnkAddConnEthernet.AutoEllipsis = True
        Me.lnkAddConnEthernet.BackColor = System.Drawing.Color.Transparent
        Me.lnkAddConnEthernet.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkAddConnEthernet, "lnkAddConnEthernet")
        Me.lnkAddConnEthernet.Image = Images.Ethernet_16x16
        Me.lnkAddConnEthernet.Name = "lnkAddConnEthernet"
        '
        'lnkAddConnSerial
        '
        Me.lnkAddConnSerial.AutoEllipsis = True
        Me.lnkAddConnSerial.BackColor = System.Drawing.Color.Transparent
        Me.lnkAddConnSerial.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lnkAddConnSerial, "lnkAddConnSerial")
        Me.lnkAddConnSerial.Image = Images.SerialPort_16x16
        Me.lnkAddConnSerial.Name = "lnkAddConnSerial"
        '
        'FormPanelRealTime
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.boxDetails)
        Me.Controls.Add(Me.boxInstrument)
        Me.Controls.Add(Me.boxConnection)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPanelRealTime"
        Me.ShowInTaskbar = False
        Me.boxDetails.ResumeLayout(False)
        Me.boxInstrument.ResumeLayout(False)
        Me.boxConnection.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblDetails As Label
    Friend WithEvents boxConnection As TaskPanel
    Friend WithEvents lnkAddConnEthernet As ImageLinkLabel
    Friend WithEvents boxInstrument As TaskPanel
    Friend WithEvents lnkRemoveInstrument As ImageLinkLabel
    Friend WithEvents lnkDisableInstrument As ImageLinkLabel
    Friend WithEvents lnkEnableInstrument As ImageLinkLabel
    Friend WithEvents lnkSetupInstrument As ImageLinkLabel
    Friend WithEvents lnkAddInstrument As ImageLinkLabel
    Friend WithEvents boxDetails As TaskPanel
    Friend WithEvents BackgroundExtender1 As BackgroundExtender
    Friend WithEvents lnkStartSamplingInstrument As ImageLinkLabel
    Friend WithEvents lnkStopSamplingInstrument As ImageLinkLabel
    Friend WithEvents lnkPauseSamplingInstrument As ImageLinkLabel
    Friend WithEvents lnkResumeSamplingInstrument As ImageLinkLabel
    Friend WithEvents lnkStartValidationMode As ImageLinkLabel
    Friend WithEvents lnkStopValidationMode As ImageLinkLabel
    Friend WithEvents lnkRemoveConn As ImageLinkLabel
    Friend WithEvents lnkDisableConn As ImageLinkLabel
    Friend WithEvents lnkEnableConn As ImageLinkLabel
    Friend WithEvents lnkSetupConn As ImageLinkLabel
    Friend WithEvents lnkDiscoverApexs As ImageLinkLabel
    Friend WithEvents lnkAddConnSerial As ImageLinkLabel

#End Region

End Class
End Namespace
