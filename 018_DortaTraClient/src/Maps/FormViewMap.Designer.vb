Imports System.ComponentModel
Namespace Maps
Partial Class FormViewMap
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents canvasMap As UMD.HCIL.Piccolo.PCanvas
    Friend WithEvents dlgSaveAs As System.Windows.Forms.SaveFileDialog
    Friend WithEvents dlgPrint As System.Windows.Forms.PrintDialog
    Friend WithEvents docPrinter As System.Drawing.Printing.PrintDocument

    'Required by the Windows Form Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewMap))
        Me.canvasMap = New UMD.HCIL.Piccolo.PCanvas()
        Me.dlgSaveAs = New System.Windows.Forms.SaveFileDialog()
        Me.dlgPrint = New System.Windows.Forms.PrintDialog()
        Me.docPrinter = New System.Drawing.Printing.PrintDocument()
        Me.SuspendLayout()
        '
        'canvasMap
        '
        Me.canvasMap.AllowDrop = True
        Me.canvasMap.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.canvasMap, "canvasMap")
        Me.canvasMap.GridFitText = False
        Me.canvasMap.Name = "canvasMap"
        Me.canvasMap.RegionManagement = True
        '
        'dlgPrint
        '
        Me.dlgPrint.AllowPrintToFile = False
        Me.dlgPrint.Document = Me.docPrinter
        Me.dlgPrint.UseEXDialog = True
        '
        'FormViewMap
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.canvasMap)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewMap"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
