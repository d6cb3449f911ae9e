Namespace Graphs
Partial Class FormViewGraph
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents chtMain As ZedGraph.ZedGraphControl
    Friend WithEvents dlgPrint As System.Windows.Forms.PrintDialog
    Friend WithEvents docPrinter As System.Drawing.Printing.PrintDocument
    Friend WithEvents dlgSaveAs As System.Windows.Forms.SaveFileDialog
    Friend WithEvents timUpdate As System.Windows.Forms.Timer

   'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.chtMain = New ZedGraph.ZedGraphControl()
        Me.dlgPrint = New System.Windows.Forms.PrintDialog()
        Me.docPrinter = New System.Drawing.Printing.PrintDocument()
        Me.dlgSaveAs = New System.Windows.Forms.SaveFileDialog()
        Me.timUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'chtMain
        '
        Me.chtMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtMain.EditButtons = System.Windows.Forms.MouseButtons.None
        Me.chtMain.IsEnableHPan = False
        Me.chtMain.IsEnableHZoom = False
        Me.chtMain.IsEnableVPan = False
        Me.chtMain.IsEnableVZoom = False
        Me.chtMain.IsEnableWheelZoom = False
        Me.chtMain.IsShowContextMenu = False
        Me.chtMain.LinkButtons = System.Windows.Forms.MouseButtons.None
        Me.chtMain.Location = New System.Drawing.Point(0, 0)
        Me.chtMain.Name = "chtMain"
        Me.chtMain.PanButtons = System.Windows.Forms.MouseButtons.None
        Me.chtMain.PanButtons2 = System.Windows.Forms.MouseButtons.None
        Me.chtMain.ScrollGrace = 0.0R
        Me.chtMain.ScrollMaxX = 0.0R
        Me.chtMain.ScrollMaxY = 0.0R
        Me.chtMain.ScrollMaxY2 = 0.0R
        Me.chtMain.ScrollMinX = 0.0R
        Me.chtMain.ScrollMinY = 0.0R
        Me.chtMain.ScrollMinY2 = 0.0R
        Me.chtMain.SelectButtons = System.Windows.Forms.MouseButtons.None
        Me.chtMain.Size = New System.Drawing.Size(424, 288)
        Me.chtMain.TabIndex = 0
        Me.chtMain.ZoomButtons = System.Windows.Forms.MouseButtons.None
        '
        'dlgPrint
        '
        Me.dlgPrint.AllowPrintToFile = False
        Me.dlgPrint.Document = Me.docPrinter
        Me.dlgPrint.UseEXDialog = True
        '
        'timUpdate
        '
        Me.timUpdate.Enabled = True
        Me.timUpdate.Interval = 1000
        '
        'FormViewGraph
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(424, 288)
        Me.ControlBox = False
        Me.Controls.Add(Me.chtMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewGraph"
        Me.ShowInTaskbar = False
        Me.Text = "Graph View"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
