Namespace Maps
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupMapItemDataSet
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

    Friend WithEvents btnOK As Button
    Friend WithEvents lblDataSet As Label
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents txtDataSet As TextBox


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupMapItemDataSet))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblDataSet = New System.Windows.Forms.Label()
        Me.txtDataSet = New System.Windows.Forms.TextBox()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        '
        'lblDataSet
        '
        resources.ApplyResources(Me.lblDataSet, "lblDataSet")
        Me.lblDataSet.Name = "lblDataSet"
        '
        'txtDataSet
        '
        resources.ApplyResources(Me.txtDataSet, "txtDataSet")
        Me.txtDataSet.Name = "txtDataSet"
        Me.txtDataSet.ReadOnly = True
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupMapItemDataSet
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnOK
        Me.Controls.Add(Me.txtDataSet)
        Me.Controls.Add(Me.lblDataSet)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupMapItemDataSet"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
