Option Explicit On
Option Strict On

Namespace Locations
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupLocation
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub
    Friend WithEvents lblLongNameHeader As Bribelio.WinForms.DividerLabel

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupLocation))
    Me.lblLongNameHeader = New Bribelio.WinForms.DividerLabel()
    Me.lblLongName = New System.Windows.Forms.Label()
    Me.txtLongName = New System.Windows.Forms.TextBox()
    Me.lblShortNameHeader = New Bribelio.WinForms.DividerLabel()
    Me.lblShortName = New System.Windows.Forms.Label()
    Me.txtShortName = New System.Windows.Forms.TextBox()
    Me.btnOK = New System.Windows.Forms.Button()
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
    Me.SuspendLayout()
    '
    'lblLongNameHeader
    '
    resources.ApplyResources(Me.lblLongNameHeader, "lblLongNameHeader")
    Me.lblLongNameHeader.Name = "lblLongNameHeader"
    '
    'lblLongName
    '
    resources.ApplyResources(Me.lblLongName, "lblLongName")
    Me.lblLongName.Name = "lblLongName"
    '
    'txtLongName
    '
    resources.ApplyResources(Me.txtLongName, "txtLongName")
    Me.txtLongName.Name = "txtLongName"
    '
    'lblShortNameHeader
    '
    resources.ApplyResources(Me.lblShortNameHeader, "lblShortNameHeader")
    Me.lblShortNameHeader.Name = "lblShortNameHeader"
    '
    'lblShortName
    '
    resources.ApplyResources(Me.lblShortName, "lblShortName")
    Me.lblShortName.Name = "lblShortName"
    '
    'txtShortName
    '
    Me.txtShortName.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
    resources.ApplyResources(Me.txtShortName, "txtShortName")
    Me.txtShortName.Name = "txtShortName"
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
    'FormSetupLocation
    '
    Me.AcceptButton = Me.btnOK
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.CancelButton = Me.btnCancel
    Me.Controls.Add(Me.btnCancel)
    Me.Controls.Add(Me.btnOK)
    Me.Controls.Add(Me.txtShortName)
    Me.Controls.Add(Me.txtLongName)
    Me.Controls.Add(Me.lblShortName)
    Me.Controls.Add(Me.lblShortNameHeader)
    Me.Controls.Add(Me.lblLongName)
    Me.Controls.Add(Me.lblLongNameHeader)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FormSetupLocation"
    Me.ShowInTaskbar = False
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents lblLongName As System.Windows.Forms.Label
  Friend WithEvents txtLongName As System.Windows.Forms.TextBox
  Friend WithEvents lblShortNameHeader As Bribelio.WinForms.DividerLabel
  Friend WithEvents txtShortName As System.Windows.Forms.TextBox
  Friend WithEvents btnOK As System.Windows.Forms.Button
  Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblShortName As System.Windows.Forms.Label
End Class
End Namespace
