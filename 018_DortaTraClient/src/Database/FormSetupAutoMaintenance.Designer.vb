Namespace Database
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupAutoMaintenance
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

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents radExpireEnable As System.Windows.Forms.RadioButton
    Friend WithEvents radExpireDisable As System.Windows.Forms.RadioButton
    Friend WithEvents lblExpireOlderThan As System.Windows.Forms.Label
    Friend WithEvents cmbExpireTime As System.Windows.Forms.ComboBox
    Friend WithEvents lblExpireDisableInfo As System.Windows.Forms.Label
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblExpireInfo As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupAutoMaintenance))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.radExpireEnable = New System.Windows.Forms.RadioButton
        Me.radExpireDisable = New System.Windows.Forms.RadioButton
        Me.lblExpireOlderThan = New System.Windows.Forms.Label
        Me.cmbExpireTime = New System.Windows.Forms.ComboBox
        Me.lblExpireDisableInfo = New System.Windows.Forms.Label
        Me.lblExpireInfo = New System.Windows.Forms.Label
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'radExpireEnable
        '
        resources.ApplyResources(Me.radExpireEnable, "radExpireEnable")
        Me.radExpireEnable.Name = "radExpireEnable"
        '
        'radExpireDisable
        '
        resources.ApplyResources(Me.radExpireDisable, "radExpireDisable")
        Me.radExpireDisable.Name = "radExpireDisable"
        '
        'lblExpireOlderThan
        '
        resources.ApplyResources(Me.lblExpireOlderThan, "lblExpireOlderThan")
        Me.lblExpireOlderThan.Name = "lblExpireOlderThan"
        '
        'cmbExpireTime
        '
        Me.cmbExpireTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbExpireTime, "cmbExpireTime")
        Me.cmbExpireTime.Name = "cmbExpireTime"
        '
        'lblExpireDisableInfo
        '
        resources.ApplyResources(Me.lblExpireDisableInfo, "lblExpireDisableInfo")
        Me.lblExpireDisableInfo.Name = "lblExpireDisableInfo"
        '
        'lblExpireInfo
        '
        resources.ApplyResources(Me.lblExpireInfo, "lblExpireInfo")
        Me.lblExpireInfo.Name = "lblExpireInfo"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupAutoMaintenance
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.lblExpireDisableInfo)
        Me.Controls.Add(Me.cmbExpireTime)
        Me.Controls.Add(Me.lblExpireOlderThan)
        Me.Controls.Add(Me.radExpireDisable)
        Me.Controls.Add(Me.radExpireEnable)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblExpireInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupAutoMaintenance"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
