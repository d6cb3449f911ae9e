Imports Bribelio.WinForms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupSystemWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupSystemWizard))
        Me.wizMain = New Wizard()
        Me.pgWelcome = New WizardPage()
        Me.lblWelcomeInfo = New System.Windows.Forms.Label()
        Me.lblWelcome = New System.Windows.Forms.Label()
        Me.pgFinished = New WizardPage()
        Me.lblFinishedInfo = New System.Windows.Forms.Label()
        Me.hdrFinished = New WizardHeader()
        Me.pgLogonOptions = New WizardPage()
        Me.lblRunOnStartupInfo = New System.Windows.Forms.Label()
        Me.chkRunOnStartup = New System.Windows.Forms.CheckBox()
        Me.hdrLogonOptions = New WizardHeader()
        Me.pgDatabaseOptions = New WizardPage()
        Me.btnImportDatabase = New System.Windows.Forms.Button()
        Me.txtImportDatabaseFile = New System.Windows.Forms.TextBox()
        Me.lblImportDatabaseInfo = New System.Windows.Forms.Label()
        Me.lblCreateEmptyDatabaseInfo = New System.Windows.Forms.Label()
        Me.radImportDatabase = New System.Windows.Forms.RadioButton()
        Me.radCreateEmptyDatabase = New System.Windows.Forms.RadioButton()
        Me.hdrDatabaseOptions = New WizardHeader()
        Me.backgroundWelcomeExtender = New BackgroundExtender(Me.components)
        Me.dlgFileOpen = New System.Windows.Forms.OpenFileDialog()
        Me.m_fontController = New FontController(Me.components)
        Me.wizMain.SuspendLayout()
        Me.pgWelcome.SuspendLayout()
        Me.pgFinished.SuspendLayout()
        Me.pgLogonOptions.SuspendLayout()
        Me.pgDatabaseOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'wizMain
        '
        Me.wizMain.Controls.Add(Me.pgWelcome)
        Me.wizMain.Controls.Add(Me.pgDatabaseOptions)
        Me.wizMain.Controls.Add(Me.pgLogonOptions)
        Me.wizMain.Controls.Add(Me.pgFinished)
        Me.wizMain.CurrentPage = Me.pgWelcome
        Me.wizMain.CurrentPageIndex = 0
        resources.ApplyResources(Me.wizMain, "wizMain")
        Me.wizMain.Name = "wizMain"
        Me.wizMain.Pages.AddRange(New WizardPage() {Me.pgWelcome, Me.pgDatabaseOptions, Me.pgLogonOptions, Me.pgFinished})
        '
        'pgWelcome
        '
        Me.pgWelcome.BackColor = System.Drawing.Color.Transparent
        Me.pgWelcome.Controls.Add(Me.lblWelcomeInfo)
        Me.pgWelcome.Controls.Add(Me.lblWelcome)
        Me.pgWelcome.Name = "pgWelcome"
        resources.ApplyResources(Me.pgWelcome, "pgWelcome")
        '
        'lblWelcomeInfo
        '
        resources.ApplyResources(Me.lblWelcomeInfo, "lblWelcomeInfo")
        Me.lblWelcomeInfo.Name = "lblWelcomeInfo"
        '
        'lblWelcome
        '
        resources.ApplyResources(Me.lblWelcome, "lblWelcome")
        Me.lblWelcome.Name = "lblWelcome"
        '
        'pgFinished
        '
        Me.pgFinished.Controls.Add(Me.lblFinishedInfo)
        Me.pgFinished.Controls.Add(Me.hdrFinished)
        Me.pgFinished.Name = "pgFinished"
        resources.ApplyResources(Me.pgFinished, "pgFinished")
        '
        'lblFinishedInfo
        '
        resources.ApplyResources(Me.lblFinishedInfo, "lblFinishedInfo")
        Me.lblFinishedInfo.Name = "lblFinishedInfo"
        '
        'hdrFinished
        '
        Me.hdrFinished.BackColor = System.Drawing.SystemColors.Window
        Me.hdrFinished.CausesValidation = False
        Me.hdrFinished.Description = "Set up is complete!"
        resources.ApplyResources(Me.hdrFinished, "hdrFinished")
        Me.hdrFinished.Image = Images.Blank_32x32
        Me.hdrFinished.Name = "hdrFinished"
        Me.hdrFinished.Title = "Finished"
        '
        'pgLogonOptions
        '
        Me.pgLogonOptions.Controls.Add(Me.lblRunOnStartupInfo)
        Me.pgLogonOptions.Controls.Add(Me.chkRunOnStartup)
        Me.pgLogonOptions.Controls.Add(Me.hdrLogonOptions)
        Me.pgLogonOptions.Name = "pgLogonOptions"
        resources.ApplyResources(Me.pgLogonOptions, "pgLogonOptions")
        '
        'lblRunOnStartupInfo
        '
        resources.ApplyResources(Me.lblRunOnStartupInfo, "lblRunOnStartupInfo")
        Me.lblRunOnStartupInfo.Name = "lblRunOnStartupInfo"
        '
        'chkRunOnStartup
        '
        resources.ApplyResources(Me.chkRunOnStartup, "chkRunOnStartup")
        Me.chkRunOnStartup.Name = "chkRunOnStartup"
        Me.chkRunOnStartup.UseVisualStyleBackColor = True
        '
        'hdrLogonOptions
        '
        Me.hdrLogonOptions.BackColor = System.Drawing.SystemColors.Window
        Me.hdrLogonOptions.CausesValidation = False
        Me.hdrLogonOptions.Description = "Set up Windows Log On options."
        resources.ApplyResources(Me.hdrLogonOptions, "hdrLogonOptions")
        Me.hdrLogonOptions.Image = Images.Logon_32x32
        Me.hdrLogonOptions.Name = "hdrLogonOptions"
        Me.hdrLogonOptions.Title = "Step 2"
        '
        'pgDatabaseOptions
        '
        Me.pgDatabaseOptions.Controls.Add(Me.btnImportDatabase)
        Me.pgDatabaseOptions.Controls.Add(Me.txtImportDatabaseFile)
        Me.pgDatabaseOptions.Controls.Add(Me.lblImportDatabaseInfo)
        Me.pgDatabaseOptions.Controls.Add(Me.lblCreateEmptyDatabaseInfo)
        Me.pgDatabaseOptions.Controls.Add(Me.radImportDatabase)
        Me.pgDatabaseOptions.Controls.Add(Me.radCreateEmptyDatabase)
        Me.pgDatabaseOptions.Controls.Add(Me.hdrDatabaseOptions)
        Me.pgDatabaseOptions.Name = "pgDatabaseOptions"
        resources.ApplyResources(Me.pgDatabaseOptions, "pgDatabaseOptions")
        '
        'btnImportDatabase
        '
        resources.ApplyResources(Me.btnImportDatabase, "btnImportDatabase")
        Me.btnImportDatabase.Name = "btnImportDatabase"
        Me.btnImportDatabase.UseVisualStyleBackColor = True
        '
        'txtImportDatabaseFile
        '
        resources.ApplyResources(Me.txtImportDatabaseFile, "txtImportDatabaseFile")
        Me.txtImportDatabaseFile.Name = "txtImportDatabaseFile"
        '
        'lblImportDatabaseInfo
        '
        resources.ApplyResources(Me.lblImportDatabaseInfo, "lblImportDatabaseInfo")
        Me.lblImportDatabaseInfo.Name = "lblImportDatabaseInfo"
        '
        'lblCreateEmptyDatabaseInfo
        '
        resources.ApplyResources(Me.lblCreateEmptyDatabaseInfo, "lblCreateEmptyDatabaseInfo")
        Me.lblCreateEmptyDatabaseInfo.Name = "lblCreateEmptyDatabaseInfo"
        '
        'radImportDatabase
        '
        resources.ApplyResources(Me.radImportDatabase, "radImportDatabase")
        Me.radImportDatabase.Name = "radImportDatabase"
        Me.radImportDatabase.UseVisualStyleBackColor = True
        '
        'radCreateEmptyDatabase
        '
        resources.ApplyResources(Me.radCreateEmptyDatabase, "radCreateEmptyDatabase")
        Me.radCreateEmptyDatabase.Checked = True
        Me.radCreateEmptyDatabase.Name = "radCreateEmptyDatabase"
        Me.radCreateEmptyDatabase.TabStop = True
        Me.radCreateEmptyDatabase.UseVisualStyleBackColor = True
        '
        'hdrDatabaseOptions
        '
        Me.hdrDatabaseOptions.BackColor = System.Drawing.SystemColors.Window
        Me.hdrDatabaseOptions.CausesValidation = False
        Me.hdrDatabaseOptions.Description = "Select a database option."
        resources.ApplyResources(Me.hdrDatabaseOptions, "hdrDatabaseOptions")
        Me.hdrDatabaseOptions.Image = Images.ViewDatabase_32x32
        Me.hdrDatabaseOptions.Name = "hdrDatabaseOptions"
        Me.hdrDatabaseOptions.Title = "Step 1"
        '
        'backgroundWelcomeExtender
        '
        Me.backgroundWelcomeExtender.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.backgroundWelcomeExtender.BorderStyle = Bribelio.WinForms.PanelBorderStyle.None
        Me.backgroundWelcomeExtender.ControlToExtend = Me.pgWelcome
        Me.backgroundWelcomeExtender.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.backgroundWelcomeExtender.Theme = Bribelio.WinForms.PanelThemeStyle.Custom
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupSystemWizard
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.wizMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "FormSetupSystemWizard"
        Me.wizMain.ResumeLayout(False)
        Me.pgWelcome.ResumeLayout(False)
        Me.pgWelcome.PerformLayout()
        Me.pgFinished.ResumeLayout(False)
        Me.pgLogonOptions.ResumeLayout(False)
        Me.pgLogonOptions.PerformLayout()
        Me.pgDatabaseOptions.ResumeLayout(False)
        Me.pgDatabaseOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents wizMain As Wizard
    Friend WithEvents pgWelcome As WizardPage
    Friend WithEvents pgDatabaseOptions As WizardPage
    Friend WithEvents pgLogonOptions As WizardPage
    Friend WithEvents pgFinished As WizardPage
    Friend WithEvents hdrDatabaseOptions As WizardHeader
    Friend WithEvents radImportDatabase As RadioButton
    Friend WithEvents radCreateEmptyDatabase As RadioButton
    Friend WithEvents lblImportDatabaseInfo As Label
    Friend WithEvents lblCreateEmptyDatabaseInfo As Label
    Friend WithEvents hdrLogonOptions As WizardHeader
    Friend WithEvents backgroundWelcomeExtender As BackgroundExtender
    Friend WithEvents lblWelcomeInfo As Label
    Friend WithEvents lblWelcome As Label
    Friend WithEvents btnImportDatabase As Button
    Friend WithEvents txtImportDatabaseFile As TextBox
    Friend WithEvents hdrFinished As WizardHeader
    Friend WithEvents lblFinishedInfo As Label
    Friend WithEvents chkRunOnStartup As CheckBox
    Friend WithEvents dlgFileOpen As OpenFileDialog
    Friend WithEvents lblRunOnStartupInfo As Label
    Friend WithEvents m_fontController As FontController
End Class
