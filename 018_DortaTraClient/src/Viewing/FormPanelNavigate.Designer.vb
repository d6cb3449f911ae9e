Namespace Viewing

Partial Class FormPanelNavigate

  Protected Overrides Sub Dispose(disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer

  Friend WithEvents m_treeViewExtender As Bribelio.WinForms.TreeViewExtender
  Friend WithEvents treeLinks As System.Windows.Forms.TreeView

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Me.treeLinks = New System.Windows.Forms.TreeView
    Me.m_treeViewExtender = New Bribelio.WinForms.TreeViewExtender(Me.components)
    Me.SuspendLayout()
    '
    'treeLinks
    '
    Me.treeLinks.HideSelection = False
    Me.treeLinks.HotTracking = True
    Me.treeLinks.Location = New System.Drawing.Point(8, 8)
    Me.treeLinks.Name = "treeLinks"
    Me.treeLinks.Size = New System.Drawing.Size(128, 280)
    Me.treeLinks.Sorted = True
    Me.treeLinks.TabIndex = 0
    '
    'm_treeViewExtender
    '
    Me.m_treeViewExtender.TreeView = Me.treeLinks
    '
    'FormPanelNavigate
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.ClientSize = New System.Drawing.Size(192, 308)
    Me.CloseButton = False
    Me.CloseButtonVisible = False
    Me.Controls.Add(Me.treeLinks)
    Me.DockAreas = WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft Or WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight
    Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FormPanelNavigate"
    Me.ShowInTaskbar = False
    Me.TabText = "Navigation Panel"
    Me.Text = "Navigation Panel"
    Me.ResumeLayout(False)

  End Sub

End Class

End Namespace
