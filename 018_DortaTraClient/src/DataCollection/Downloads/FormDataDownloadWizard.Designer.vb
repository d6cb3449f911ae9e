Namespace DataCollection.Downloads
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDataDownloadWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDataDownloadWizard))
        Me.wizMain = New Bribelio.WinForms.Wizard()
        Me.pgWelcome = New Bribelio.WinForms.WizardPage()
        Me.pgWelcomeInfo = New Bribelio.WinForms.WizardInfoPanel()
        Me.pgDownloading = New Bribelio.WinForms.WizardPage()
        Me.lblDownloadDoNotUseInstrument = New System.Windows.Forms.Label()
        Me.pnlDownloadFinished = New System.Windows.Forms.Panel()
        Me.lblDownloadFinishInfo = New System.Windows.Forms.Label()
        Me.lblDownloadFinished = New System.Windows.Forms.Label()
        Me.lblDownloadPercent = New System.Windows.Forms.Label()
        Me.pbarDownload = New System.Windows.Forms.ProgressBar()
        Me.lblDownloadProgress = New System.Windows.Forms.Label()
        Me.hdrDownloading = New Bribelio.WinForms.WizardHeader()
        Me.lblDownloadWarning = New System.Windows.Forms.Label()
        Me.pgConnecting = New Bribelio.WinForms.WizardPage()
        Me.pnlConnectingNotFound = New System.Windows.Forms.Panel()
        Me.lblConnectingNotFound = New System.Windows.Forms.Label()
        Me.pnlConnectingFound = New System.Windows.Forms.Panel()
        Me.lblConnectingNextInfo = New System.Windows.Forms.Label()
        Me.lblConnectingAddress = New System.Windows.Forms.Label()
        Me.lblConnectingAddressHeader = New System.Windows.Forms.Label()
        Me.lblConnectingSerialNumber = New System.Windows.Forms.Label()
        Me.lblConnectingSerialNumberHeader = New System.Windows.Forms.Label()
        Me.lblConnectingInstrument = New System.Windows.Forms.Label()
        Me.lblConnectingInstrumentHeader = New System.Windows.Forms.Label()
        Me.picConnectingInstrument = New System.Windows.Forms.PictureBox()
        Me.lblConnectingFound = New System.Windows.Forms.Label()
        Me.lblConnectingProgressInfo = New System.Windows.Forms.Label()
        Me.pbarConnecting = New System.Windows.Forms.ProgressBar()
        Me.lblConnectingProgressHeader = New System.Windows.Forms.Label()
        Me.hdrConnecting = New Bribelio.WinForms.WizardHeader()
        Me.pgConnectionSetup = New Bribelio.WinForms.WizardPage()
        Me.chkConnSetupClearData = New System.Windows.Forms.CheckBox()
        Me.lblConnSetupStopActions = New System.Windows.Forms.Label()
        Me.cmbConnSetupAddress = New System.Windows.Forms.ComboBox()
        Me.lblConnSetupAddress = New System.Windows.Forms.Label()
        Me.lblConnSetupAddressInfo = New System.Windows.Forms.Label()
        Me.cmbConnSetupSerialPort = New System.Windows.Forms.ComboBox()
        Me.lblConnSetupSerialPort = New System.Windows.Forms.Label()
        Me.lblConnSetupPortInfo = New System.Windows.Forms.Label()
        Me.hdrConnSetup = New Bribelio.WinForms.WizardHeader()
        Me.timService = New System.Windows.Forms.Timer(Me.components)
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.wizMain.SuspendLayout()
        Me.pgWelcome.SuspendLayout()
        Me.pgDownloading.SuspendLayout()
        Me.pnlDownloadFinished.SuspendLayout()
        Me.pgConnecting.SuspendLayout()
        Me.pnlConnectingNotFound.SuspendLayout()
        Me.pnlConnectingFound.SuspendLayout()
        CType(Me.picConnectingInstrument, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgConnectionSetup.SuspendLayout()
        Me.SuspendLayout()
        '
        'wizMain
        '
        Me.wizMain.Controls.Add(Me.pgConnectionSetup)
        Me.wizMain.Controls.Add(Me.pgWelcome)
        Me.wizMain.Controls.Add(Me.pgDownloading)
        Me.wizMain.Controls.Add(Me.pgConnecting)
        Me.wizMain.CurrentPage = Me.pgConnectionSetup
        Me.wizMain.CurrentPageIndex = 1
        resources.ApplyResources(Me.wizMain, "wizMain")
        Me.wizMain.Name = "wizMain"
        Me.wizMain.Pages.AddRange(New Bribelio.WinForms.WizardPage() {Me.pgWelcome, Me.pgConnectionSetup, Me.pgConnecting, Me.pgDownloading})
        '
        'pgWelcome
        '
        Me.pgWelcome.Controls.Add(Me.pgWelcomeInfo)
        Me.pgWelcome.Name = "pgWelcome"
        resources.ApplyResources(Me.pgWelcome, "pgWelcome")
        '
        'pgWelcomeInfo
        '
        Me.pgWelcomeInfo.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.pgWelcomeInfo, "pgWelcomeInfo")
        Me.pgWelcomeInfo.Image = CType(resources.GetObject("pgWelcomeInfo.Image"), System.Drawing.Image)
        Me.pgWelcomeInfo.Name = "pgWelcomeInfo"
        Me.pgWelcomeInfo.PageText = "This wizard helps you download the data recorded by your instrument to your computer." & vbCrLf & vbCrLf & "Click ""Next"" to continue with this wizard." & vbCrLf & vbCrLf & "Click ""Cancel"" if you do not wish to download data."
        Me.pgWelcomeInfo.PageTitle = "Welcome"
        '
        'pgDownloading
        '
        Me.pgDownloading.Controls.Add(Me.lblDownloadDoNotUseInstrument)
        Me.pgDownloading.Controls.Add(Me.pnlDownloadFinished)
        Me.pgDownloading.Controls.Add(Me.lblDownloadPercent)
        Me.pgDownloading.Controls.Add(Me.pbarDownload)
        Me.pgDownloading.Controls.Add(Me.lblDownloadProgress)
        Me.pgDownloading.Controls.Add(Me.hdrDownloading)
        Me.pgDownloading.Controls.Add(Me.lblDownloadWarning)
        Me.pgDownloading.Name = "pgDownloading"
        resources.ApplyResources(Me.pgDownloading, "pgDownloading")
        '
        'lblDownloadDoNotUseInstrument
        '
        resources.ApplyResources(Me.lblDownloadDoNotUseInstrument, "lblDownloadDoNotUseInstrument")
        Me.lblDownloadDoNotUseInstrument.Name = "lblDownloadDoNotUseInstrument"
        '
        'pnlDownloadFinished
        '
        Me.pnlDownloadFinished.Controls.Add(Me.lblDownloadFinishInfo)
        Me.pnlDownloadFinished.Controls.Add(Me.lblDownloadFinished)
        resources.ApplyResources(Me.pnlDownloadFinished, "pnlDownloadFinished")
        Me.pnlDownloadFinished.Name = "pnlDownloadFinished"
        '
        'lblDownloadFinishInfo
        '
        resources.ApplyResources(Me.lblDownloadFinishInfo, "lblDownloadFinishInfo")
        Me.lblDownloadFinishInfo.Name = "lblDownloadFinishInfo"
        '
        'lblDownloadFinished
        '
        resources.ApplyResources(Me.lblDownloadFinished, "lblDownloadFinished")
        Me.lblDownloadFinished.Name = "lblDownloadFinished"
        '
        'lblDownloadPercent
        '
        resources.ApplyResources(Me.lblDownloadPercent, "lblDownloadPercent")
        Me.lblDownloadPercent.Name = "lblDownloadPercent"
        '
        'pbarDownload
        '
        resources.ApplyResources(Me.pbarDownload, "pbarDownload")
        Me.pbarDownload.Name = "pbarDownload"
        Me.pbarDownload.Step = 1
        '
        'lblDownloadProgress
        '
        resources.ApplyResources(Me.lblDownloadProgress, "lblDownloadProgress")
        Me.lblDownloadProgress.Name = "lblDownloadProgress"
        '
        'hdrDownloading
        '
        Me.hdrDownloading.BackColor = System.Drawing.SystemColors.Window
        Me.hdrDownloading.CausesValidation = False
        Me.hdrDownloading.Description = "Downloads the records stored in your instrument."
        resources.ApplyResources(Me.hdrDownloading, "hdrDownloading")
        Me.hdrDownloading.Image = CType(resources.GetObject("hdrDownloading.Image"), System.Drawing.Image)
        Me.hdrDownloading.Name = "hdrDownloading"
        Me.hdrDownloading.Title = "Step 3:  Download Data"
        '
        'lblDownloadWarning
        '
        resources.ApplyResources(Me.lblDownloadWarning, "lblDownloadWarning")
        Me.lblDownloadWarning.Name = "lblDownloadWarning"
        '
        'pgConnecting
        '
        Me.pgConnecting.Controls.Add(Me.pnlConnectingNotFound)
        Me.pgConnecting.Controls.Add(Me.pnlConnectingFound)
        Me.pgConnecting.Controls.Add(Me.lblConnectingProgressInfo)
        Me.pgConnecting.Controls.Add(Me.pbarConnecting)
        Me.pgConnecting.Controls.Add(Me.lblConnectingProgressHeader)
        Me.pgConnecting.Controls.Add(Me.hdrConnecting)
        Me.pgConnecting.Name = "pgConnecting"
        resources.ApplyResources(Me.pgConnecting, "pgConnecting")
        '
        'pnlConnectingNotFound
        '
        Me.pnlConnectingNotFound.Controls.Add(Me.lblConnectingNotFound)
        resources.ApplyResources(Me.pnlConnectingNotFound, "pnlConnectingNotFound")
        Me.pnlConnectingNotFound.Name = "pnlConnectingNotFound"
        '
        'lblConnectingNotFound
        '
        resources.ApplyResources(Me.lblConnectingNotFound, "lblConnectingNotFound")
        Me.lblConnectingNotFound.Name = "lblConnectingNotFound"
        '
        'pnlConnectingFound
        '
        resources.ApplyResources(Me.pnlConnectingFound, "pnlConnectingFound")
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingNextInfo)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingAddress)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingAddressHeader)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingSerialNumber)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingSerialNumberHeader)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingInstrument)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingInstrumentHeader)
        Me.pnlConnectingFound.Controls.Add(Me.picConnectingInstrument)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingFound)
        Me.pnlConnectingFound.Name = "pnlConnectingFound"
        '
        'lblConnectingNextInfo
        '
        resources.ApplyResources(Me.lblConnectingNextInfo, "lblConnectingNextInfo")
        Me.lblConnectingNextInfo.Name = "lblConnectingNextInfo"
        '
        'lblConnectingAddress
        '
        resources.ApplyResources(Me.lblConnectingAddress, "lblConnectingAddress")
        Me.lblConnectingAddress.Name = "lblConnectingAddress"
        '
        'lblConnectingAddressHeader
        '
        resources.ApplyResources(Me.lblConnectingAddressHeader, "lblConnectingAddressHeader")
        Me.lblConnectingAddressHeader.Name = "lblConnectingAddressHeader"
        '
        'lblConnectingSerialNumber
        '
        resources.ApplyResources(Me.lblConnectingSerialNumber, "lblConnectingSerialNumber")
        Me.lblConnectingSerialNumber.Name = "lblConnectingSerialNumber"
        '
        'lblConnectingSerialNumberHeader
        '
        resources.ApplyResources(Me.lblConnectingSerialNumberHeader, "lblConnectingSerialNumberHeader")
        Me.lblConnectingSerialNumberHeader.Name = "lblConnectingSerialNumberHeader"
        '
        'lblConnectingInstrument
        '
        resources.ApplyResources(Me.lblConnectingInstrument, "lblConnectingInstrument")
        Me.lblConnectingInstrument.Name = "lblConnectingInstrument"
        '
        'lblConnectingInstrumentHeader
        '
        resources.ApplyResources(Me.lblConnectingInstrumentHeader, "lblConnectingInstrumentHeader")
        Me.lblConnectingInstrumentHeader.Name = "lblConnectingInstrumentHeader"
        '
        'picConnectingInstrument
        '
        Me.picConnectingInstrument.BackColor = System.Drawing.Color.White
        Me.picConnectingInstrument.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.picConnectingInstrument, "picConnectingInstrument")
        Me.picConnectingInstrument.Name = "picConnectingInstrument"
        Me.picConnectingInstrument.TabStop = False
        '
        'lblConnectingFound
        '
        resources.ApplyResources(Me.lblConnectingFound, "lblConnectingFound")
        Me.lblConnectingFound.Name = "lblConnectingFound"
        '
        'lblConnectingProgressInfo
        '
        resources.ApplyResources(Me.lblConnectingProgressInfo, "lblConnectingProgressInfo")
        Me.lblConnectingProgressInfo.Name = "lblConnectingProgressInfo"
        '
        'pbarConnecting
        '
        resources.ApplyResources(Me.pbarConnecting, "pbarConnecting")
        Me.pbarConnecting.Name = "pbarConnecting"
        Me.pbarConnecting.Step = 1
        '
        'lblConnectingProgressHeader
        '
        resources.ApplyResources(Me.lblConnectingProgressHeader, "lblConnectingProgressHeader")
        Me.lblConnectingProgressHeader.Name = "lblConnectingProgressHeader"
        '
        'hdrConnecting
        '
        Me.hdrConnecting.BackColor = System.Drawing.SystemColors.Window
        Me.hdrConnecting.CausesValidation = False
        Me.hdrConnecting.Description = "Attempts to establish a connection with an instrument and gathers information about it."
        resources.ApplyResources(Me.hdrConnecting, "hdrConnecting")
        Me.hdrConnecting.Image = CType(resources.GetObject("hdrConnecting.Image"), System.Drawing.Image)
        Me.hdrConnecting.Name = "hdrConnecting"
        Me.hdrConnecting.Title = "Step 2 :  Connect to Instrument"
        '
        'pgConnectionSetup
        '
        Me.pgConnectionSetup.Controls.Add(Me.chkConnSetupClearData)
        Me.pgConnectionSetup.Controls.Add(Me.lblConnSetupStopActions)
        Me.pgConnectionSetup.Controls.Add(Me.cmbConnSetupAddress)
        Me.pgConnectionSetup.Controls.Add(Me.lblConnSetupAddress)
        Me.pgConnectionSetup.Controls.Add(Me.lblConnSetupAddressInfo)
        Me.pgConnectionSetup.Controls.Add(Me.cmbConnSetupSerialPort)
        Me.pgConnectionSetup.Controls.Add(Me.lblConnSetupSerialPort)
        Me.pgConnectionSetup.Controls.Add(Me.lblConnSetupPortInfo)
        Me.pgConnectionSetup.Controls.Add(Me.hdrConnSetup)
        Me.pgConnectionSetup.Name = "pgConnectionSetup"
        resources.ApplyResources(Me.pgConnectionSetup, "pgConnectionSetup")
        '
        'chkConnSetupClearData
        '
        resources.ApplyResources(Me.chkConnSetupClearData, "chkConnSetupClearData")
        Me.chkConnSetupClearData.Checked = True
        Me.chkConnSetupClearData.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConnSetupClearData.Name = "chkConnSetupClearData"
        '
        'lblConnSetupStopActions
        '
        resources.ApplyResources(Me.lblConnSetupStopActions, "lblConnSetupStopActions")
        Me.lblConnSetupStopActions.Name = "lblConnSetupStopActions"
        '
        'cmbConnSetupAddress
        '
        Me.cmbConnSetupAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbConnSetupAddress, "cmbConnSetupAddress")
        Me.cmbConnSetupAddress.Name = "cmbConnSetupAddress"
        '
        'lblConnSetupAddress
        '
        resources.ApplyResources(Me.lblConnSetupAddress, "lblConnSetupAddress")
        Me.lblConnSetupAddress.Name = "lblConnSetupAddress"
        '
        'lblConnSetupAddressInfo
        '
        resources.ApplyResources(Me.lblConnSetupAddressInfo, "lblConnSetupAddressInfo")
        Me.lblConnSetupAddressInfo.Name = "lblConnSetupAddressInfo"
        '
        'cmbConnSetupSerialPort
        '
        Me.cmbConnSetupSerialPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbConnSetupSerialPort, "cmbConnSetupSerialPort")
        Me.cmbConnSetupSerialPort.Name = "cmbConnSetupSerialPort"
        '
        'lblConnSetupSerialPort
        '
        resources.ApplyResources(Me.lblConnSetupSerialPort, "lblConnSetupSerialPort")
        Me.lblConnSetupSerialPort.Name = "lblConnSetupSerialPort"
        '
        'lblConnSetupPortInfo
        '
        resources.ApplyResources(Me.lblConnSetupPortInfo, "lblConnSetupPortInfo")
        Me.lblConnSetupPortInfo.Name = "lblConnSetupPortInfo"
        '
        'hdrConnSetup
        '
        Me.hdrConnSetup.BackColor = System.Drawing.SystemColors.Window
        Me.hdrConnSetup.CausesValidation = False
        Me.hdrConnSetup.Description = "Choose a COM port and instrument address."
        resources.ApplyResources(Me.hdrConnSetup, "hdrConnSetup")
        Me.hdrConnSetup.Image = CType(resources.GetObject("hdrConnSetup.Image"), System.Drawing.Image)
        Me.hdrConnSetup.Name = "hdrConnSetup"
        Me.hdrConnSetup.Title = "Step 1 :  Connection Setup"
        '
        'timService
        '
        Me.timService.Interval = 10
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormDataDownloadWizard
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.wizMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDataDownloadWizard"
        Me.ShowInTaskbar = False
        Me.wizMain.ResumeLayout(False)
        Me.pgWelcome.ResumeLayout(False)
        Me.pgDownloading.ResumeLayout(False)
        Me.pgDownloading.PerformLayout()
        Me.pnlDownloadFinished.ResumeLayout(False)
        Me.pnlDownloadFinished.PerformLayout()
        Me.pgConnecting.ResumeLayout(False)
        Me.pgConnecting.PerformLayout()
        Me.pnlConnectingNotFound.ResumeLayout(False)
        Me.pnlConnectingFound.ResumeLayout(False)
        Me.pnlConnectingFound.PerformLayout()
        CType(Me.picConnectingInstrument, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgConnectionSetup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents wizMain As Bribelio.WinForms.Wizard
    Friend WithEvents pgWelcome As Bribelio.WinForms.WizardPage
    Friend WithEvents pgConnectionSetup As Bribelio.WinForms.WizardPage
    Friend WithEvents pgConnecting As Bribelio.WinForms.WizardPage
    Friend WithEvents pgDownloading As Bribelio.WinForms.WizardPage
    Friend WithEvents pgWelcomeInfo As Bribelio.WinForms.WizardInfoPanel
    Friend WithEvents chkConnSetupClearData As System.Windows.Forms.CheckBox
    Friend WithEvents lblConnSetupStopActions As System.Windows.Forms.Label
    Friend WithEvents cmbConnSetupAddress As System.Windows.Forms.ComboBox
    Friend WithEvents lblConnSetupAddress As System.Windows.Forms.Label
    Friend WithEvents lblConnSetupAddressInfo As System.Windows.Forms.Label
    Friend WithEvents cmbConnSetupSerialPort As System.Windows.Forms.ComboBox
    Friend WithEvents lblConnSetupSerialPort As System.Windows.Forms.Label
    Friend WithEvents lblConnSetupPortInfo As System.Windows.Forms.Label
    Friend WithEvents hdrConnSetup As Bribelio.WinForms.WizardHeader
    Friend WithEvents pnlConnectingNotFound As System.Windows.Forms.Panel
    Friend WithEvents lblConnectingNotFound As System.Windows.Forms.Label
    Friend WithEvents pnlConnectingFound As System.Windows.Forms.Panel
    Friend WithEvents lblConnectingNextInfo As System.Windows.Forms.Label
    Friend WithEvents lblConnectingAddress As System.Windows.Forms.Label
    Friend WithEvents lblConnectingAddressHeader As System.Windows.Forms.Label
    Friend WithEvents lblConnectingSerialNumber As System.Windows.Forms.Label
    Friend WithEvents lblConnectingSerialNumberHeader As System.Windows.Forms.Label
    Friend WithEvents lblConnectingInstrument As System.Windows.Forms.Label
    Friend WithEvents lblConnectingInstrumentHeader As System.Windows.Forms.Label
    Friend WithEvents picConnectingInstrument As System.Windows.Forms.PictureBox
    Friend WithEvents lblConnectingFound As System.Windows.Forms.Label
    Friend WithEvents lblConnectingProgressInfo As System.Windows.Forms.Label
    Friend WithEvents pbarConnecting As System.Windows.Forms.ProgressBar
    Friend WithEvents lblConnectingProgressHeader As System.Windows.Forms.Label
    Friend WithEvents hdrConnecting As Bribelio.WinForms.WizardHeader
    Friend WithEvents hdrDownloading As Bribelio.WinForms.WizardHeader
    Friend WithEvents lblDownloadFinishInfo As System.Windows.Forms.Label
    Friend WithEvents lblDownloadFinished As System.Windows.Forms.Label
    Friend WithEvents lblDownloadPercent As System.Windows.Forms.Label
    Friend WithEvents pbarDownload As System.Windows.Forms.ProgressBar
    Friend WithEvents lblDownloadProgress As System.Windows.Forms.Label
    Friend WithEvents pnlDownloadFinished As System.Windows.Forms.Panel
    Friend WithEvents lblDownloadDoNotUseInstrument As System.Windows.Forms.Label
    Friend WithEvents lblDownloadWarning As System.Windows.Forms.Label
    Friend WithEvents timService As System.Windows.Forms.Timer
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
End Class
End Namespace
