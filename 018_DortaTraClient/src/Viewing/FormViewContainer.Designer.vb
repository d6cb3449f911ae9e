Namespace Viewing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewContainer
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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
        Me.ctlViewTitle = New DortaTra.Client.Viewing.ControlViewTitle()
        Me.SuspendLayout()
        '
        'ctlViewTitle
        '
        Me.ctlViewTitle.BackColor = System.Drawing.Color.Transparent
        Me.ctlViewTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlViewTitle.Location = New System.Drawing.Point(0, 0)
        Me.ctlViewTitle.Name = "ctlViewTitle"
        Me.ctlViewTitle.Size = New System.Drawing.Size(500, 39)
        Me.ctlViewTitle.TabIndex = 0
        Me.ctlViewTitle.ViewLink = Nothing
        '
        'FormViewContainer
        '
        Me.AllowEndUserDocking = False
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(500, 300)
        Me.CloseButton = False
        Me.CloseButtonVisible = False
        Me.ControlBox = False
        Me.Controls.Add(Me.ctlViewTitle)
        Me.DockAreas = WeifenLuo.WinFormsUI.Docking.DockAreas.Document
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewContainer"
        Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.Document
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ctlViewTitle As ControlViewTitle

End Class
End Namespace
