Namespace DataCollection.Downloads
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSyncLocation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lblUnknownName As System.Windows.Forms.Label
    Friend WithEvents lblIssueInfo As System.Windows.Forms.Label
    Friend WithEvents lblSelect As System.Windows.Forms.Label
    Friend WithEvents radSync As System.Windows.Forms.RadioButton
    Friend WithEvents radSkip As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSyncLocation))
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.lblUnknownName = New System.Windows.Forms.Label()
        Me.lblIssueInfo = New System.Windows.Forms.Label()
        Me.lblSelect = New System.Windows.Forms.Label()
        Me.radSync = New System.Windows.Forms.RadioButton()
        Me.radSkip = New System.Windows.Forms.RadioButton()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.timHeartBeat = New System.Timers.Timer()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        CType(Me.timHeartBeat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblWarning
        '
        resources.ApplyResources(Me.lblWarning, "lblWarning")
        Me.lblWarning.Name = "lblWarning"
        '
        'lblUnknownName
        '
        Me.lblUnknownName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblUnknownName, "lblUnknownName")
        Me.lblUnknownName.Name = "lblUnknownName"
        '
        'lblIssueInfo
        '
        resources.ApplyResources(Me.lblIssueInfo, "lblIssueInfo")
        Me.lblIssueInfo.Name = "lblIssueInfo"
        '
        'lblSelect
        '
        resources.ApplyResources(Me.lblSelect, "lblSelect")
        Me.lblSelect.Name = "lblSelect"
        '
        'radSync
        '
        resources.ApplyResources(Me.radSync, "radSync")
        Me.radSync.Name = "radSync"
        '
        'radSkip
        '
        resources.ApplyResources(Me.radSkip, "radSkip")
        Me.radSkip.Name = "radSkip"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        '
        'timHeartBeat
        '
        Me.timHeartBeat.Interval = 30000.0R
        Me.timHeartBeat.SynchronizingObject = Me
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSyncLocation
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnOK
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.radSkip)
        Me.Controls.Add(Me.radSync)
        Me.Controls.Add(Me.lblSelect)
        Me.Controls.Add(Me.lblIssueInfo)
        Me.Controls.Add(Me.lblUnknownName)
        Me.Controls.Add(Me.lblWarning)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSyncLocation"
        Me.ShowInTaskbar = False
        CType(Me.timHeartBeat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents timHeartBeat As System.Timers.Timer
End Class
End Namespace
