Namespace DataCollection.Downloads
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDataImportWizard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDataImportWizard))
        Me.wizMain = New Bribelio.WinForms.Wizard()
        Me.pgWelcome = New Bribelio.WinForms.WizardPage()
        Me.pgWelcomeInfo = New Bribelio.WinForms.WizardInfoPanel()
        Me.pgDeleteFile = New Bribelio.WinForms.WizardPage()
        Me.lblKeepFile = New System.Windows.Forms.Label()
        Me.radKeepFile = New System.Windows.Forms.RadioButton()
        Me.lblDeleteFile = New System.Windows.Forms.Label()
        Me.radDeleteFile = New System.Windows.Forms.RadioButton()
        Me.hdrDeleteFile = New Bribelio.WinForms.WizardHeader()
        Me.pgImport = New Bribelio.WinForms.WizardPage()
        Me.lblImportFinishedWithErrors = New System.Windows.Forms.Label()
        Me.lblImportNoData = New System.Windows.Forms.Label()
        Me.lblImportFinished = New System.Windows.Forms.Label()
        Me.lblImportCorruptionError = New System.Windows.Forms.Label()
        Me.lblImportFinishedWithAllRecords = New System.Windows.Forms.Label()
        Me.lblImportCorruptedRecordCount = New System.Windows.Forms.Label()
        Me.lblImportRecordCount = New System.Windows.Forms.Label()
        Me.lblImportPercent = New System.Windows.Forms.Label()
        Me.pbarImport = New System.Windows.Forms.ProgressBar()
        Me.hdrImport = New Bribelio.WinForms.WizardHeader()
        Me.pgIdentify = New Bribelio.WinForms.WizardPage()
        Me.pnlIdentifyVersionError = New System.Windows.Forms.Panel()
        Me.lblIdentifyVersionError = New System.Windows.Forms.Label()
        Me.pnlIdentifyFileFormatError = New System.Windows.Forms.Panel()
        Me.lblIdentifyFileFormatError = New System.Windows.Forms.Label()
        Me.pnlIdentifyInstrumentInfo = New System.Windows.Forms.Panel()
        Me.lblIdentifyNoData = New System.Windows.Forms.Label()
        Me.lblIdentifyClickNext = New System.Windows.Forms.Label()
        Me.lblIdentifyDataRecords = New System.Windows.Forms.Label()
        Me.lblIdentifyDataRecordsHeader = New System.Windows.Forms.Label()
        Me.lblIdentifySerialNumber = New System.Windows.Forms.Label()
        Me.lblIdentifySerialNumberHeader = New System.Windows.Forms.Label()
        Me.lblIdentifyInstrumentName = New System.Windows.Forms.Label()
        Me.lblIdentifyInstrumentHeader = New System.Windows.Forms.Label()
        Me.picIdentifyInstrument = New System.Windows.Forms.PictureBox()
        Me.lblIdentifyFileInfoHeader = New System.Windows.Forms.Label()
        Me.hdrIdentify = New Bribelio.WinForms.WizardHeader()
        Me.pgSelectFile = New Bribelio.WinForms.WizardPage()
        Me.lblSelectFileBrowse = New System.Windows.Forms.Label()
        Me.picSelectFile = New System.Windows.Forms.PictureBox()
        Me.btnSelectFile = New System.Windows.Forms.Button()
        Me.lblSelectFileInfo = New System.Windows.Forms.Label()
        Me.txtDataFile = New System.Windows.Forms.TextBox()
        Me.hdrSelectFile = New Bribelio.WinForms.WizardHeader()
        Me.dlgFileOpen = New System.Windows.Forms.OpenFileDialog()
        Me.timService = New System.Windows.Forms.Timer(Me.components)
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.wizMain.SuspendLayout()
        Me.pgWelcome.SuspendLayout()
        Me.pgDeleteFile.SuspendLayout()
        Me.pgImport.SuspendLayout()
        Me.pgIdentify.SuspendLayout()
        Me.pnlIdentifyVersionError.SuspendLayout()
        Me.pnlIdentifyFileFormatError.SuspendLayout()
        Me.pnlIdentifyInstrumentInfo.SuspendLayout()
        CType(Me.picIdentifyInstrument, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgSelectFile.SuspendLayout()
        CType(Me.picSelectFile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'wizMain
        '
        Me.wizMain.Controls.Add(Me.pgImport)
        Me.wizMain.Controls.Add(Me.pgIdentify)
        Me.wizMain.Controls.Add(Me.pgSelectFile)
        Me.wizMain.Controls.Add(Me.pgWelcome)
        Me.wizMain.Controls.Add(Me.pgDeleteFile)
        Me.wizMain.CurrentPage = Me.pgImport
        Me.wizMain.CurrentPageIndex = 3
        resources.ApplyResources(Me.wizMain, "wizMain")
        Me.wizMain.Name = "wizMain"
        Me.wizMain.Pages.AddRange(New Bribelio.WinForms.WizardPage() {Me.pgWelcome, Me.pgSelectFile, Me.pgIdentify, Me.pgImport, Me.pgDeleteFile})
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
        Me.pgWelcomeInfo.PageText = resources.GetString("pgWelcomeInfo.PageText")
        Me.pgWelcomeInfo.PageTitle = "Welcome"
        '
        'pgDeleteFile
        '
        Me.pgDeleteFile.Controls.Add(Me.lblKeepFile)
        Me.pgDeleteFile.Controls.Add(Me.radKeepFile)
        Me.pgDeleteFile.Controls.Add(Me.lblDeleteFile)
        Me.pgDeleteFile.Controls.Add(Me.radDeleteFile)
        Me.pgDeleteFile.Controls.Add(Me.hdrDeleteFile)
        Me.pgDeleteFile.Name = "pgDeleteFile"
        resources.ApplyResources(Me.pgDeleteFile, "pgDeleteFile")
        '
        'lblKeepFile
        '
        resources.ApplyResources(Me.lblKeepFile, "lblKeepFile")
        Me.lblKeepFile.Name = "lblKeepFile"
        '
        'radKeepFile
        '
        resources.ApplyResources(Me.radKeepFile, "radKeepFile")
        Me.radKeepFile.Name = "radKeepFile"
        Me.radKeepFile.UseVisualStyleBackColor = True
        '
        'lblDeleteFile
        '
        resources.ApplyResources(Me.lblDeleteFile, "lblDeleteFile")
        Me.lblDeleteFile.Name = "lblDeleteFile"
        '
        'radDeleteFile
        '
        resources.ApplyResources(Me.radDeleteFile, "radDeleteFile")
        Me.radDeleteFile.Checked = True
        Me.radDeleteFile.Name = "radDeleteFile"
        Me.radDeleteFile.TabStop = True
        Me.radDeleteFile.UseVisualStyleBackColor = True
        '
        'hdrDeleteFile
        '
        Me.hdrDeleteFile.BackColor = System.Drawing.SystemColors.Window
        Me.hdrDeleteFile.CausesValidation = False
        Me.hdrDeleteFile.Description = "Now that you have finished importing data, what would you like to do next with th"& _
    "e data file?"
        resources.ApplyResources(Me.hdrDeleteFile, "hdrDeleteFile")
        Me.hdrDeleteFile.Image = Global.DortaTra.Client.Images.WizardIconImport_49x49
        Me.hdrDeleteFile.Name = "hdrDeleteFile"
        Me.hdrDeleteFile.Title = "Step 4 :  Final Options"
        '
        'pgImport
        '
        Me.pgImport.Controls.Add(Me.lblImportFinishedWithErrors)
        Me.pgImport.Controls.Add(Me.lblImportNoData)
        Me.pgImport.Controls.Add(Me.lblImportFinished)
        Me.pgImport.Controls.Add(Me.lblImportCorruptionError)
        Me.pgImport.Controls.Add(Me.lblImportFinishedWithAllRecords)
        Me.pgImport.Controls.Add(Me.lblImportCorruptedRecordCount)
        Me.pgImport.Controls.Add(Me.lblImportRecordCount)
        Me.pgImport.Controls.Add(Me.lblImportPercent)
        Me.pgImport.Controls.Add(Me.pbarImport)
        Me.pgImport.Controls.Add(Me.hdrImport)
        Me.pgImport.Name = "pgImport"
        resources.ApplyResources(Me.pgImport, "pgImport")
        '
        'lblImportFinishedWithErrors
        '
        resources.ApplyResources(Me.lblImportFinishedWithErrors, "lblImportFinishedWithErrors")
        Me.lblImportFinishedWithErrors.ForeColor = System.Drawing.Color.Red
        Me.lblImportFinishedWithErrors.Name = "lblImportFinishedWithErrors"
        '
        'lblImportNoData
        '
        resources.ApplyResources(Me.lblImportNoData, "lblImportNoData")
        Me.lblImportNoData.Name = "lblImportNoData"
        '
        'lblImportFinished
        '
        resources.ApplyResources(Me.lblImportFinished, "lblImportFinished")
        Me.lblImportFinished.Name = "lblImportFinished"
        '
        'lblImportCorruptionError
        '
        resources.ApplyResources(Me.lblImportCorruptionError, "lblImportCorruptionError")
        Me.lblImportCorruptionError.ForeColor = System.Drawing.Color.Red
        Me.lblImportCorruptionError.Name = "lblImportCorruptionError"
        '
        'lblImportFinishedWithAllRecords
        '
        resources.ApplyResources(Me.lblImportFinishedWithAllRecords, "lblImportFinishedWithAllRecords")
        Me.lblImportFinishedWithAllRecords.Name = "lblImportFinishedWithAllRecords"
        '
        'lblImportCorruptedRecordCount
        '
        resources.ApplyResources(Me.lblImportCorruptedRecordCount, "lblImportCorruptedRecordCount")
        Me.lblImportCorruptedRecordCount.ForeColor = System.Drawing.Color.Red
        Me.lblImportCorruptedRecordCount.Name = "lblImportCorruptedRecordCount"
        '
        'lblImportRecordCount
        '
        resources.ApplyResources(Me.lblImportRecordCount, "lblImportRecordCount")
        Me.lblImportRecordCount.Name = "lblImportRecordCount"
        '
        'lblImportPercent
        '
        resources.ApplyResources(Me.lblImportPercent, "lblImportPercent")
        Me.lblImportPercent.Name = "lblImportPercent"
        '
        'pbarImport
        '
        resources.ApplyResources(Me.pbarImport, "pbarImport")
        Me.pbarImport.Name = "pbarImport"
        Me.pbarImport.Step = 1
        '
        'hdrImport
        '
        Me.hdrImport.BackColor = System.Drawing.SystemColors.Window
        Me.hdrImport.CausesValidation = False
        Me.hdrImport.Description = "Imports data from the selected file into this application's database."
        resources.ApplyResources(Me.hdrImport, "hdrImport")
        Me.hdrImport.Image = Global.DortaTra.Client.Images.WizardIconImport_49x49
        Me.hdrImport.Name = "hdrImport"
        Me.hdrImport.Title = "Step 3 :  Import Data"
        '
        'pgIdentify
        '
        Me.pgIdentify.Controls.Add(Me.pnlIdentifyVersionError)
        Me.pgIdentify.Controls.Add(Me.pnlIdentifyFileFormatError)
        Me.pgIdentify.Controls.Add(Me.pnlIdentifyInstrumentInfo)
        Me.pgIdentify.Controls.Add(Me.hdrIdentify)
        Me.pgIdentify.Name = "pgIdentify"
        resources.ApplyResources(Me.pgIdentify, "pgIdentify")
        '
        'pnlIdentifyVersionError
        '
        Me.pnlIdentifyVersionError.Controls.Add(Me.lblIdentifyVersionError)
        resources.ApplyResources(Me.pnlIdentifyVersionError, "pnlIdentifyVersionError")
        Me.pnlIdentifyVersionError.Name = "pnlIdentifyVersionError"
        '
        'lblIdentifyVersionError
        '
        resources.ApplyResources(Me.lblIdentifyVersionError, "lblIdentifyVersionError")
        Me.lblIdentifyVersionError.Name = "lblIdentifyVersionError"
        '
        'pnlIdentifyFileFormatError
        '
        Me.pnlIdentifyFileFormatError.Controls.Add(Me.lblIdentifyFileFormatError)
        resources.ApplyResources(Me.pnlIdentifyFileFormatError, "pnlIdentifyFileFormatError")
        Me.pnlIdentifyFileFormatError.Name = "pnlIdentifyFileFormatError"
        '
        'lblIdentifyFileFormatError
        '
        resources.ApplyResources(Me.lblIdentifyFileFormatError, "lblIdentifyFileFormatError")
        Me.lblIdentifyFileFormatError.Name = "lblIdentifyFileFormatError"
        '
        'pnlIdentifyInstrumentInfo
        '
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.lblIdentifyNoData)
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.lblIdentifyClickNext)
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.lblIdentifyDataRecords)
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.lblIdentifyDataRecordsHeader)
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.lblIdentifySerialNumber)
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.lblIdentifySerialNumberHeader)
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.lblIdentifyInstrumentName)
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.lblIdentifyInstrumentHeader)
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.picIdentifyInstrument)
        Me.pnlIdentifyInstrumentInfo.Controls.Add(Me.lblIdentifyFileInfoHeader)
        resources.ApplyResources(Me.pnlIdentifyInstrumentInfo, "pnlIdentifyInstrumentInfo")
        Me.pnlIdentifyInstrumentInfo.Name = "pnlIdentifyInstrumentInfo"
        '
        'lblIdentifyNoData
        '
        resources.ApplyResources(Me.lblIdentifyNoData, "lblIdentifyNoData")
        Me.lblIdentifyNoData.Name = "lblIdentifyNoData"
        '
        'lblIdentifyClickNext
        '
        resources.ApplyResources(Me.lblIdentifyClickNext, "lblIdentifyClickNext")
        Me.lblIdentifyClickNext.Name = "lblIdentifyClickNext"
        '
        'lblIdentifyDataRecords
        '
        resources.ApplyResources(Me.lblIdentifyDataRecords, "lblIdentifyDataRecords")
        Me.lblIdentifyDataRecords.Name = "lblIdentifyDataRecords"
        '
        'lblIdentifyDataRecordsHeader
        '
        resources.ApplyResources(Me.lblIdentifyDataRecordsHeader, "lblIdentifyDataRecordsHeader")
        Me.lblIdentifyDataRecordsHeader.Name = "lblIdentifyDataRecordsHeader"
        '
        'lblIdentifySerialNumber
        '
        resources.ApplyResources(Me.lblIdentifySerialNumber, "lblIdentifySerialNumber")
        Me.lblIdentifySerialNumber.Name = "lblIdentifySerialNumber"
        '
        'lblIdentifySerialNumberHeader
        '
        resources.ApplyResources(Me.lblIdentifySerialNumberHeader, "lblIdentifySerialNumberHeader")
        Me.lblIdentifySerialNumberHeader.Name = "lblIdentifySerialNumberHeader"
        '
        'lblIdentifyInstrumentName
        '
        resources.ApplyResources(Me.lblIdentifyInstrumentName, "lblIdentifyInstrumentName")
        Me.lblIdentifyInstrumentName.Name = "lblIdentifyInstrumentName"
        '
        'lblIdentifyInstrumentHeader
        '
        resources.ApplyResources(Me.lblIdentifyInstrumentHeader, "lblIdentifyInstrumentHeader")
        Me.lblIdentifyInstrumentHeader.Name = "lblIdentifyInstrumentHeader"
        '
        'picIdentifyInstrument
        '
        Me.picIdentifyInstrument.BackColor = System.Drawing.Color.White
        Me.picIdentifyInstrument.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.picIdentifyInstrument, "picIdentifyInstrument")
        Me.picIdentifyInstrument.Name = "picIdentifyInstrument"
        Me.picIdentifyInstrument.TabStop = False
        '
        'lblIdentifyFileInfoHeader
        '
        resources.ApplyResources(Me.lblIdentifyFileInfoHeader, "lblIdentifyFileInfoHeader")
        Me.lblIdentifyFileInfoHeader.Name = "lblIdentifyFileInfoHeader"
        '
        'hdrIdentify
        '
        Me.hdrIdentify.BackColor = System.Drawing.SystemColors.Window
        Me.hdrIdentify.CausesValidation = False
        Me.hdrIdentify.Description = "Checks if the file is of the correct format and identifies the instrument that th"& _
    "e file belongs to."
        resources.ApplyResources(Me.hdrIdentify, "hdrIdentify")
        Me.hdrIdentify.Image = Global.DortaTra.Client.Images.WizardIconImport_49x49
        Me.hdrIdentify.Name = "hdrIdentify"
        Me.hdrIdentify.Title = "Step 2 :  Identify File Information"
        '
        'pgSelectFile
        '
        Me.pgSelectFile.Controls.Add(Me.lblSelectFileBrowse)
        Me.pgSelectFile.Controls.Add(Me.picSelectFile)
        Me.pgSelectFile.Controls.Add(Me.btnSelectFile)
        Me.pgSelectFile.Controls.Add(Me.lblSelectFileInfo)
        Me.pgSelectFile.Controls.Add(Me.txtDataFile)
        Me.pgSelectFile.Controls.Add(Me.hdrSelectFile)
        Me.pgSelectFile.Name = "pgSelectFile"
        resources.ApplyResources(Me.pgSelectFile, "pgSelectFile")
        '
        'lblSelectFileBrowse
        '
        resources.ApplyResources(Me.lblSelectFileBrowse, "lblSelectFileBrowse")
        Me.lblSelectFileBrowse.Name = "lblSelectFileBrowse"
        '
        'picSelectFile
        '
        Me.picSelectFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picSelectFile.Image = Global.DortaTra.Client.Images.LorledorFlashDrive_100x75
        resources.ApplyResources(Me.picSelectFile, "picSelectFile")
        Me.picSelectFile.Name = "picSelectFile"
        Me.picSelectFile.TabStop = False
        '
        'btnSelectFile
        '
        resources.ApplyResources(Me.btnSelectFile, "btnSelectFile")
        Me.btnSelectFile.Name = "btnSelectFile"
        Me.btnSelectFile.UseVisualStyleBackColor = True
        '
        'lblSelectFileInfo
        '
        resources.ApplyResources(Me.lblSelectFileInfo, "lblSelectFileInfo")
        Me.lblSelectFileInfo.Name = "lblSelectFileInfo"
        '
        'txtDataFile
        '
        resources.ApplyResources(Me.txtDataFile, "txtDataFile")
        Me.txtDataFile.Name = "txtDataFile"
        Me.txtDataFile.ReadOnly = True
        '
        'hdrSelectFile
        '
        Me.hdrSelectFile.BackColor = System.Drawing.SystemColors.Window
        Me.hdrSelectFile.CausesValidation = False
        Me.hdrSelectFile.Description = "Select the data file that you want to import into this application's database."
        resources.ApplyResources(Me.hdrSelectFile, "hdrSelectFile")
        Me.hdrSelectFile.Image = Global.DortaTra.Client.Images.WizardIconImport_49x49
        Me.hdrSelectFile.Name = "hdrSelectFile"
        Me.hdrSelectFile.Title = "Step 1 :  Select Data File"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormDataImportWizard
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.wizMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDataImportWizard"
        Me.ShowInTaskbar = False
        Me.wizMain.ResumeLayout(False)
        Me.pgWelcome.ResumeLayout(False)
        Me.pgDeleteFile.ResumeLayout(False)
        Me.pgDeleteFile.PerformLayout()
        Me.pgImport.ResumeLayout(False)
        Me.pgImport.PerformLayout()
        Me.pgIdentify.ResumeLayout(False)
        Me.pnlIdentifyVersionError.ResumeLayout(False)
        Me.pnlIdentifyFileFormatError.ResumeLayout(False)
        Me.pnlIdentifyInstrumentInfo.ResumeLayout(False)
        Me.pnlIdentifyInstrumentInfo.PerformLayout()
        CType(Me.picIdentifyInstrument, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgSelectFile.ResumeLayout(False)
        Me.pgSelectFile.PerformLayout()
        CType(Me.picSelectFile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents wizMain As Bribelio.WinForms.Wizard
    Friend WithEvents pgSelectFile As Bribelio.WinForms.WizardPage
    Friend WithEvents pgImport As Bribelio.WinForms.WizardPage
    Friend WithEvents pgIdentify As Bribelio.WinForms.WizardPage
    Friend WithEvents pgDeleteFile As Bribelio.WinForms.WizardPage
    Friend WithEvents hdrSelectFile As Bribelio.WinForms.WizardHeader
    Friend WithEvents txtDataFile As System.Windows.Forms.TextBox
    Friend WithEvents hdrIdentify As Bribelio.WinForms.WizardHeader
    Friend WithEvents hdrImport As Bribelio.WinForms.WizardHeader
    Friend WithEvents hdrDeleteFile As Bribelio.WinForms.WizardHeader
    Friend WithEvents pnlIdentifyInstrumentInfo As System.Windows.Forms.Panel
    Friend WithEvents lblIdentifyFileInfoHeader As System.Windows.Forms.Label
    Friend WithEvents picIdentifyInstrument As System.Windows.Forms.PictureBox
    Friend WithEvents lblIdentifyInstrumentHeader As System.Windows.Forms.Label
    Friend WithEvents lblIdentifyInstrumentName As System.Windows.Forms.Label
    Friend WithEvents lblIdentifySerialNumberHeader As System.Windows.Forms.Label
    Friend WithEvents lblIdentifySerialNumber As System.Windows.Forms.Label
    Friend WithEvents lblIdentifyDataRecords As System.Windows.Forms.Label
    Friend WithEvents lblIdentifyDataRecordsHeader As System.Windows.Forms.Label
    Friend WithEvents lblIdentifyClickNext As System.Windows.Forms.Label
    Friend WithEvents pnlIdentifyFileFormatError As System.Windows.Forms.Panel
    Friend WithEvents lblIdentifyFileFormatError As System.Windows.Forms.Label
    Friend WithEvents lblIdentifyNoData As System.Windows.Forms.Label
    Friend WithEvents radDeleteFile As System.Windows.Forms.RadioButton
    Friend WithEvents radKeepFile As System.Windows.Forms.RadioButton
    Friend WithEvents lblDeleteFile As System.Windows.Forms.Label
    Friend WithEvents lblKeepFile As System.Windows.Forms.Label
    Friend WithEvents pbarImport As System.Windows.Forms.ProgressBar
    Friend WithEvents lblImportPercent As System.Windows.Forms.Label
    Friend WithEvents lblImportRecordCount As System.Windows.Forms.Label
    Friend WithEvents lblImportCorruptedRecordCount As System.Windows.Forms.Label
    Friend WithEvents lblImportFinishedWithAllRecords As System.Windows.Forms.Label
    Friend WithEvents lblImportCorruptionError As System.Windows.Forms.Label
    Friend WithEvents lblImportFinished As System.Windows.Forms.Label
    Friend WithEvents lblImportNoData As System.Windows.Forms.Label
    Friend WithEvents lblSelectFileInfo As System.Windows.Forms.Label
    Friend WithEvents pnlIdentifyVersionError As Panel
    Friend WithEvents lblIdentifyVersionError As Label
    Friend WithEvents btnSelectFile As Button
    Friend WithEvents lblImportFinishedWithErrors As Label
    Friend WithEvents dlgFileOpen As OpenFileDialog
    Friend WithEvents timService As Timer
    Friend WithEvents pgWelcome As Bribelio.WinForms.WizardPage
    Friend WithEvents pgWelcomeInfo As Bribelio.WinForms.WizardInfoPanel
    Friend WithEvents picSelectFile As PictureBox
    Friend WithEvents lblSelectFileBrowse As Label
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
End Class
End Namespace
