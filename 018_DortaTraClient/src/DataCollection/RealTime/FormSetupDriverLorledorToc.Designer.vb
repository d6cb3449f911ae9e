Namespace DataCollection.RealTime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverLorledorToc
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

    Friend WithEvents lblHoldTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents picHoldTime As PictureBox
    Friend WithEvents lblHoldTimeInfo As Label
    Friend WithEvents dtpHoldTime As DateTimePicker
    Friend WithEvents btnOK As Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents chkPortableEnable As CheckBox
    Friend WithEvents lblPortableHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblPortableInfo As Label
    Friend WithEvents btnCancel As Button


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverLorledorToc))
        Me.lblHoldTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.picHoldTime = New System.Windows.Forms.PictureBox()
        Me.lblHoldTimeInfo = New System.Windows.Forms.Label()
        Me.dtpHoldTime = New System.Windows.Forms.DateTimePicker()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.lblPortableHeader = New Bribelio.WinForms.DividerLabel()
        Me.chkPortableEnable = New System.Windows.Forms.CheckBox()
        Me.lblPortableInfo = New System.Windows.Forms.Label()
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        'chkPortableEnable
        '
        resources.ApplyResources(Me.chkPortableEnable, "chkPortableEnable")
        Me.chkPortableEnable.Name = "chkPortableEnable"
        Me.chkPortableEnable.UseVisualStyleBackColor = True
        '
        'lblPortableInfo
        '
        resources.ApplyResources(Me.lblPortableInfo, "lblPortableInfo")
        Me.lblPortableInfo.Name = "lblPortableInfo"
        '
        'FormSetupDriverLorledorToc
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.lblPortableInfo)
        Me.Controls.Add(Me.chkPortableEnable)
        Me.Controls.Add(Me.lblPortableHeader)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.dtpHoldTime)
        Me.Controls.Add(Me.lblHoldTimeInfo)
        Me.Controls.Add(Me.picHoldTime)
        Me.Controls.Add(Me.lblHoldTimeHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverLorledorToc"
        Me.ShowInTaskbar = False
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
