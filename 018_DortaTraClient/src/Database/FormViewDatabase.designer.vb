Namespace Database
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewDatabase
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewDatabase))
        Me.lblArchiveTitle = New Bribelio.WinForms.DividerLabel()
        Me.picArchiveClosed = New System.Windows.Forms.PictureBox()
        Me.picArchiveOpen = New System.Windows.Forms.PictureBox()
        Me.txtArchive = New System.Windows.Forms.TextBox()
        Me.btnArchiveOpen = New System.Windows.Forms.Button()
        Me.btnArchiveClose = New System.Windows.Forms.Button()
        Me.lblDatabaseTitle = New Bribelio.WinForms.DividerLabel()
        Me.picDatabase = New System.Windows.Forms.PictureBox()
        Me.lblDatabaseCurrent = New System.Windows.Forms.Label()
        Me.lblDatabaseCurrentText = New System.Windows.Forms.Label()
        Me.lblDatabaseRange = New System.Windows.Forms.Label()
        Me.lblDatabaseRangeText = New System.Windows.Forms.Label()
        Me.lblDatabaseSize = New System.Windows.Forms.Label()
        Me.lblDatabaseSizeText = New System.Windows.Forms.Label()
        Me.lblHardDiskTitle = New Bribelio.WinForms.DividerLabel()
        Me.btnDataArchive = New System.Windows.Forms.Button()
        Me.btnDataDelete = New System.Windows.Forms.Button()
        Me.picHardDisk = New System.Windows.Forms.PictureBox()
        Me.lblHardDiskDrive = New System.Windows.Forms.Label()
        Me.lblHardDiskDriveText = New System.Windows.Forms.Label()
        Me.lblHardDiskCapacity = New System.Windows.Forms.Label()
        Me.lblHardDiskCapacityText = New System.Windows.Forms.Label()
        Me.lblHardDiskSpace = New System.Windows.Forms.Label()
        Me.lblHardDiskSpaceText = New System.Windows.Forms.Label()
        Me.dlgFileOpen = New System.Windows.Forms.OpenFileDialog()
        Me.dlgFileSave = New System.Windows.Forms.SaveFileDialog()
        Me.btnDataCompact = New System.Windows.Forms.Button()
        Me.lblDatabaseTypeText = New System.Windows.Forms.Label()
        Me.lblDatabaseType = New System.Windows.Forms.Label()
        CType(Me.picArchiveClosed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picArchiveOpen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDatabase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHardDisk, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblArchiveTitle
        '
        resources.ApplyResources(Me.lblArchiveTitle, "lblArchiveTitle")
        Me.lblArchiveTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblArchiveTitle.Name = "lblArchiveTitle"
        '
        'picArchiveClosed
        '
        resources.ApplyResources(Me.picArchiveClosed, "picArchiveClosed")
        Me.picArchiveClosed.Name = "picArchiveClosed"
        Me.picArchiveClosed.TabStop = False
        '
        'picArchiveOpen
        '
        resources.ApplyResources(Me.picArchiveOpen, "picArchiveOpen")
        Me.picArchiveOpen.Name = "picArchiveOpen"
        Me.picArchiveOpen.TabStop = False
        '
        'txtArchive
        '
        resources.ApplyResources(Me.txtArchive, "txtArchive")
        Me.txtArchive.Name = "txtArchive"
        Me.txtArchive.ReadOnly = True
        '
        'btnArchiveOpen
        '
        resources.ApplyResources(Me.btnArchiveOpen, "btnArchiveOpen")
        Me.btnArchiveOpen.Name = "btnArchiveOpen"
        '
        'btnArchiveClose
        '
        resources.ApplyResources(Me.btnArchiveClose, "btnArchiveClose")
        Me.btnArchiveClose.Name = "btnArchiveClose"
        '
        'lblDatabaseTitle
        '
        resources.ApplyResources(Me.lblDatabaseTitle, "lblDatabaseTitle")
        Me.lblDatabaseTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseTitle.Name = "lblDatabaseTitle"
        '
        'picDatabase
        '
        resources.ApplyResources(Me.picDatabase, "picDatabase")
        Me.picDatabase.Name = "picDatabase"
        Me.picDatabase.TabStop = False
        '
        'lblDatabaseCurrent
        '
        Me.lblDatabaseCurrent.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblDatabaseCurrent, "lblDatabaseCurrent")
        Me.lblDatabaseCurrent.Name = "lblDatabaseCurrent"
        '
        'lblDatabaseCurrentText
        '
        resources.ApplyResources(Me.lblDatabaseCurrentText, "lblDatabaseCurrentText")
        Me.lblDatabaseCurrentText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseCurrentText.Name = "lblDatabaseCurrentText"
        '
        'lblDatabaseRange
        '
        Me.lblDatabaseRange.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblDatabaseRange, "lblDatabaseRange")
        Me.lblDatabaseRange.Name = "lblDatabaseRange"
        '
        'lblDatabaseRangeText
        '
        resources.ApplyResources(Me.lblDatabaseRangeText, "lblDatabaseRangeText")
        Me.lblDatabaseRangeText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseRangeText.Name = "lblDatabaseRangeText"
        '
        'lblDatabaseSize
        '
        Me.lblDatabaseSize.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblDatabaseSize, "lblDatabaseSize")
        Me.lblDatabaseSize.Name = "lblDatabaseSize"
        '
        'lblDatabaseSizeText
        '
        resources.ApplyResources(Me.lblDatabaseSizeText, "lblDatabaseSizeText")
        Me.lblDatabaseSizeText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseSizeText.Name = "lblDatabaseSizeText"
        '
        'lblHardDiskTitle
        '
        resources.ApplyResources(Me.lblHardDiskTitle, "lblHardDiskTitle")
        Me.lblHardDiskTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHardDiskTitle.Name = "lblHardDiskTitle"
        '
        'btnDataArchive
        '
        resources.ApplyResources(Me.btnDataArchive, "btnDataArchive")
        Me.btnDataArchive.Name = "btnDataArchive"
        '
        'btnDataDelete
        '
        resources.ApplyResources(Me.btnDataDelete, "btnDataDelete")
        Me.btnDataDelete.Name = "btnDataDelete"
        '
        'picHardDisk
        '
        resources.ApplyResources(Me.picHardDisk, "picHardDisk")
        Me.picHardDisk.Name = "picHardDisk"
        Me.picHardDisk.TabStop = False
        '
        'lblHardDiskDrive
        '
        Me.lblHardDiskDrive.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblHardDiskDrive, "lblHardDiskDrive")
        Me.lblHardDiskDrive.Name = "lblHardDiskDrive"
        '
        'lblHardDiskDriveText
        '
        resources.ApplyResources(Me.lblHardDiskDriveText, "lblHardDiskDriveText")
        Me.lblHardDiskDriveText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHardDiskDriveText.Name = "lblHardDiskDriveText"
        '
        'lblHardDiskCapacity
        '
        Me.lblHardDiskCapacity.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblHardDiskCapacity, "lblHardDiskCapacity")
        Me.lblHardDiskCapacity.Name = "lblHardDiskCapacity"
        '
        'lblHardDiskCapacityText
        '
        resources.ApplyResources(Me.lblHardDiskCapacityText, "lblHardDiskCapacityText")
        Me.lblHardDiskCapacityText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHardDiskCapacityText.Name = "lblHardDiskCapacityText"
        '
        'lblHardDiskSpace
        '
        Me.lblHardDiskSpace.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblHardDiskSpace, "lblHardDiskSpace")
        Me.lblHardDiskSpace.Name = "lblHardDiskSpace"
        '
        'lblHardDiskSpaceText
        '
        resources.ApplyResources(Me.lblHardDiskSpaceText, "lblHardDiskSpaceText")
        Me.lblHardDiskSpaceText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHardDiskSpaceText.Name = "lblHardDiskSpaceText"
        '
        'btnDataCompact
        '
        resources.ApplyResources(Me.btnDataCompact, "btnDataCompact")
        Me.btnDataCompact.Name = "btnDataCompact"
        Me.btnDataCompact.UseVisualStyleBackColor = True
        '
        'lblDatabaseTypeText
        '
        resources.ApplyResources(Me.lblDatabaseTypeText, "lblDatabaseTypeText")
        Me.lblDatabaseTypeText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseTypeText.Name = "lblDatabaseTypeText"
        '
        'lblDatabaseType
        '
        Me.lblDatabaseType.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblDatabaseType, "lblDatabaseType")
        Me.lblDatabaseType.Name = "lblDatabaseType"
        '
        'FormViewDatabase
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = False
        Me.Controls.Add(Me.lblDatabaseTypeText)
        Me.Controls.Add(Me.lblDatabaseType)
        Me.Controls.Add(Me.btnDataCompact)
        Me.Controls.Add(Me.lblHardDiskSpaceText)
        Me.Controls.Add(Me.lblHardDiskSpace)
        Me.Controls.Add(Me.lblHardDiskCapacityText)
        Me.Controls.Add(Me.lblHardDiskCapacity)
        Me.Controls.Add(Me.lblHardDiskDriveText)
        Me.Controls.Add(Me.lblHardDiskDrive)
        Me.Controls.Add(Me.picHardDisk)
        Me.Controls.Add(Me.btnDataDelete)
        Me.Controls.Add(Me.btnDataArchive)
        Me.Controls.Add(Me.lblHardDiskTitle)
        Me.Controls.Add(Me.lblDatabaseSizeText)
        Me.Controls.Add(Me.lblDatabaseSize)
        Me.Controls.Add(Me.lblDatabaseRangeText)
        Me.Controls.Add(Me.lblDatabaseRange)
        Me.Controls.Add(Me.lblDatabaseCurrentText)
        Me.Controls.Add(Me.lblDatabaseCurrent)
        Me.Controls.Add(Me.picDatabase)
        Me.Controls.Add(Me.lblDatabaseTitle)
        Me.Controls.Add(Me.btnArchiveClose)
        Me.Controls.Add(Me.btnArchiveOpen)
        Me.Controls.Add(Me.txtArchive)
        Me.Controls.Add(Me.picArchiveOpen)
        Me.Controls.Add(Me.picArchiveClosed)
        Me.Controls.Add(Me.lblArchiveTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewDatabase"
        Me.ShowInTaskbar = False
        CType(Me.picArchiveClosed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picArchiveOpen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDatabase, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHardDisk, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblArchiveTitle As Bribelio.WinForms.DividerLabel
    Friend WithEvents picArchiveClosed As System.Windows.Forms.PictureBox
    Friend WithEvents picArchiveOpen As System.Windows.Forms.PictureBox
    Friend WithEvents txtArchive As System.Windows.Forms.TextBox
    Friend WithEvents btnArchiveOpen As System.Windows.Forms.Button
    Friend WithEvents lblDatabaseTitle As Bribelio.WinForms.DividerLabel
    Friend WithEvents picDatabase As System.Windows.Forms.PictureBox
    Friend WithEvents lblDatabaseCurrent As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseCurrentText As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseRange As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseRangeText As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseSize As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseSizeText As System.Windows.Forms.Label
    Friend WithEvents lblHardDiskTitle As Bribelio.WinForms.DividerLabel
    Friend WithEvents btnDataArchive As System.Windows.Forms.Button
    Friend WithEvents btnDataDelete As System.Windows.Forms.Button
    Friend WithEvents picHardDisk As System.Windows.Forms.PictureBox
    Friend WithEvents lblHardDiskDrive As System.Windows.Forms.Label
    Friend WithEvents lblHardDiskDriveText As System.Windows.Forms.Label
    Friend WithEvents lblHardDiskCapacity As System.Windows.Forms.Label
    Friend WithEvents lblHardDiskCapacityText As System.Windows.Forms.Label
    Friend WithEvents lblHardDiskSpace As System.Windows.Forms.Label
    Friend WithEvents lblHardDiskSpaceText As System.Windows.Forms.Label
    Friend WithEvents dlgFileOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dlgFileSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnDataCompact As System.Windows.Forms.Button
    Friend WithEvents lblDatabaseTypeText As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseType As System.Windows.Forms.Label
    Friend WithEvents btnArchiveClose As Button
End Class
End Namespace
