Namespace EventLog
Partial Class FormDeleteLog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Friend WithEvents radDeleteBefore As System.Windows.Forms.RadioButton
    Friend WithEvents dtpEndTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents radDeleteAll As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.radDeleteBefore = New System.Windows.Forms.RadioButton()
        Me.dtpEndTime = New System.Windows.Forms.DateTimePicker()
        Me.radDeleteAll = New System.Windows.Forms.RadioButton()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(98, 72)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(179, 72)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        '
        'radDeleteBefore
        '
        Me.radDeleteBefore.AutoSize = True
        Me.radDeleteBefore.Checked = True
        Me.radDeleteBefore.Location = New System.Drawing.Point(8, 16)
        Me.radDeleteBefore.Name = "radDeleteBefore"
        Me.radDeleteBefore.Size = New System.Drawing.Size(149, 17)
        Me.radDeleteBefore.TabIndex = 2
        Me.radDeleteBefore.TabStop = True
        Me.radDeleteBefore.Text = "Delete entries older than..."
        '
        'dtpEndTime
        '
        Me.dtpEndTime.Location = New System.Drawing.Point(158, 14)
        Me.dtpEndTime.Name = "dtpEndTime"
        Me.dtpEndTime.Size = New System.Drawing.Size(96, 20)
        Me.dtpEndTime.TabIndex = 3
        '
        'radDeleteAll
        '
        Me.radDeleteAll.AutoSize = True
        Me.radDeleteAll.Location = New System.Drawing.Point(8, 40)
        Me.radDeleteAll.Name = "radDeleteAll"
        Me.radDeleteAll.Size = New System.Drawing.Size(172, 17)
        Me.radDeleteAll.TabIndex = 4
        Me.radDeleteAll.Text = "Delete all log entries in storage."
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormDeleteLog
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(266, 104)
        Me.Controls.Add(Me.radDeleteAll)
        Me.Controls.Add(Me.dtpEndTime)
        Me.Controls.Add(Me.radDeleteBefore)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDeleteLog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Delete Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
