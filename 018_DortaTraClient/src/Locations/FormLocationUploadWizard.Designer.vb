Namespace Locations
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLocationUploadWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLocationUploadWizard))
        Me.wizMain = New Bribelio.WinForms.Wizard()
        Me.pgWelcome = New Bribelio.WinForms.WizardPage()
        Me.pgWelcomeInfo = New Bribelio.WinForms.WizardInfoPanel()
        Me.pgUploading = New Bribelio.WinForms.WizardPage()
        Me.lblUploadDoNotUseInstrument = New System.Windows.Forms.Label()
        Me.pnlUploadNoNames = New System.Windows.Forms.Panel()
        Me.lblUploadNoNames = New System.Windows.Forms.Label()
        Me.pnlUploadFinished = New System.Windows.Forms.Panel()
        Me.lblUploadFinishInfo = New System.Windows.Forms.Label()
        Me.lblUploadFinished = New System.Windows.Forms.Label()
        Me.lblUploadPercent = New System.Windows.Forms.Label()
        Me.pbarUpload = New System.Windows.Forms.ProgressBar()
        Me.lblUploadProgress = New System.Windows.Forms.Label()
        Me.hdrUploading = New Bribelio.WinForms.WizardHeader()
        Me.lblUploadWarning = New System.Windows.Forms.Label()
        Me.pgSelectLocations = New Bribelio.WinForms.WizardPage()
        Me.lblSelectLocationsNextInfo = New System.Windows.Forms.Label()
        Me.btnLocationDown = New System.Windows.Forms.Button()
        Me.btnLocationUp = New System.Windows.Forms.Button()
        Me.btnLocationRemoveAll = New System.Windows.Forms.Button()
        Me.btnLocationRemove = New System.Windows.Forms.Button()
        Me.btnLocationAdd = New System.Windows.Forms.Button()
        Me.lstLocations = New System.Windows.Forms.ListView()
        Me.clmLocationOrder = New System.Windows.Forms.ColumnHeader()
        Me.clmLocationNameShort = New System.Windows.Forms.ColumnHeader()
        Me.lblSelectLocationsMax = New System.Windows.Forms.Label()
        Me.lblSelectLocationsInfo = New System.Windows.Forms.Label()
        Me.hdrSelectLocations = New Bribelio.WinForms.WizardHeader()
        Me.pgConnecting = New Bribelio.WinForms.WizardPage()
        Me.pnlConnectingNotFound = New System.Windows.Forms.Panel()
        Me.lblConnectingNotFound = New System.Windows.Forms.Label()
        Me.pnlConnectingFound = New System.Windows.Forms.Panel()
        Me.lblConnectingNoNames = New System.Windows.Forms.Label()
        Me.lblConnectingNextInfo = New System.Windows.Forms.Label()
        Me.lblConnectingLocationCount = New System.Windows.Forms.Label()
        Me.lblConnectingLocationCountHeader = New System.Windows.Forms.Label()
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
        Me.pgUploading.SuspendLayout()
        Me.pnlUploadNoNames.SuspendLayout()
        Me.pnlUploadFinished.SuspendLayout()
        Me.pgSelectLocations.SuspendLayout()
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
        Me.wizMain.Controls.Add(Me.pgUploading)
        Me.wizMain.Controls.Add(Me.pgSelectLocations)
        Me.wizMain.Controls.Add(Me.pgConnecting)
        Me.wizMain.CurrentPage = Me.pgConnectionSetup
        Me.wizMain.CurrentPageIndex = 1
        resources.ApplyResources(Me.wizMain, "wizMain")
        Me.wizMain.Name = "wizMain"
        Me.wizMain.Pages.AddRange(New Bribelio.WinForms.WizardPage() {Me.pgWelcome, Me.pgConnectionSetup, Me.pgConnecting, Me.pgSelectLocations, Me.pgUploading})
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
        Me.pgWelcomeInfo.PageText = "This wizard helps you upload location names from your computer to your Contoso instrument." & vbCrLf & vbCrLf & "Click ""Next"" to continue with this wizard." & vbCrLf & vbCrLf & "Click ""Cancel"" if you do not wish to upload names."
        Me.pgWelcomeInfo.PageTitle = "Welcome"
        '
        'pgUploading
        '
        Me.pgUploading.Controls.Add(Me.lblUploadDoNotUseInstrument)
        Me.pgUploading.Controls.Add(Me.pnlUploadNoNames)
        Me.pgUploading.Controls.Add(Me.pnlUploadFinished)
        Me.pgUploading.Controls.Add(Me.lblUploadPercent)
        Me.pgUploading.Controls.Add(Me.pbarUpload)
        Me.pgUploading.Controls.Add(Me.lblUploadProgress)
        Me.pgUploading.Controls.Add(Me.hdrUploading)
        Me.pgUploading.Controls.Add(Me.lblUploadWarning)
        Me.pgUploading.Name = "pgUploading"
        resources.ApplyResources(Me.pgUploading, "pgUploading")
        '
        'lblUploadDoNotUseInstrument
        '
        resources.ApplyResources(Me.lblUploadDoNotUseInstrument, "lblUploadDoNotUseInstrument")
        Me.lblUploadDoNotUseInstrument.Name = "lblUploadDoNotUseInstrument"
        '
        'pnlUploadNoNames
        '
        Me.pnlUploadNoNames.Controls.Add(Me.lblUploadNoNames)
        resources.ApplyResources(Me.pnlUploadNoNames, "pnlUploadNoNames")
        Me.pnlUploadNoNames.Name = "pnlUploadNoNames"
        '
        'lblUploadNoNames
        '
        resources.ApplyResources(Me.lblUploadNoNames, "lblUploadNoNames")
        Me.lblUploadNoNames.Name = "lblUploadNoNames"
        '
        'pnlUploadFinished
        '
        Me.pnlUploadFinished.Controls.Add(Me.lblUploadFinishInfo)
        Me.pnlUploadFinished.Controls.Add(Me.lblUploadFinished)
        resources.ApplyResources(Me.pnlUploadFinished, "pnlUploadFinished")
        Me.pnlUploadFinished.Name = "pnlUploadFinished"
        '
        'lblUploadFinishInfo
        '
        resources.ApplyResources(Me.lblUploadFinishInfo, "lblUploadFinishInfo")
        Me.lblUploadFinishInfo.Name = "lblUploadFinishInfo"
        '
        'lblUploadFinished
        '
        resources.ApplyResources(Me.lblUploadFinished, "lblUploadFinished")
        Me.lblUploadFinished.Name = "lblUploadFinished"
        '
        'lblUploadPercent
        '
        resources.ApplyResources(Me.lblUploadPercent, "lblUploadPercent")
        Me.lblUploadPercent.Name = "lblUploadPercent"
        '
        'pbarUpload
        '
        resources.ApplyResources(Me.pbarUpload, "pbarUpload")
        Me.pbarUpload.Name = "pbarUpload"
        Me.pbarUpload.Step = 1
        '
        'lblUploadProgress
        '
        resources.ApplyResources(Me.lblUploadProgress, "lblUploadProgress")
        Me.lblUploadProgress.Name = "lblUploadProgress"
        '
        'hdrUploading
        '
        Me.hdrUploading.BackColor = System.Drawing.SystemColors.Window
        Me.hdrUploading.CausesValidation = False
        Me.hdrUploading.Description = "Uploads all selected location names to your instrument."
        resources.ApplyResources(Me.hdrUploading, "hdrUploading")
        Me.hdrUploading.Image = CType(resources.GetObject("hdrUploading.Image"), System.Drawing.Image)
        Me.hdrUploading.Name = "hdrUploading"
        Me.hdrUploading.Title = "Step 4:  Upload Location Names"
        '
        'lblUploadWarning
        '
        resources.ApplyResources(Me.lblUploadWarning, "lblUploadWarning")
        Me.lblUploadWarning.Name = "lblUploadWarning"
        '
        'pgSelectLocations
        '
        Me.pgSelectLocations.Controls.Add(Me.lblSelectLocationsNextInfo)
        Me.pgSelectLocations.Controls.Add(Me.btnLocationDown)
        Me.pgSelectLocations.Controls.Add(Me.btnLocationUp)
        Me.pgSelectLocations.Controls.Add(Me.btnLocationRemoveAll)
        Me.pgSelectLocations.Controls.Add(Me.btnLocationRemove)
        Me.pgSelectLocations.Controls.Add(Me.btnLocationAdd)
        Me.pgSelectLocations.Controls.Add(Me.lstLocations)
        Me.pgSelectLocations.Controls.Add(Me.lblSelectLocationsMax)
        Me.pgSelectLocations.Controls.Add(Me.lblSelectLocationsInfo)
        Me.pgSelectLocations.Controls.Add(Me.hdrSelectLocations)
        Me.pgSelectLocations.Name = "pgSelectLocations"
        resources.ApplyResources(Me.pgSelectLocations, "pgSelectLocations")
        '
        'lblSelectLocationsNextInfo
        '
        resources.ApplyResources(Me.lblSelectLocationsNextInfo, "lblSelectLocationsNextInfo")
        Me.lblSelectLocationsNextInfo.Name = "lblSelectLocationsNextInfo"
        '
        'btnLocationDown
        '
        resources.ApplyResources(Me.btnLocationDown, "btnLocationDown")
        Me.btnLocationDown.Name = "btnLocationDown"
        '
        'btnLocationUp
        '
        resources.ApplyResources(Me.btnLocationUp, "btnLocationUp")
        Me.btnLocationUp.Name = "btnLocationUp"
        '
        'btnLocationRemoveAll
        '
        resources.ApplyResources(Me.btnLocationRemoveAll, "btnLocationRemoveAll")
        Me.btnLocationRemoveAll.Name = "btnLocationRemoveAll"
        '
        'btnLocationRemove
        '
        resources.ApplyResources(Me.btnLocationRemove, "btnLocationRemove")
        Me.btnLocationRemove.Name = "btnLocationRemove"
        '
        'btnLocationAdd
        '
        resources.ApplyResources(Me.btnLocationAdd, "btnLocationAdd")
        Me.btnLocationAdd.Name = "btnLocationAdd"
        '
        'lstLocations
        '
        Me.lstLocations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmLocationOrder, Me.clmLocationNameShort})
        Me.lstLocations.FullRowSelect = True
        Me.lstLocations.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstLocations.HideSelection = False
        resources.ApplyResources(Me.lstLocations, "lstLocations")
        Me.lstLocations.MultiSelect = False
        Me.lstLocations.Name = "lstLocations"
        Me.lstLocations.UseCompatibleStateImageBehavior = False
        Me.lstLocations.View = System.Windows.Forms.View.Details
        '
        'clmLocationOrder
        '
        resources.ApplyResources(Me.clmLocationOrder, "clmLocationOrder")
        '
        'clmLocationNameShort
        '
        resources.ApplyResources(Me.clmLocationNameShort, "clmLocationNameShort")
        '
        'lblSelectLocationsMax
        '
        Me.lblSelectLocationsMax.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblSelectLocationsMax, "lblSelectLocationsMax")
        Me.lblSelectLocationsMax.Name = "lblSelectLocationsMax"
        '
        'lblSelectLocationsInfo
        '
        resources.ApplyResources(Me.lblSelectLocationsInfo, "lblSelectLocationsInfo")
        Me.lblSelectLocationsInfo.Name = "lblSelectLocationsInfo"
        '
        'hdrSelectLocations
        '
        Me.hdrSelectLocations.BackColor = System.Drawing.SystemColors.Window
        Me.hdrSelectLocations.CausesValidation = False
        Me.hdrSelectLocations.Description = "Select the location names that you want to upload to the instrument."
        resources.ApplyResources(Me.hdrSelectLocations, "hdrSelectLocations")
        Me.hdrSelectLocations.Image = CType(resources.GetObject("hdrSelectLocations.Image"), System.Drawing.Image)
        Me.hdrSelectLocations.Name = "hdrSelectLocations"
        Me.hdrSelectLocations.Title = "Step 3:  Select Locations"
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
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingNoNames)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingNextInfo)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingLocationCount)
        Me.pnlConnectingFound.Controls.Add(Me.lblConnectingLocationCountHeader)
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
        'lblConnectingNoNames
        '
        resources.ApplyResources(Me.lblConnectingNoNames, "lblConnectingNoNames")
        Me.lblConnectingNoNames.Name = "lblConnectingNoNames"
        '
        'lblConnectingNextInfo
        '
        resources.ApplyResources(Me.lblConnectingNextInfo, "lblConnectingNextInfo")
        Me.lblConnectingNextInfo.Name = "lblConnectingNextInfo"
        '
        'lblConnectingLocationCount
        '
        resources.ApplyResources(Me.lblConnectingLocationCount, "lblConnectingLocationCount")
        Me.lblConnectingLocationCount.Name = "lblConnectingLocationCount"
        '
        'lblConnectingLocationCountHeader
        '
        resources.ApplyResources(Me.lblConnectingLocationCountHeader, "lblConnectingLocationCountHeader")
        Me.lblConnectingLocationCountHeader.Name = "lblConnectingLocationCountHeader"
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
        'FormLocationUploadWizard
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.wizMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormLocationUploadWizard"
        Me.ShowInTaskbar = False
        Me.wizMain.ResumeLayout(False)
        Me.pgWelcome.ResumeLayout(False)
        Me.pgUploading.ResumeLayout(False)
        Me.pgUploading.PerformLayout()
        Me.pnlUploadNoNames.ResumeLayout(False)
        Me.pnlUploadNoNames.PerformLayout()
        Me.pnlUploadFinished.ResumeLayout(False)
        Me.pnlUploadFinished.PerformLayout()
        Me.pgSelectLocations.ResumeLayout(False)
        Me.pgSelectLocations.PerformLayout()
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
    Friend WithEvents pgSelectLocations As Bribelio.WinForms.WizardPage
    Friend WithEvents pgUploading As Bribelio.WinForms.WizardPage
    Friend WithEvents pgWelcomeInfo As Bribelio.WinForms.WizardInfoPanel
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
    Friend WithEvents lblConnectingLocationCount As System.Windows.Forms.Label
    Friend WithEvents lblConnectingLocationCountHeader As System.Windows.Forms.Label
    Friend WithEvents hdrSelectLocations As Bribelio.WinForms.WizardHeader
    Friend WithEvents lblSelectLocationsInfo As System.Windows.Forms.Label
    Friend WithEvents lblSelectLocationsMax As System.Windows.Forms.Label
    Friend WithEvents lstLocations As System.Windows.Forms.ListView
    Friend WithEvents clmLocationOrder As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmLocationNameShort As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnLocationAdd As System.Windows.Forms.Button
    Friend WithEvents btnLocationRemove As System.Windows.Forms.Button
    Friend WithEvents btnLocationRemoveAll As System.Windows.Forms.Button
    Friend WithEvents btnLocationUp As System.Windows.Forms.Button
    Friend WithEvents btnLocationDown As System.Windows.Forms.Button
    Friend WithEvents lblSelectLocationsNextInfo As System.Windows.Forms.Label
    Friend WithEvents hdrUploading As Bribelio.WinForms.WizardHeader
    Friend WithEvents lblUploadFinishInfo As System.Windows.Forms.Label
    Friend WithEvents lblUploadFinished As System.Windows.Forms.Label
    Friend WithEvents lblUploadPercent As System.Windows.Forms.Label
    Friend WithEvents pbarUpload As System.Windows.Forms.ProgressBar
    Friend WithEvents lblUploadProgress As System.Windows.Forms.Label
    Friend WithEvents pnlUploadNoNames As System.Windows.Forms.Panel
    Friend WithEvents lblUploadNoNames As System.Windows.Forms.Label
    Friend WithEvents pnlUploadFinished As System.Windows.Forms.Panel
    Friend WithEvents lblUploadDoNotUseInstrument As System.Windows.Forms.Label
    Friend WithEvents lblUploadWarning As System.Windows.Forms.Label
    Friend WithEvents timService As System.Windows.Forms.Timer
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblConnectingNoNames As System.Windows.Forms.Label
End Class
End Namespace
