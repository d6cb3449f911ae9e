Namespace Properties
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewProperties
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

    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewProperties))
        Me.cmbUnitsLiquidNormCounts = New System.Windows.Forms.ComboBox
        Me.lblUnitsLiquidNormCount = New System.Windows.Forms.Label
        Me.cmbUnitsDiffPressure = New System.Windows.Forms.ComboBox
        Me.lblUnitsDiffPressure = New System.Windows.Forms.Label
        Me.cmbUnitsAirVelocity = New System.Windows.Forms.ComboBox
        Me.lblUnitsAirVelocity = New System.Windows.Forms.Label
        Me.cmbUnitsTemperature = New System.Windows.Forms.ComboBox
        Me.lblUnitsTemperature = New System.Windows.Forms.Label
        Me.cmbUnitsSampTime = New System.Windows.Forms.ComboBox
        Me.lblUnitsSampTime = New System.Windows.Forms.Label
        Me.cmbUnitsSampVolume = New System.Windows.Forms.ComboBox
        Me.lblUnitsSampVolume = New System.Windows.Forms.Label
        Me.cmbUnitsAirborneNormCounts = New System.Windows.Forms.ComboBox
        Me.lblUnitsAirborneNormCounts = New System.Windows.Forms.Label
        Me.lblUnitsInfo = New System.Windows.Forms.Label
        Me.chkSignPrintName = New System.Windows.Forms.CheckBox
        Me.chkSignEnable = New System.Windows.Forms.CheckBox
        Me.lblSignatureInfo = New System.Windows.Forms.Label
        Me.chkRunOnStartup = New System.Windows.Forms.CheckBox
        Me.pnlUnits = New Bribelio.WinForms.TaskPanel
        Me.cmbUnitsIAQMassConcentration = New System.Windows.Forms.ComboBox
        Me.lblUnitsIAQMassConcentration = New System.Windows.Forms.Label
        Me.cmbUnitsConductivitySensor = New System.Windows.Forms.ComboBox
        Me.lblUnitsConductivitySensor = New System.Windows.Forms.Label
        Me.linUnits = New Bribelio.WinForms.DividerLabel
        Me.pnlSign = New Bribelio.WinForms.TaskPanel
        Me.linSign = New Bribelio.WinForms.DividerLabel
        Me.pnlOther = New Bribelio.WinForms.TaskPanel
        Me.chkPromptOnExit = New System.Windows.Forms.CheckBox
        Me.cmbWindowStartupState = New System.Windows.Forms.ComboBox
        Me.lblWindowStartupState = New System.Windows.Forms.Label
        Me.chkHideWhenMinimized = New System.Windows.Forms.CheckBox
        Me.DividerLabel1 = New Bribelio.WinForms.DividerLabel
        Me.pnlCalculations = New Bribelio.WinForms.TaskPanel
        Me.DividerLabel2 = New Bribelio.WinForms.DividerLabel
        Me.chkIAQMassConcentration = New System.Windows.Forms.CheckBox
        Me.chkSummationCounts = New System.Windows.Forms.CheckBox
        Me.chkDifferentialCounts = New System.Windows.Forms.CheckBox
        Me.chkNormalizedCounts = New System.Windows.Forms.CheckBox
        Me.chkCumulativeCounts = New System.Windows.Forms.CheckBox
        Me.lblDataSetSelectionControlInfo = New System.Windows.Forms.Label
        Me.lblCalcSummationVolumeUnit = New System.Windows.Forms.Label
        Me.cmbUnitsSummationVolume = New System.Windows.Forms.ComboBox
        Me.radioBtnSumBlock = New System.Windows.Forms.RadioButton
        Me.radioBtnSumRolling = New System.Windows.Forms.RadioButton
        Me.txtboxParticleDensity = New System.Windows.Forms.TextBox
        Me.txtboxSumVolume = New System.Windows.Forms.TextBox
        Me.lblCalcParticleDensity = New System.Windows.Forms.Label
        Me.lblCalcSummationVolume = New System.Windows.Forms.Label
        Me.lblCalcSummationMethod = New System.Windows.Forms.Label
        Me.WebServerPanel = New Bribelio.WinForms.TaskPanel
        Me.txtboxWebServerPort = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkWebServerEnabled = New System.Windows.Forms.CheckBox
        Me.pnlUnits.SuspendLayout()
        Me.pnlSign.SuspendLayout()
        Me.pnlOther.SuspendLayout()
        Me.pnlCalculations.SuspendLayout()
        Me.WebServerPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbUnitsLiquidNormCounts
        '
        Me.cmbUnitsLiquidNormCounts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsLiquidNormCounts, "cmbUnitsLiquidNormCounts")
        Me.cmbUnitsLiquidNormCounts.Name = "cmbUnitsLiquidNormCounts"
        '
        'lblUnitsLiquidNormCount
        '
        resources.ApplyResources(Me.lblUnitsLiquidNormCount, "lblUnitsLiquidNormCount")
        Me.lblUnitsLiquidNormCount.Name = "lblUnitsLiquidNormCount"
        '
        'cmbUnitsDiffPressure
        '
        Me.cmbUnitsDiffPressure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsDiffPressure, "cmbUnitsDiffPressure")
        Me.cmbUnitsDiffPressure.Name = "cmbUnitsDiffPressure"
        '
        'lblUnitsDiffPressure
        '
        resources.ApplyResources(Me.lblUnitsDiffPressure, "lblUnitsDiffPressure")
        Me.lblUnitsDiffPressure.Name = "lblUnitsDiffPressure"
        '
        'cmbUnitsAirVelocity
        '
        Me.cmbUnitsAirVelocity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsAirVelocity, "cmbUnitsAirVelocity")
        Me.cmbUnitsAirVelocity.Name = "cmbUnitsAirVelocity"
        '
        'lblUnitsAirVelocity
        '
        resources.ApplyResources(Me.lblUnitsAirVelocity, "lblUnitsAirVelocity")
        Me.lblUnitsAirVelocity.Name = "lblUnitsAirVelocity"
        '
        'cmbUnitsTemperature
        '
        Me.cmbUnitsTemperature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsTemperature, "cmbUnitsTemperature")
        Me.cmbUnitsTemperature.Name = "cmbUnitsTemperature"
        '
        'lblUnitsTemperature
        '
        resources.ApplyResources(Me.lblUnitsTemperature, "lblUnitsTemperature")
        Me.lblUnitsTemperature.Name = "lblUnitsTemperature"
        '
        'cmbUnitsSampTime
        '
        Me.cmbUnitsSampTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsSampTime, "cmbUnitsSampTime")
        Me.cmbUnitsSampTime.Name = "cmbUnitsSampTime"
        '
        'lblUnitsSampTime
        '
        resources.ApplyResources(Me.lblUnitsSampTime, "lblUnitsSampTime")
        Me.lblUnitsSampTime.Name = "lblUnitsSampTime"
        '
        'cmbUnitsSampVolume
        '
        Me.cmbUnitsSampVolume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsSampVolume, "cmbUnitsSampVolume")
        Me.cmbUnitsSampVolume.Name = "cmbUnitsSampVolume"
        '
        'lblUnitsSampVolume
        '
        resources.ApplyResources(Me.lblUnitsSampVolume, "lblUnitsSampVolume")
        Me.lblUnitsSampVolume.Name = "lblUnitsSampVolume"
        '
        'cmbUnitsAirborneNormCounts
        '
        Me.cmbUnitsAirborneNormCounts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsAirborneNormCounts, "cmbUnitsAirborneNormCounts")
        Me.cmbUnitsAirborneNormCounts.Name = "cmbUnitsAirborneNormCounts"
        '
        'lblUnitsAirborneNormCounts
        '
        resources.ApplyResources(Me.lblUnitsAirborneNormCounts, "lblUnitsAirborneNormCounts")
        Me.lblUnitsAirborneNormCounts.Name = "lblUnitsAirborneNormCounts"
        '
        'lblUnitsInfo
        '
        resources.ApplyResources(Me.lblUnitsInfo, "lblUnitsInfo")
        Me.lblUnitsInfo.Name = "lblUnitsInfo"
        '
        'chkSignPrintName
        '
        resources.ApplyResources(Me.chkSignPrintName, "chkSignPrintName")
        Me.chkSignPrintName.Name = "chkSignPrintName"
        '
        'chkSignEnable
        '
        resources.ApplyResources(Me.chkSignEnable, "chkSignEnable")
        Me.chkSignEnable.Name = "chkSignEnable"
        Me.chkSignEnable.UseVisualStyleBackColor = False
        '
        'lblSignatureInfo
        '
        resources.ApplyResources(Me.lblSignatureInfo, "lblSignatureInfo")
        Me.lblSignatureInfo.Name = "lblSignatureInfo"
        '
        'chkRunOnStartup
        '
        resources.ApplyResources(Me.chkRunOnStartup, "chkRunOnStartup")
        Me.chkRunOnStartup.Name = "chkRunOnStartup"
        '
        'pnlUnits
        '
        Me.pnlUnits.BackColor = System.Drawing.Color.Transparent
        Me.pnlUnits.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.pnlUnits.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Etched
        Me.pnlUnits.Collapsible = False
        Me.pnlUnits.Controls.Add(Me.cmbUnitsIAQMassConcentration)
        Me.pnlUnits.Controls.Add(Me.lblUnitsIAQMassConcentration)
        Me.pnlUnits.Controls.Add(Me.cmbUnitsConductivitySensor)
        Me.pnlUnits.Controls.Add(Me.lblUnitsConductivitySensor)
        Me.pnlUnits.Controls.Add(Me.cmbUnitsAirborneNormCounts)
        Me.pnlUnits.Controls.Add(Me.cmbUnitsDiffPressure)
        Me.pnlUnits.Controls.Add(Me.lblUnitsDiffPressure)
        Me.pnlUnits.Controls.Add(Me.cmbUnitsLiquidNormCounts)
        Me.pnlUnits.Controls.Add(Me.lblUnitsInfo)
        Me.pnlUnits.Controls.Add(Me.lblUnitsAirVelocity)
        Me.pnlUnits.Controls.Add(Me.lblUnitsLiquidNormCount)
        Me.pnlUnits.Controls.Add(Me.lblUnitsTemperature)
        Me.pnlUnits.Controls.Add(Me.lblUnitsSampTime)
        Me.pnlUnits.Controls.Add(Me.lblUnitsAirborneNormCounts)
        Me.pnlUnits.Controls.Add(Me.cmbUnitsAirVelocity)
        Me.pnlUnits.Controls.Add(Me.lblUnitsSampVolume)
        Me.pnlUnits.Controls.Add(Me.cmbUnitsTemperature)
        Me.pnlUnits.Controls.Add(Me.cmbUnitsSampVolume)
        Me.pnlUnits.Controls.Add(Me.cmbUnitsSampTime)
        Me.pnlUnits.Controls.Add(Me.linUnits)
        Me.pnlUnits.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.GradientActiveCaption, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.SystemColors.GradientActiveCaption, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.SystemColors.ActiveCaption)
        resources.ApplyResources(Me.pnlUnits, "pnlUnits")
        Me.pnlUnits.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlUnits.HoverHeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlUnits.Name = "pnlUnits"
        Me.pnlUnits.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.Info, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.SystemColors.Info, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.SystemColors.Info)
        Me.pnlUnits.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'cmbUnitsIAQMassConcentration
        '
        Me.cmbUnitsIAQMassConcentration.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsIAQMassConcentration, "cmbUnitsIAQMassConcentration")
        Me.cmbUnitsIAQMassConcentration.Name = "cmbUnitsIAQMassConcentration"
        '
        'lblUnitsIAQMassConcentration
        '
        resources.ApplyResources(Me.lblUnitsIAQMassConcentration, "lblUnitsIAQMassConcentration")
        Me.lblUnitsIAQMassConcentration.Name = "lblUnitsIAQMassConcentration"
        '
        'cmbUnitsConductivitySensor
        '
        Me.cmbUnitsConductivitySensor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsConductivitySensor, "cmbUnitsConductivitySensor")
        Me.cmbUnitsConductivitySensor.Name = "cmbUnitsConductivitySensor"
        '
        'lblUnitsConductivitySensor
        '
        resources.ApplyResources(Me.lblUnitsConductivitySensor, "lblUnitsConductivitySensor")
        Me.lblUnitsConductivitySensor.Name = "lblUnitsConductivitySensor"
        '
        'linUnits
        '
        resources.ApplyResources(Me.linUnits, "linUnits")
        Me.linUnits.Name = "linUnits"
        '
        'pnlSign
        '
        Me.pnlSign.BackColor = System.Drawing.Color.Transparent
        Me.pnlSign.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.pnlSign.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Etched
        Me.pnlSign.Collapsible = False
        Me.pnlSign.Controls.Add(Me.chkSignPrintName)
        Me.pnlSign.Controls.Add(Me.linSign)
        Me.pnlSign.Controls.Add(Me.lblSignatureInfo)
        Me.pnlSign.Controls.Add(Me.chkSignEnable)
        Me.pnlSign.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.GradientActiveCaption, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.SystemColors.GradientActiveCaption, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.SystemColors.ActiveCaption)
        resources.ApplyResources(Me.pnlSign, "pnlSign")
        Me.pnlSign.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlSign.HoverHeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlSign.Name = "pnlSign"
        Me.pnlSign.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.Info, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.SystemColors.Info, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.SystemColors.Info)
        Me.pnlSign.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'linSign
        '
        resources.ApplyResources(Me.linSign, "linSign")
        Me.linSign.Name = "linSign"
        '
        'pnlOther
        '
        Me.pnlOther.BackColor = System.Drawing.Color.Transparent
        Me.pnlOther.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.pnlOther.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Etched
        Me.pnlOther.Collapsible = False
        Me.pnlOther.Controls.Add(Me.chkPromptOnExit)
        Me.pnlOther.Controls.Add(Me.cmbWindowStartupState)
        Me.pnlOther.Controls.Add(Me.lblWindowStartupState)
        Me.pnlOther.Controls.Add(Me.chkHideWhenMinimized)
        Me.pnlOther.Controls.Add(Me.chkRunOnStartup)
        Me.pnlOther.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.GradientActiveCaption, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.SystemColors.GradientActiveCaption, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.SystemColors.ActiveCaption)
        resources.ApplyResources(Me.pnlOther, "pnlOther")
        Me.pnlOther.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlOther.HoverHeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlOther.Name = "pnlOther"
        Me.pnlOther.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.Info, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.SystemColors.Info, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.SystemColors.Info)
        Me.pnlOther.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'chkPromptOnExit
        '
        resources.ApplyResources(Me.chkPromptOnExit, "chkPromptOnExit")
        Me.chkPromptOnExit.Name = "chkPromptOnExit"
        Me.chkPromptOnExit.UseVisualStyleBackColor = True
        '
        'cmbWindowStartupState
        '
        Me.cmbWindowStartupState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWindowStartupState.FormattingEnabled = True
        resources.ApplyResources(Me.cmbWindowStartupState, "cmbWindowStartupState")
        Me.cmbWindowStartupState.Name = "cmbWindowStartupState"
        '
        'lblWindowStartupState
        '
        resources.ApplyResources(Me.lblWindowStartupState, "lblWindowStartupState")
        Me.lblWindowStartupState.Name = "lblWindowStartupState"
        '
        'chkHideWhenMinimized
        '
        resources.ApplyResources(Me.chkHideWhenMinimized, "chkHideWhenMinimized")
        Me.chkHideWhenMinimized.Name = "chkHideWhenMinimized"
        Me.chkHideWhenMinimized.UseVisualStyleBackColor = True
        '
        'DividerLabel1
        '
        resources.ApplyResources(Me.DividerLabel1, "DividerLabel1")
        Me.DividerLabel1.Name = "DividerLabel1"
        '
        'pnlCalculations
        '
        Me.pnlCalculations.BackColor = System.Drawing.Color.Transparent
        Me.pnlCalculations.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.pnlCalculations.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Etched
        Me.pnlCalculations.Collapsible = False
        Me.pnlCalculations.Controls.Add(Me.DividerLabel2)
        Me.pnlCalculations.Controls.Add(Me.chkIAQMassConcentration)
        Me.pnlCalculations.Controls.Add(Me.chkSummationCounts)
        Me.pnlCalculations.Controls.Add(Me.chkDifferentialCounts)
        Me.pnlCalculations.Controls.Add(Me.chkNormalizedCounts)
        Me.pnlCalculations.Controls.Add(Me.chkCumulativeCounts)
        Me.pnlCalculations.Controls.Add(Me.lblDataSetSelectionControlInfo)
        Me.pnlCalculations.Controls.Add(Me.DividerLabel1)
        Me.pnlCalculations.Controls.Add(Me.lblCalcSummationVolumeUnit)
        Me.pnlCalculations.Controls.Add(Me.cmbUnitsSummationVolume)
        Me.pnlCalculations.Controls.Add(Me.radioBtnSumBlock)
        Me.pnlCalculations.Controls.Add(Me.radioBtnSumRolling)
        Me.pnlCalculations.Controls.Add(Me.txtboxParticleDensity)
        Me.pnlCalculations.Controls.Add(Me.txtboxSumVolume)
        Me.pnlCalculations.Controls.Add(Me.lblCalcParticleDensity)
        Me.pnlCalculations.Controls.Add(Me.lblCalcSummationVolume)
        Me.pnlCalculations.Controls.Add(Me.lblCalcSummationMethod)
        Me.pnlCalculations.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.GradientActiveCaption, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.SystemColors.GradientActiveCaption, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.SystemColors.ActiveCaption)
        resources.ApplyResources(Me.pnlCalculations, "pnlCalculations")
        Me.pnlCalculations.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlCalculations.HoverHeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlCalculations.Name = "pnlCalculations"
        Me.pnlCalculations.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.Info, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.SystemColors.Info, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.SystemColors.Info)
        Me.pnlCalculations.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'DividerLabel2
        '
        resources.ApplyResources(Me.DividerLabel2, "DividerLabel2")
        Me.DividerLabel2.Name = "DividerLabel2"
        '
        'chkIAQMassConcentration
        '
        resources.ApplyResources(Me.chkIAQMassConcentration, "chkIAQMassConcentration")
        Me.chkIAQMassConcentration.Name = "chkIAQMassConcentration"
        Me.chkIAQMassConcentration.UseVisualStyleBackColor = False
        '
        'chkSummationCounts
        '
        resources.ApplyResources(Me.chkSummationCounts, "chkSummationCounts")
        Me.chkSummationCounts.Name = "chkSummationCounts"
        Me.chkSummationCounts.UseVisualStyleBackColor = False
        '
        'chkDifferentialCounts
        '
        resources.ApplyResources(Me.chkDifferentialCounts, "chkDifferentialCounts")
        Me.chkDifferentialCounts.Name = "chkDifferentialCounts"
        Me.chkDifferentialCounts.UseVisualStyleBackColor = False
        '
        'chkNormalizedCounts
        '
        resources.ApplyResources(Me.chkNormalizedCounts, "chkNormalizedCounts")
        Me.chkNormalizedCounts.Name = "chkNormalizedCounts"
        Me.chkNormalizedCounts.UseVisualStyleBackColor = False
        '
        'chkCumulativeCounts
        '
        resources.ApplyResources(Me.chkCumulativeCounts, "chkCumulativeCounts")
        Me.chkCumulativeCounts.Name = "chkCumulativeCounts"
        Me.chkCumulativeCounts.UseVisualStyleBackColor = False
        '
        'lblDataSetSelectionControlInfo
        '
        resources.ApplyResources(Me.lblDataSetSelectionControlInfo, "lblDataSetSelectionControlInfo")
        Me.lblDataSetSelectionControlInfo.Name = "lblDataSetSelectionControlInfo"
        '
        'lblCalcSummationVolumeUnit
        '
        resources.ApplyResources(Me.lblCalcSummationVolumeUnit, "lblCalcSummationVolumeUnit")
        Me.lblCalcSummationVolumeUnit.Name = "lblCalcSummationVolumeUnit"
        '
        'cmbUnitsSummationVolume
        '
        Me.cmbUnitsSummationVolume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnitsSummationVolume, "cmbUnitsSummationVolume")
        Me.cmbUnitsSummationVolume.Name = "cmbUnitsSummationVolume"
        '
        'radioBtnSumBlock
        '
        resources.ApplyResources(Me.radioBtnSumBlock, "radioBtnSumBlock")
        Me.radioBtnSumBlock.Name = "radioBtnSumBlock"
        Me.radioBtnSumBlock.UseVisualStyleBackColor = True
        '
        'radioBtnSumRolling
        '
        resources.ApplyResources(Me.radioBtnSumRolling, "radioBtnSumRolling")
        Me.radioBtnSumRolling.Name = "radioBtnSumRolling"
        Me.radioBtnSumRolling.UseVisualStyleBackColor = True
        '
        'txtboxParticleDensity
        '
        resources.ApplyResources(Me.txtboxParticleDensity, "txtboxParticleDensity")
        Me.txtboxParticleDensity.Name = "txtboxParticleDensity"
        '
        'txtboxSumVolume
        '
        resources.ApplyResources(Me.txtboxSumVolume, "txtboxSumVolume")
        Me.txtboxSumVolume.Name = "txtboxSumVolume"
        '
        'lblCalcParticleDensity
        '
        resources.ApplyResources(Me.lblCalcParticleDensity, "lblCalcParticleDensity")
        Me.lblCalcParticleDensity.Name = "lblCalcParticleDensity"
        '
        'lblCalcSummationVolume
        '
        resources.ApplyResources(Me.lblCalcSummationVolume, "lblCalcSummationVolume")
        Me.lblCalcSummationVolume.Name = "lblCalcSummationVolume"
        '
        'lblCalcSummationMethod
        '
        resources.ApplyResources(Me.lblCalcSummationMethod, "lblCalcSummationMethod")
        Me.lblCalcSummationMethod.Name = "lblCalcSummationMethod"
        '
        'WebServerPanel
        '
        Me.WebServerPanel.BackColor = System.Drawing.Color.Transparent
        Me.WebServerPanel.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.WebServerPanel.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Etched
        Me.WebServerPanel.Collapsible = False
        Me.WebServerPanel.Controls.Add(Me.txtboxWebServerPort)
        Me.WebServerPanel.Controls.Add(Me.Label1)
        Me.WebServerPanel.Controls.Add(Me.chkWebServerEnabled)
        Me.WebServerPanel.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.GradientActiveCaption, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.SystemColors.GradientActiveCaption, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.SystemColors.ActiveCaption)
        resources.ApplyResources(Me.WebServerPanel, "WebServerPanel")
        Me.WebServerPanel.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.WebServerPanel.HoverHeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.WebServerPanel.Name = "WebServerPanel"
        Me.WebServerPanel.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.Info, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.SystemColors.Info, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.SystemColors.Info)
        Me.WebServerPanel.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'txtboxWebServerPort
        '
        resources.ApplyResources(Me.txtboxWebServerPort, "txtboxWebServerPort")
        Me.txtboxWebServerPort.Name = "txtboxWebServerPort"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'chkWebServerEnabled
        '
        resources.ApplyResources(Me.chkWebServerEnabled, "chkWebServerEnabled")
        Me.chkWebServerEnabled.Name = "chkWebServerEnabled"
        '
        'FormViewProperties
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.WebServerPanel)
        Me.Controls.Add(Me.pnlCalculations)
        Me.Controls.Add(Me.pnlOther)
        Me.Controls.Add(Me.pnlSign)
        Me.Controls.Add(Me.pnlUnits)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewProperties"
        Me.ShowInTaskbar = False
        Me.pnlUnits.ResumeLayout(False)
        Me.pnlUnits.PerformLayout()
        Me.pnlSign.ResumeLayout(False)
        Me.pnlOther.ResumeLayout(False)
        Me.pnlOther.PerformLayout()
        Me.pnlCalculations.ResumeLayout(False)
        Me.pnlCalculations.PerformLayout()
        Me.WebServerPanel.ResumeLayout(False)
        Me.WebServerPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblUnitsInfo As System.Windows.Forms.Label
    Friend WithEvents lblUnitsSampVolume As System.Windows.Forms.Label
    Friend WithEvents cmbUnitsSampVolume As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnitsSampTime As System.Windows.Forms.Label
    Friend WithEvents cmbUnitsSampTime As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnitsTemperature As System.Windows.Forms.Label
    Friend WithEvents cmbUnitsTemperature As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnitsAirVelocity As System.Windows.Forms.Label
    Friend WithEvents cmbUnitsAirVelocity As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnitsDiffPressure As System.Windows.Forms.Label
    Friend WithEvents cmbUnitsDiffPressure As System.Windows.Forms.ComboBox
    Friend WithEvents lblSignatureInfo As System.Windows.Forms.Label
    Friend WithEvents chkSignEnable As System.Windows.Forms.CheckBox
    Friend WithEvents chkSignPrintName As System.Windows.Forms.CheckBox
    Friend WithEvents chkRunOnStartup As System.Windows.Forms.CheckBox
    Friend WithEvents lblUnitsLiquidNormCount As System.Windows.Forms.Label
    Friend WithEvents cmbUnitsLiquidNormCounts As System.Windows.Forms.ComboBox
    Friend WithEvents cmbUnitsAirborneNormCounts As System.Windows.Forms.ComboBox
    Friend WithEvents pnlUnits As Bribelio.WinForms.TaskPanel
    Friend WithEvents linUnits As Bribelio.WinForms.DividerLabel
    Friend WithEvents pnlSign As Bribelio.WinForms.TaskPanel
    Friend WithEvents linSign As Bribelio.WinForms.DividerLabel
    Friend WithEvents pnlOther As Bribelio.WinForms.TaskPanel
    Friend WithEvents chkHideWhenMinimized As System.Windows.Forms.CheckBox
    Friend WithEvents cmbWindowStartupState As System.Windows.Forms.ComboBox
    Friend WithEvents lblWindowStartupState As System.Windows.Forms.Label
    Friend WithEvents cmbUnitsConductivitySensor As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnitsConductivitySensor As System.Windows.Forms.Label
    Friend WithEvents DividerLabel1 As Bribelio.WinForms.DividerLabel
    Friend WithEvents cmbUnitsIAQMassConcentration As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnitsIAQMassConcentration As System.Windows.Forms.Label
    Friend WithEvents pnlCalculations As Bribelio.WinForms.TaskPanel
    Friend WithEvents lblCalcSummationVolumeUnit As System.Windows.Forms.Label
    Friend WithEvents cmbUnitsSummationVolume As System.Windows.Forms.ComboBox
    Friend WithEvents radioBtnSumBlock As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnSumRolling As System.Windows.Forms.RadioButton
    Friend WithEvents txtboxParticleDensity As System.Windows.Forms.TextBox
    Friend WithEvents txtboxSumVolume As System.Windows.Forms.TextBox
    Friend WithEvents lblCalcParticleDensity As System.Windows.Forms.Label
    Friend WithEvents lblCalcSummationVolume As System.Windows.Forms.Label
    Friend WithEvents lblCalcSummationMethod As System.Windows.Forms.Label
    Friend WithEvents DividerLabel2 As Bribelio.WinForms.DividerLabel
    Friend WithEvents chkIAQMassConcentration As System.Windows.Forms.CheckBox
    Friend WithEvents chkSummationCounts As System.Windows.Forms.CheckBox
    Friend WithEvents chkDifferentialCounts As System.Windows.Forms.CheckBox
    Friend WithEvents chkNormalizedCounts As System.Windows.Forms.CheckBox
    Friend WithEvents chkCumulativeCounts As System.Windows.Forms.CheckBox
    Friend WithEvents lblDataSetSelectionControlInfo As System.Windows.Forms.Label
    Friend WithEvents chkPromptOnExit As System.Windows.Forms.CheckBox
    Friend WithEvents WebServerPanel As Bribelio.WinForms.TaskPanel
    Friend WithEvents chkWebServerEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents txtboxWebServerPort As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblUnitsAirborneNormCounts As System.Windows.Forms.Label
End Class
End Namespace
