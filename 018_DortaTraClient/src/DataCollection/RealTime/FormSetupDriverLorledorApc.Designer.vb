Namespace DataCollection.RealTime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverLorledorApc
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

    Friend WithEvents lblSampleTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents picSampleTime As PictureBox
    Friend WithEvents lblSampleTimeInfo As Label
    Friend WithEvents dtpSampleTime As DateTimePicker
    Friend WithEvents lblHoldTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents picHoldTime As PictureBox
    Friend WithEvents lblHoldTimeInfo As Label
    Friend WithEvents dtpHoldTime As DateTimePicker
    Friend WithEvents btnOK As Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents chkPortableEnableAPC As CheckBox
    Friend WithEvents lblPortableHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblPortableInfo As Label
    Friend WithEvents chkOneSecDataUpdate As CheckBox
    Friend WithEvents lblOneSecDataUpdateHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents btnCancel As Button


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverLorledorApc))
        Me.lblSampleTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.picSampleTime = New System.Windows.Forms.PictureBox()
        Me.lblSampleTimeInfo = New System.Windows.Forms.Label()
        Me.dtpSampleTime = New System.Windows.Forms.DateTimePicker()
        Me.lblHoldTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.picHoldTime = New System.Windows.Forms.PictureBox()
        Me.lblHoldTimeInfo = New System.Windows.Forms.Label()
        Me.dtpHoldTime = New System.Windows.Forms.DateTimePicker()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.lblPortableHeader = New Bribelio.WinForms.DividerLabel()
        Me.chkPortableEnableAPC = New System.Windows.Forms.CheckBox()
        Me.lblPortableInfo = New System.Windows.Forms.Label()
        Me.lblOneSecDataUpdateHeader = New Bribelio.WinForms.DividerLabel()
        Me.chkOneSecDataUpdate = New System.Windows.Forms.CheckBox()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSampleTimeHeader
        '
        resources.ApplyResources(Me.lblSampleTimeHeader, "lblSampleTimeHeader")
        Me.lblSampleTimeHeader.Name = "lblSampleTimeHeader"
        '
        'picSampleTime
        '
        resources.ApplyResources(Me.picSampleTime, "picSampleTime")
        Me.picSampleTime.Name = "picSampleTime"
        Me.picSampleTime.TabStop = False
        '
        'lblSampleTimeInfo
        '
        resources.ApplyResources(Me.lblSampleTimeInfo, "lblSampleTimeInfo")
        Me.lblSampleTimeInfo.Name = "lblSampleTimeInfo"
        '
        'dtpSampleTime
        '
        resources.ApplyResources(Me.dtpSampleTime, "dtpSampleTime")
        Me.dtpSampleTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpSampleTime.Name = "dtpSampleTime"
        Me.dtpSampleTime.ShowUpDown = True
        '
        'lblHoldTimeHeader
        '
        resources.ApplyResources(Me.lblHoldTimeHeader, "lblHoldTimeHeader")
        Me.lblHoldTimeHeader.Name = "lblHoldTimeHeader"
        '
        'picHoldTime
        '
        resources.ApplyResources(Me.picHoldTime, "picHoldTime")
        Me.picHoldTime.Name = "picHoldTime"
        Me.picHoldTime.TabStop = False
        '
        'lblHoldTimeInfo
        '
        resources.ApplyResources(Me.lblHoldTimeInfo, "lblHoldTimeInfo")
        Me.lblHoldTimeInfo.Name = "lblHoldTimeInfo"
        '
        'dtpHoldTime
        '
        resources.ApplyResources(Me.dtpHoldTime, "dtpHoldTime")
        Me.dtpHoldTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHoldTime.Name = "dtpHoldTime"
        Me.dtpHoldTime.ShowUpDown = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'lblPortableHeader
        '
        resources.ApplyResources(Me.lblPortableHeader, "lblPortableHeader")
        Me.lblPortableHeader.Name = "lblPortableHeader"
        '
        'chkPortableEnableAPC
        '
        resources.ApplyResources(Me.chkPortableEnableAPC, "chkPortableEnableAPC")
        Me.chkPortableEnableAPC.Name = "chkPortableEnableAPC"
        Me.chkPortableEnableAPC.UseVisualStyleBackColor = True
        '
        'lblPortableInfo
        '
        resources.ApplyResources(Me.lblPortableInfo, "lblPortableInfo")
        Me.lblPortableInfo.Name = "lblPortableInfo"
        '
        'lblOneSecDataUpdateHeader
        '
        resources.ApplyResources(Me.lblOneSecDataUpdateHeader, "lblOneSecDataUpdateHeader")
        Me.lblOneSecDataUpdateHeader.Name = "lblOneSecDataUpdateHeader"
        '
        'chkOneSecDataUpdate
        '
        resources.ApplyResources(Me.chkOneSecDataUpdate, "chkOneSecDataUpdate")
        Me.chkOneSecDataUpdate.Name = "chkOneSecDataUpdate"
        Me.chkOneSecDataUpdate.UseVisualStyleBackColor = True
        '
        'FormSetupDriverLorledorApc
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.chkOneSecDataUpdate)
        Me.Controls.Add(Me.lblOneSecDataUpdateHeader)
        Me.Controls.Add(Me.lblPortableInfo)
        Me.Controls.Add(Me.chkPortableEnableAPC)
        Me.Controls.Add(Me.lblPortableHeader)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.dtpHoldTime)
        Me.Controls.Add(Me.lblHoldTimeInfo)
        Me.Controls.Add(Me.picHoldTime)
        Me.Controls.Add(Me.lblHoldTimeHeader)
        Me.Controls.Add(Me.dtpSampleTime)
        Me.Controls.Add(Me.lblSampleTimeInfo)
        Me.Controls.Add(Me.picSampleTime)
        Me.Controls.Add(Me.lblSampleTimeHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverLorledorApc"
        Me.ShowInTaskbar = False
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
