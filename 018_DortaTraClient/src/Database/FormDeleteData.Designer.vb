Namespace Database
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class FormDeleteData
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

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDeleteData))
            Me.radDeleteBefore = New System.Windows.Forms.RadioButton()
            Me.dtpEndTime = New System.Windows.Forms.DateTimePicker()
            Me.radDeleteAll = New System.Windows.Forms.RadioButton()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
            Me.SuspendLayout()
            '
            'radDeleteBefore
            '
            resources.ApplyResources(Me.radDeleteBefore, "radDeleteBefore")
            Me.radDeleteBefore.Checked = True
            Me.radDeleteBefore.Name = "radDeleteBefore"
            Me.radDeleteBefore.TabStop = True
            '
            'dtpEndTime
            '
            resources.ApplyResources(Me.dtpEndTime, "dtpEndTime")
            Me.dtpEndTime.Name = "dtpEndTime"
            '
            'radDeleteAll
            '
            resources.ApplyResources(Me.radDeleteAll, "radDeleteAll")
            Me.radDeleteAll.Name = "radDeleteAll"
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
            'm_fontController
            '
            Me.m_fontController.Target = Me
            '
            'FormDeleteData
            '
            Me.AcceptButton = Me.btnOK
            resources.ApplyResources(Me, "$this")
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.CancelButton = Me.btnCancel
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.radDeleteAll)
            Me.Controls.Add(Me.dtpEndTime)
            Me.Controls.Add(Me.radDeleteBefore)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormDeleteData"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents radDeleteBefore As System.Windows.Forms.RadioButton
        Friend WithEvents dtpEndTime As System.Windows.Forms.DateTimePicker
        Friend WithEvents radDeleteAll As System.Windows.Forms.RadioButton
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents m_fontController As Bribelio.WinForms.FontController
        Friend WithEvents btnCancel As System.Windows.Forms.Button
    End Class
End Namespace
