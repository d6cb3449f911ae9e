Namespace Alarming
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAlarmAck
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblEnteredBy As Label
    Friend WithEvents txtEnteredBy As TextBox
    Friend WithEvents lblEnteredOn As Label
    Friend WithEvents txtEnteredOn As TextBox
    Friend WithEvents lblMessage As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnHistory As Button
    Friend WithEvents cmbMessage As ComboBox
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblMustSelect As Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAlarmAck))
        Me.lblEnteredBy = New System.Windows.Forms.Label()
        Me.txtEnteredBy = New System.Windows.Forms.TextBox()
        Me.lblEnteredOn = New System.Windows.Forms.Label()
        Me.txtEnteredOn = New System.Windows.Forms.TextBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnHistory = New System.Windows.Forms.Button()
        Me.cmbMessage = New System.Windows.Forms.ComboBox()
        Me.lblMustSelect = New System.Windows.Forms.Label()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.SuspendLayout()
        '
        'lblEnteredBy
        '
        resources.ApplyResources(Me.lblEnteredBy, "lblEnteredBy")
        Me.lblEnteredBy.Name = "lblEnteredBy"
        '
        'txtEnteredBy
        '
        resources.ApplyResources(Me.txtEnteredBy, "txtEnteredBy")
        Me.txtEnteredBy.Name = "txtEnteredBy"
        Me.txtEnteredBy.ReadOnly = True
        Me.txtEnteredBy.TabStop = False
        '
        'lblEnteredOn
        '
        resources.ApplyResources(Me.lblEnteredOn, "lblEnteredOn")
        Me.lblEnteredOn.Name = "lblEnteredOn"
        '
        'txtEnteredOn
        '
        resources.ApplyResources(Me.txtEnteredOn, "txtEnteredOn")
        Me.txtEnteredOn.Name = "txtEnteredOn"
        Me.txtEnteredOn.ReadOnly = True
        Me.txtEnteredOn.TabStop = False
        '
        'lblMessage
        '
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.lblMessage.Name = "lblMessage"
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
        'btnHistory
        '
        resources.ApplyResources(Me.btnHistory, "btnHistory")
        Me.btnHistory.Name = "btnHistory"
        '
        'cmbMessage
        '
        resources.ApplyResources(Me.cmbMessage, "cmbMessage")
        Me.cmbMessage.Name = "cmbMessage"
        '
        'lblMustSelect
        '
        resources.ApplyResources(Me.lblMustSelect, "lblMustSelect")
        Me.lblMustSelect.Name = "lblMustSelect"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormAlarmAck
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.lblMustSelect)
        Me.Controls.Add(Me.cmbMessage)
        Me.Controls.Add(Me.btnHistory)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.txtEnteredOn)
        Me.Controls.Add(Me.txtEnteredBy)
        Me.Controls.Add(Me.lblEnteredOn)
        Me.Controls.Add(Me.lblEnteredBy)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAlarmAck"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
