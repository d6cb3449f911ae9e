Namespace Maps
 <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
 Partial Class FormAddMapItems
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

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
   Me.components = New System.ComponentModel.Container()
   Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAddMapItems))
   Me.radDataSets = New System.Windows.Forms.RadioButton()
   Me.radInstrument = New System.Windows.Forms.RadioButton()
   Me.lblDataSets = New System.Windows.Forms.Label()
   Me.lblInstrument = New System.Windows.Forms.Label()
   Me.radInternetCamera = New System.Windows.Forms.RadioButton()
   Me.lblInternetCamera = New System.Windows.Forms.Label()
   Me.hdrInfo = New Bribelio.WinForms.WizardHeader()
   Me.pnlBottom = New System.Windows.Forms.Panel()
   Me.btnCancel = New System.Windows.Forms.Button()
   Me.btnOK = New System.Windows.Forms.Button()
   Me.lineBottom = New Bribelio.WinForms.DividerLabel()
   Me.radAlarmGroup = New System.Windows.Forms.RadioButton()
   Me.lblAlarmGroup = New System.Windows.Forms.Label()
   Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
   Me.pnlBottom.SuspendLayout()
   Me.SuspendLayout()
   '
   'radDataSets
   '
   resources.ApplyResources(Me.radDataSets, "radDataSets")
   Me.radDataSets.Name = "radDataSets"
   '
   'radInstrument
   '
   resources.ApplyResources(Me.radInstrument, "radInstrument")
   Me.radInstrument.Checked = True
   Me.radInstrument.Name = "radInstrument"
   Me.radInstrument.TabStop = True
   '
   'lblDataSets
   '
   resources.ApplyResources(Me.lblDataSets, "lblDataSets")
   Me.lblDataSets.Name = "lblDataSets"
   '
   'lblInstrument
   '
   resources.ApplyResources(Me.lblInstrument, "lblInstrument")
   Me.lblInstrument.Name = "lblInstrument"
   '
   'radInternetCamera
   '
   resources.ApplyResources(Me.radInternetCamera, "radInternetCamera")
   Me.radInternetCamera.Name = "radInternetCamera"
   '
   'lblInternetCamera
   '
   resources.ApplyResources(Me.lblInternetCamera, "lblInternetCamera")
   Me.lblInternetCamera.Name = "lblInternetCamera"
   '
   'hdrInfo
   '
   Me.hdrInfo.BackColor = System.Drawing.SystemColors.Window
   Me.hdrInfo.CausesValidation = False
   Me.hdrInfo.Description = " "
   resources.ApplyResources(Me.hdrInfo, "hdrInfo")
   Me.hdrInfo.Image = CType(resources.GetObject("hdrInfo.Image"), System.Drawing.Image)
   Me.hdrInfo.Name = "hdrInfo"
   Me.hdrInfo.TabStop = False
   Me.hdrInfo.Title = "Please select a type of item to add to the map."
   '
   'pnlBottom
   '
   Me.pnlBottom.Controls.Add(Me.btnCancel)
   Me.pnlBottom.Controls.Add(Me.btnOK)
   resources.ApplyResources(Me.pnlBottom, "pnlBottom")
   Me.pnlBottom.Name = "pnlBottom"
   '
   'btnCancel
   '
   Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
   resources.ApplyResources(Me.btnCancel, "btnCancel")
   Me.btnCancel.Name = "btnCancel"
   '
   'btnOK
   '
   resources.ApplyResources(Me.btnOK, "btnOK")
   Me.btnOK.Name = "btnOK"
   '
   'lineBottom
   '
   resources.ApplyResources(Me.lineBottom, "lineBottom")
   Me.lineBottom.Name = "lineBottom"
   '
   'radAlarmGroup
   '
   resources.ApplyResources(Me.radAlarmGroup, "radAlarmGroup")
   Me.radAlarmGroup.Name = "radAlarmGroup"
   Me.radAlarmGroup.TabStop = True
   Me.radAlarmGroup.UseVisualStyleBackColor = True
   '
   'lblAlarmGroup
   '
   resources.ApplyResources(Me.lblAlarmGroup, "lblAlarmGroup")
   Me.lblAlarmGroup.Name = "lblAlarmGroup"
   '
   'm_fontController
   '
   Me.m_fontController.Target = Me
   '
   'FormAddMapItems
   '
   Me.AcceptButton = Me.btnOK
   resources.ApplyResources(Me, "$this")
   Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
   Me.CancelButton = Me.btnCancel
   Me.Controls.Add(Me.lblAlarmGroup)
   Me.Controls.Add(Me.radAlarmGroup)
   Me.Controls.Add(Me.lineBottom)
   Me.Controls.Add(Me.pnlBottom)
   Me.Controls.Add(Me.hdrInfo)
   Me.Controls.Add(Me.lblInternetCamera)
   Me.Controls.Add(Me.radInternetCamera)
   Me.Controls.Add(Me.lblInstrument)
   Me.Controls.Add(Me.lblDataSets)
   Me.Controls.Add(Me.radInstrument)
   Me.Controls.Add(Me.radDataSets)
   Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
   Me.MaximizeBox = False
   Me.MinimizeBox = False
   Me.Name = "FormAddMapItems"
   Me.ShowInTaskbar = False
   Me.pnlBottom.ResumeLayout(False)
   Me.ResumeLayout(False)
   Me.PerformLayout()

  End Sub

  Friend WithEvents radDataSets As System.Windows.Forms.RadioButton
  Friend WithEvents radInstrument As System.Windows.Forms.RadioButton
  Friend WithEvents lblDataSets As System.Windows.Forms.Label
  Friend WithEvents lblInstrument As System.Windows.Forms.Label
  Friend WithEvents radInternetCamera As System.Windows.Forms.RadioButton
  Friend WithEvents lblInternetCamera As System.Windows.Forms.Label
  Friend WithEvents hdrInfo As Bribelio.WinForms.WizardHeader
  Friend WithEvents pnlBottom As System.Windows.Forms.Panel
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents lineBottom As Bribelio.WinForms.DividerLabel
  Friend WithEvents radAlarmGroup As System.Windows.Forms.RadioButton
  Friend WithEvents lblAlarmGroup As System.Windows.Forms.Label
  Friend WithEvents m_fontController As Bribelio.WinForms.FontController
  Friend WithEvents btnOK As Button
 End Class
End Namespace
