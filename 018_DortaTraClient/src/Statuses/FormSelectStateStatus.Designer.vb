Namespace Statuses
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSelectStateStatus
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSelectStateStatus))
		Me.btnOK = New System.Windows.Forms.Button()
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.lblStatusType = New System.Windows.Forms.Label()
		Me.cmbStatusType = New System.Windows.Forms.ComboBox()
		Me.lstStatuses = New System.Windows.Forms.ListBox()
		Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
		Me.SuspendLayout()
		'
		'btnOK
		'
		resources.ApplyResources(Me.btnOK, "btnOK")
		Me.btnOK.Name = "btnOK"
		Me.btnOK.UseVisualStyleBackColor = True
		'
		'btnCancel
		'
		resources.ApplyResources(Me.btnCancel, "btnCancel")
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.UseVisualStyleBackColor = True
		'
		'lblStatusType
		'
		resources.ApplyResources(Me.lblStatusType, "lblStatusType")
		Me.lblStatusType.Name = "lblStatusType"
		'
		'cmbStatusType
		'
		resources.ApplyResources(Me.cmbStatusType, "cmbStatusType")
		Me.cmbStatusType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbStatusType.FormattingEnabled = True
		Me.cmbStatusType.Name = "cmbStatusType"
		'
		'lstStatuses
		'
		resources.ApplyResources(Me.lstStatuses, "lstStatuses")
		Me.lstStatuses.Name = "lstStatuses"
		'
		'm_fontController
		'
		Me.m_fontController.Target = Me
		'
		'FormSelectStateStatus
		'
		Me.AcceptButton = Me.btnOK
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.CancelButton = Me.btnCancel
		Me.Controls.Add(Me.lstStatuses)
		Me.Controls.Add(Me.cmbStatusType)
		Me.Controls.Add(Me.lblStatusType)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOK)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormSelectStateStatus"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents lblStatusType As System.Windows.Forms.Label
	Friend WithEvents cmbStatusType As System.Windows.Forms.ComboBox
	Friend WithEvents lstStatuses As System.Windows.Forms.ListBox
	Friend WithEvents m_fontController As Bribelio.WinForms.FontController
End Class
End Namespace
