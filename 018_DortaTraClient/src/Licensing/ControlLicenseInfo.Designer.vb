Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlLicenseInfo
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlLicenseInfo))
        Me.lblLicenseIdHeader = New System.Windows.Forms.Label()
        Me.lblLicenseTypeHeader = New System.Windows.Forms.Label()
        Me.lblLicenseExpirationHeader = New System.Windows.Forms.Label()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.grpFeatures = New System.Windows.Forms.GroupBox()
        Me.lblAlarmTriggersEnabled = New System.Windows.Forms.Label()
        Me.lblAlarmTriggersHeader = New System.Windows.Forms.Label()
        Me.lblRealTimeStatusEnabled = New System.Windows.Forms.Label()
        Me.lblRealTimeStatusHeader = New System.Windows.Forms.Label()
        Me.lblMapsEnabled = New System.Windows.Forms.Label()
        Me.lblMapsHeader = New System.Windows.Forms.Label()
        Me.lblParticleStdReportsEnabled = New System.Windows.Forms.Label()
        Me.lblParticleStdReportsHeader = New System.Windows.Forms.Label()
        Me.lblGraphsEnabled = New System.Windows.Forms.Label()
        Me.lblGraphsHeader = New System.Windows.Forms.Label()
        Me.lblDataTablesEnabled = New System.Windows.Forms.Label()
        Me.lblDataTablesHeader = New System.Windows.Forms.Label()
        Me.lblOpcServerEnabled = New System.Windows.Forms.Label()
        Me.lblOpcServerHeader = New System.Windows.Forms.Label()
        Me.lblMaxRealTimeInstruments = New System.Windows.Forms.Label()
        Me.lblMaxRealTimeInstrumentsHeader = New System.Windows.Forms.Label()
        Me.lblRealTimeCollectionEnabled = New System.Windows.Forms.Label()
        Me.lblRealTimeCollectionHeader = New System.Windows.Forms.Label()
        Me.lblManualDownloadsEnabled = New System.Windows.Forms.Label()
        Me.lblManualDownloadsHeader = New System.Windows.Forms.Label()
        Me.lblLicenseIdHasp = New System.Windows.Forms.Label()
        Me.lblLicenseType = New System.Windows.Forms.Label()
        Me.lblExpirationDate = New System.Windows.Forms.Label()
        Me.lblProductHeader = New System.Windows.Forms.Label()
        Me.lblProduct = New System.Windows.Forms.Label()
        Me.lblLicenseIdMachineHeader = New System.Windows.Forms.Label()
        Me.lblLicenseIdMachine = New System.Windows.Forms.Label()
        Me.lblCustomerNameHeader = New System.Windows.Forms.Label()
        Me.lblCustomerName = New System.Windows.Forms.Label()
        Me.lblWorkOrderHeader = New System.Windows.Forms.Label()
        Me.lblWorkOrderNumber = New System.Windows.Forms.Label()
        Me.lblRuntimeHeader = New System.Windows.Forms.Label()
        Me.lblRunTime = New System.Windows.Forms.Label()
        Me.lblLicenseFilePathHeader = New System.Windows.Forms.Label()
        Me.txtboxLicenseFilePath = New System.Windows.Forms.TextBox()
        Me.lblSWVersion = New System.Windows.Forms.Label()
        Me.lblSWVersionHeader = New System.Windows.Forms.Label()
        Me.grpFeatures.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLicenseIdHeader
        '
        resources.ApplyResources(Me.lblLicenseIdHeader, "lblLicenseIdHeader")
        Me.lblLicenseIdHeader.Name = "lblLicenseIdHeader"
        '
        'lblLicenseTypeHeader
        '
        resources.ApplyResources(Me.lblLicenseTypeHeader, "lblLicenseTypeHeader")
        Me.lblLicenseTypeHeader.Name = "lblLicenseTypeHeader"
        '
        'lblLicenseExpirationHeader
        '
        resources.ApplyResources(Me.lblLicenseExpirationHeader, "lblLicenseExpirationHeader")
        Me.lblLicenseExpirationHeader.Name = "lblLicenseExpirationHeader"
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.Color.DarkKhaki
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.LightYellow, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.LightYellow, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.LightYellow)
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'grpFeatures
        '
        Me.grpFeatures.Controls.Add(Me.lblAlarmTriggersEnabled)
        Me.grpFeatures.Controls.Add(Me.lblAlarmTriggersHeader)
        Me.grpFeatures.Controls.Add(Me.lblRealTimeStatusEnabled)
        Me.grpFeatures.Controls.Add(Me.lblRealTimeStatusHeader)
        Me.grpFeatures.Controls.Add(Me.lblMapsEnabled)
        Me.grpFeatures.Controls.Add(Me.lblMapsHeader)
        Me.grpFeatures.Controls.Add(Me.lblParticleStdReportsEnabled)
        Me.grpFeatures.Controls.Add(Me.lblParticleStdReportsHeader)
        Me.grpFeatures.Controls.Add(Me.lblGraphsEnabled)
        Me.grpFeatures.Controls.Add(Me.lblGraphsHeader)
        Me.grpFeatures.Controls.Add(Me.lblDataTablesEnabled)
        Me.grpFeatures.Controls.Add(Me.lblDataTablesHeader)
        Me.grpFeatures.Controls.Add(Me.lblOpcServerEnabled)
        Me.grpFeatures.Controls.Add(Me.lblOpcServerHeader)
        Me.grpFeatures.Controls.Add(Me.lblMaxRealTimeInstruments)
        Me.grpFeatures.Controls.Add(Me.lblMaxRealTimeInstrumentsHeader)
        Me.grpFeatures.Controls.Add(Me.lblRealTimeCollectionEnabled)
        Me.grpFeatures.Controls.Add(Me.lblRealTimeCollectionHeader)
        Me.grpFeatures.Controls.Add(Me.lblManualDownloadsEnabled)
        Me.grpFeatures.Controls.Add(Me.lblManualDownloadsHeader)
        resources.ApplyResources(Me.grpFeatures, "grpFeatures")
        Me.grpFeatures.Name = "grpFeatures"
        Me.grpFeatures.TabStop = False
        '
        'lblAlarmTriggersEnabled
        '
        resources.ApplyResources(Me.lblAlarmTriggersEnabled, "lblAlarmTriggersEnabled")
        Me.lblAlarmTriggersEnabled.Name = "lblAlarmTriggersEnabled"
        '
        'lblAlarmTriggersHeader
        '
        resources.ApplyResources(Me.lblAlarmTriggersHeader, "lblAlarmTriggersHeader")
        Me.lblAlarmTriggersHeader.Name = "lblAlarmTriggersHeader"
        '
        'lblRealTimeStatusEnabled
        '
        resources.ApplyResources(Me.lblRealTimeStatusEnabled, "lblRealTimeStatusEnabled")
        Me.lblRealTimeStatusEnabled.Name = "lblRealTimeStatusEnabled"
        '
        'lblRealTimeStatusHeader
        '
        resources.ApplyResources(Me.lblRealTimeStatusHeader, "lblRealTimeStatusHeader")
        Me.lblRealTimeStatusHeader.Name = "lblRealTimeStatusHeader"
        '
        'lblMapsEnabled
        '
        resources.ApplyResources(Me.lblMapsEnabled, "lblMapsEnabled")
        Me.lblMapsEnabled.Name = "lblMapsEnabled"
        '
        'lblMapsHeader
        '
        resources.ApplyResources(Me.lblMapsHeader, "lblMapsHeader")
        Me.lblMapsHeader.Name = "lblMapsHeader"
        '
        'lblParticleStdReportsEnabled
        '
        resources.ApplyResources(Me.lblParticleStdReportsEnabled, "lblParticleStdReportsEnabled")
        Me.lblParticleStdReportsEnabled.Name = "lblParticleStdReportsEnabled"
        '
        'lblParticleStdReportsHeader
        '
        resources.ApplyResources(Me.lblParticleStdReportsHeader, "lblParticleStdReportsHeader")
        Me.lblParticleStdReportsHeader.Name = "lblParticleStdReportsHeader"
        '
        'lblGraphsEnabled
        '
        resources.ApplyResources(Me.lblGraphsEnabled, "lblGraphsEnabled")
        Me.lblGraphsEnabled.Name = "lblGraphsEnabled"
        '
        'lblGraphsHeader
        '
        resources.ApplyResources(Me.lblGraphsHeader, "lblGraphsHeader")
        Me.lblGraphsHeader.Name = "lblGraphsHeader"
        '
        'lblDataTablesEnabled
        '
        resources.ApplyResources(Me.lblDataTablesEnabled, "lblDataTablesEnabled")
        Me.lblDataTablesEnabled.Name = "lblDataTablesEnabled"
        '
        'lblDataTablesHeader
        '
        resources.ApplyResources(Me.lblDataTablesHeader, "lblDataTablesHeader")
        Me.lblDataTablesHeader.Name = "lblDataTablesHeader"
        '
        'lblOpcServerEnabled
        '
        resources.ApplyResources(Me.lblOpcServerEnabled, "lblOpcServerEnabled")
        Me.lblOpcServerEnabled.Name = "lblOpcServerEnabled"
        '
        'lblOpcServerHeader
        '
        resources.ApplyResources(Me.lblOpcServerHeader, "lblOpcServerHeader")
        Me.lblOpcServerHeader.Name = "lblOpcServerHeader"
        '
        'lblMaxRealTimeInstruments
        '
        resources.ApplyResources(Me.lblMaxRealTimeInstruments, "lblMaxRealTimeInstruments")
        Me.lblMaxRealTimeInstruments.Name = "lblMaxRealTimeInstruments"
        '
        'lblMaxRealTimeInstrumentsHeader
        '
        resources.ApplyResources(Me.lblMaxRealTimeInstrumentsHeader, "lblMaxRealTimeInstrumentsHeader")
        Me.lblMaxRealTimeInstrumentsHeader.Name = "lblMaxRealTimeInstrumentsHeader"
        '
        'lblRealTimeCollectionEnabled
        '
        resources.ApplyResources(Me.lblRealTimeCollectionEnabled, "lblRealTimeCollectionEnabled")
        Me.lblRealTimeCollectionEnabled.Name = "lblRealTimeCollectionEnabled"
        '
        'lblRealTimeCollectionHeader
        '
        resources.ApplyResources(Me.lblRealTimeCollectionHeader, "lblRealTimeCollectionHeader")
        Me.lblRealTimeCollectionHeader.Name = "lblRealTimeCollectionHeader"
        '
        'lblManualDownloadsEnabled
        '
        resources.ApplyResources(Me.lblManualDownloadsEnabled, "lblManualDownloadsEnabled")
        Me.lblManualDownloadsEnabled.Name = "lblManualDownloadsEnabled"
        '
        'lblManualDownloadsHeader
        '
        resources.ApplyResources(Me.lblManualDownloadsHeader, "lblManualDownloadsHeader")
        Me.lblManualDownloadsHeader.Name = "lblManualDownloadsHeader"
        '
        'lblLicenseIdHasp
        '
        resources.ApplyResources(Me.lblLicenseIdHasp, "lblLicenseIdHasp")
        Me.lblLicenseIdHasp.Name = "lblLicenseIdHasp"
        '
        'lblLicenseType
        '
        resources.ApplyResources(Me.lblLicenseType, "lblLicenseType")
        Me.lblLicenseType.Name = "lblLicenseType"
        '
        'lblExpirationDate
        '
        resources.ApplyResources(Me.lblExpirationDate, "lblExpirationDate")
        Me.lblExpirationDate.Name = "lblExpirationDate"
        '
        'lblProductHeader
        '
        resources.ApplyResources(Me.lblProductHeader, "lblProductHeader")
        Me.lblProductHeader.Name = "lblProductHeader"
        '
        'lblProduct
        '
        resources.ApplyResources(Me.lblProduct, "lblProduct")
        Me.lblProduct.Name = "lblProduct"
        '
        'lblLicenseIdMachineHeader
        '
        resources.ApplyResources(Me.lblLicenseIdMachineHeader, "lblLicenseIdMachineHeader")
        Me.lblLicenseIdMachineHeader.Name = "lblLicenseIdMachineHeader"
        '
        'lblLicenseIdMachine
        '
        resources.ApplyResources(Me.lblLicenseIdMachine, "lblLicenseIdMachine")
        Me.lblLicenseIdMachine.Name = "lblLicenseIdMachine"
        '
        'lblCustomerNameHeader
        '
        resources.ApplyResources(Me.lblCustomerNameHeader, "lblCustomerNameHeader")
        Me.lblCustomerNameHeader.Name = "lblCustomerNameHeader"
        '
        'lblCustomerName
        '
        resources.ApplyResources(Me.lblCustomerName, "lblCustomerName")
        Me.lblCustomerName.Name = "lblCustomerName"
        '
        'lblWorkOrderHeader
        '
        resources.ApplyResources(Me.lblWorkOrderHeader, "lblWorkOrderHeader")
        Me.lblWorkOrderHeader.Name = "lblWorkOrderHeader"
        '
        'lblWorkOrderNumber
        '
        resources.ApplyResources(Me.lblWorkOrderNumber, "lblWorkOrderNumber")
        Me.lblWorkOrderNumber.Name = "lblWorkOrderNumber"
        '
        'lblRuntimeHeader
        '
        resources.ApplyResources(Me.lblRuntimeHeader, "lblRuntimeHeader")
        Me.lblRuntimeHeader.Name = "lblRuntimeHeader"
        '
        'lblRunTime
        '
        resources.ApplyResources(Me.lblRunTime, "lblRunTime")
        Me.lblRunTime.Name = "lblRunTime"
        '
        'lblLicenseFilePathHeader
        '
        resources.ApplyResources(Me.lblLicenseFilePathHeader, "lblLicenseFilePathHeader")
        Me.lblLicenseFilePathHeader.Name = "lblLicenseFilePathHeader"
        '
        'txtboxLicenseFilePath
        '
        Me.txtboxLicenseFilePath.BackColor = System.Drawing.Color.Beige
        resources.ApplyResources(Me.txtboxLicenseFilePath, "txtboxLicenseFilePath")
        Me.txtboxLicenseFilePath.Name = "txtboxLicenseFilePath"
        Me.txtboxLicenseFilePath.ReadOnly = True
        '
        'lblSWVersion
        '
        resources.ApplyResources(Me.lblSWVersion, "lblSWVersion")
        Me.lblSWVersion.Name = "lblSWVersion"
        '
        'lblSWVersionHeader
        '
        resources.ApplyResources(Me.lblSWVersionHeader, "lblSWVersionHeader")
        Me.lblSWVersionHeader.Name = "lblSWVersionHeader"
        '
        'ControlLicenseInfo
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.lblSWVersion)
        Me.Controls.Add(Me.lblSWVersionHeader)
        Me.Controls.Add(Me.txtboxLicenseFilePath)
        Me.Controls.Add(Me.lblLicenseFilePathHeader)
        Me.Controls.Add(Me.lblRunTime)
        Me.Controls.Add(Me.lblRuntimeHeader)
        Me.Controls.Add(Me.lblWorkOrderNumber)
        Me.Controls.Add(Me.lblWorkOrderHeader)
        Me.Controls.Add(Me.lblCustomerName)
        Me.Controls.Add(Me.lblCustomerNameHeader)
        Me.Controls.Add(Me.lblLicenseIdMachine)
        Me.Controls.Add(Me.lblLicenseIdMachineHeader)
        Me.Controls.Add(Me.lblProduct)
        Me.Controls.Add(Me.lblProductHeader)
        Me.Controls.Add(Me.lblExpirationDate)
        Me.Controls.Add(Me.lblLicenseType)
        Me.Controls.Add(Me.lblLicenseIdHasp)
        Me.Controls.Add(Me.grpFeatures)
        Me.Controls.Add(Me.lblLicenseExpirationHeader)
        Me.Controls.Add(Me.lblLicenseTypeHeader)
        Me.Controls.Add(Me.lblLicenseIdHeader)
        Me.DoubleBuffered = True
        Me.Name = "ControlLicenseInfo"
        Me.grpFeatures.ResumeLayout(False)
        Me.grpFeatures.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLicenseIdHeader As System.Windows.Forms.Label
    Friend WithEvents lblLicenseTypeHeader As System.Windows.Forms.Label
    Friend WithEvents lblLicenseExpirationHeader As System.Windows.Forms.Label
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents grpFeatures As System.Windows.Forms.GroupBox
    Friend WithEvents lblLicenseType As System.Windows.Forms.Label
    Friend WithEvents lblLicenseIdHasp As System.Windows.Forms.Label
    Friend WithEvents lblExpirationDate As System.Windows.Forms.Label
    Friend WithEvents lblMaxRealTimeInstruments As System.Windows.Forms.Label
    Friend WithEvents lblMaxRealTimeInstrumentsHeader As System.Windows.Forms.Label
    Friend WithEvents lblRealTimeCollectionEnabled As System.Windows.Forms.Label
    Friend WithEvents lblRealTimeCollectionHeader As System.Windows.Forms.Label
    Friend WithEvents lblManualDownloadsEnabled As System.Windows.Forms.Label
    Friend WithEvents lblManualDownloadsHeader As System.Windows.Forms.Label
    Friend WithEvents lblOpcServerEnabled As System.Windows.Forms.Label
    Friend WithEvents lblOpcServerHeader As System.Windows.Forms.Label
    Friend WithEvents lblProduct As System.Windows.Forms.Label
    Friend WithEvents lblProductHeader As System.Windows.Forms.Label
    Friend WithEvents lblAlarmTriggersEnabled As System.Windows.Forms.Label
    Friend WithEvents lblAlarmTriggersHeader As System.Windows.Forms.Label
    Friend WithEvents lblRealTimeStatusEnabled As System.Windows.Forms.Label
    Friend WithEvents lblRealTimeStatusHeader As System.Windows.Forms.Label
    Friend WithEvents lblMapsEnabled As System.Windows.Forms.Label
    Friend WithEvents lblMapsHeader As System.Windows.Forms.Label
    Friend WithEvents lblParticleStdReportsEnabled As System.Windows.Forms.Label
    Friend WithEvents lblParticleStdReportsHeader As System.Windows.Forms.Label
    Friend WithEvents lblGraphsEnabled As System.Windows.Forms.Label
    Friend WithEvents lblGraphsHeader As System.Windows.Forms.Label
    Friend WithEvents lblDataTablesEnabled As System.Windows.Forms.Label
    Friend WithEvents lblDataTablesHeader As System.Windows.Forms.Label
    Friend WithEvents lblLicenseIdMachine As System.Windows.Forms.Label
    Friend WithEvents lblLicenseIdMachineHeader As System.Windows.Forms.Label
    Friend WithEvents lblRunTime As System.Windows.Forms.Label
    Friend WithEvents lblRuntimeHeader As System.Windows.Forms.Label
    Friend WithEvents lblWorkOrderNumber As System.Windows.Forms.Label
    Friend WithEvents lblWorkOrderHeader As System.Windows.Forms.Label
    Friend WithEvents lblCustomerName As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNameHeader As System.Windows.Forms.Label
    Friend WithEvents lblLicenseFilePathHeader As Label
    Friend WithEvents txtboxLicenseFilePath As TextBox
    Friend WithEvents lblSWVersion As Label
    Friend WithEvents lblSWVersionHeader As Label
End Class
End Namespace
