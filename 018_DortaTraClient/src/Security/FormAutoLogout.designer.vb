Namespace Security
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormAutoLogout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents picIcon1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblCountDown As System.Windows.Forms.Label
    Friend WithEvents picIcon2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents timCountDown As System.Windows.Forms.Timer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAutoLogout))
        Me.picIcon1 = New System.Windows.Forms.PictureBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblCountDown = New System.Windows.Forms.Label()
        Me.picIcon2 = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.timCountDown = New System.Windows.Forms.Timer(Me.components)
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        CType(Me.picIcon1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picIcon2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picIcon1
        '
        resources.ApplyResources(Me.picIcon1, "picIcon1")
        Me.picIcon1.Name = "picIcon1"
        Me.picIcon1.TabStop = False
        '
        'lblInfo
        '
        resources.ApplyResources(Me.lblInfo, "lblInfo")
        Me.lblInfo.Name = "lblInfo"
        '
        'lblCountDown
        '
        resources.ApplyResources(Me.lblCountDown, "lblCountDown")
        Me.lblCountDown.Name = "lblCountDown"
        '
        'picIcon2
        '
        resources.ApplyResources(Me.picIcon2, "picIcon2")
        Me.picIcon2.Name = "picIcon2"
        Me.picIcon2.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'timCountDown
        '
        Me.timCountDown.Interval = 1000
        '
        'm_fontController
        '
        Me.m_fontController.FontSource = Bribelio.WinForms.FontSource.WinFormsDefault
        Me.m_fontController.Target = Me
        '
        'FormAutoLogout
        '
        Me.AcceptButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.picIcon2)
        Me.Controls.Add(Me.lblCountDown)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.picIcon1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAutoLogout"
        Me.ShowInTaskbar = False
        CType(Me.picIcon1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picIcon2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
