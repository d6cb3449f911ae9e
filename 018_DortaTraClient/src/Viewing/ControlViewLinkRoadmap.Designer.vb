Namespace Viewing
Partial Class ControlViewLinkRoadmap
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlViewLinkRoadmap))
        Me.lnkText = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'lnkText
        '
        resources.ApplyResources(Me.lnkText, "lnkText")
        Me.lnkText.BackColor = System.Drawing.Color.Transparent
        Me.lnkText.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkText.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkText.Name = "lnkText"
        Me.lnkText.TabStop = True
        '
        'ControlViewLinkRoadmap
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.lnkText)
        Me.Name = "ControlViewLinkRoadmap"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lnkText As System.Windows.Forms.LinkLabel

End Class
End Namespace
