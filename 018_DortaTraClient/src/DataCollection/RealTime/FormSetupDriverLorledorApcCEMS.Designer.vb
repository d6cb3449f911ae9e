Namespace DataCollection.RealTime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverLorledorApcCEMS
    Inherits FormSetupDriverLorledorApc

    Friend WithEvents lblRemoteCEMSHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblFlowRate As Label
    Friend WithEvents cmbFlowRate As ComboBox
    Friend WithEvents lblChanSize As Label
    Friend WithEvents cmbChanSize As ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverLorledorApcCEMS))
        Me.lblRemoteCEMSHeader = New Bribelio.WinForms.DividerLabel()
        Me.lblFlowRate = New System.Windows.Forms.Label()
        Me.cmbFlowRate = New System.Windows.Forms.ComboBox()
        Me.lblChanSize = New System.Windows.Forms.Label()
        Me.cmbChanSize = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'lblRemoteCEMSHeader
        '
        resources.ApplyResources(Me.lblRemoteCEMSHeader, "lblRemoteCEMSHeader")
        Me.lblRemoteCEMSHeader.Name = "lblRemoteCEMSHeader"
        '
        'lblFlowRate
        '
        resources.ApplyResources(Me.lblFlowRate, "lblFlowRate")
        Me.lblFlowRate.Name = "lblFlowRate"
        '
        'cmbFlowRate
        '
        resources.ApplyResources(Me.cmbFlowRate, "cmbFlowRate")
        Me.cmbFlowRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFlowRate.Items.AddRange(New Object() {resources.GetString("cmbFlowRate.Items"), resources.GetString("cmbFlowRate.Items1")})
        Me.cmbFlowRate.Name = "cmbFlowRate"
        '
        'lblChanSize
        '
        resources.ApplyResources(Me.lblChanSize, "lblChanSize")
        Me.lblChanSize.Name = "lblChanSize"
        '
        'cmbChanSize
        '
        resources.ApplyResources(Me.cmbChanSize, "cmbChanSize")
        Me.cmbChanSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChanSize.Items.AddRange(New Object() {resources.GetString("cmbChanSize.Items"), resources.GetString("cmbChanSize.Items1"), resources.GetString("cmbChanSize.Items2")})
        Me.cmbChanSize.Name = "cmbChanSize"
        '
        'FormSetupDriverLorledorApcCEMS
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.cmbChanSize)
        Me.Controls.Add(Me.lblChanSize)
        Me.Controls.Add(Me.cmbFlowRate)
        Me.Controls.Add(Me.lblFlowRate)
        Me.Controls.Add(Me.lblRemoteCEMSHeader)
        Me.Name = "FormSetupDriverLorledorApcCEMS"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
