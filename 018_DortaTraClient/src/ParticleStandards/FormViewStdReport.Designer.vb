Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Namespace ParticleStandards
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewStdReport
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

    Friend WithEvents sprReport As FpSpread
    Friend WithEvents sprReport_Sheet1 As SheetView
    Friend WithEvents docPrinter As Printing.SpreadsheetPrintDocument
    Friend WithEvents dlgPrint As PrintDialog
    Friend WithEvents dlgSaveAs As System.Windows.Forms.SaveFileDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewStdReport))
        Dim DefaultScrollBarRenderer1 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Dim DefaultScrollBarRenderer2 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Me.sprReport = New FarPoint.Win.Spread.FpSpread()
        Me.sprReport_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.dlgSaveAs = New System.Windows.Forms.SaveFileDialog()
        Me.docPrinter = New DortaTra.Client.Printing.SpreadsheetPrintDocument()
        Me.dlgPrint = New System.Windows.Forms.PrintDialog()
        CType(Me.sprReport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sprReport_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sprReport
        '
        resources.ApplyResources(Me.sprReport, "sprReport")
        Me.sprReport.ColumnSplitBoxPolicy = FarPoint.Win.Spread.SplitBoxPolicy.AsNeeded
        Me.sprReport.HorizontalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.sprReport.HorizontalScrollBar.Name = ""
        Me.sprReport.HorizontalScrollBar.Renderer = DefaultScrollBarRenderer1
        Me.sprReport.HorizontalScrollBar.TabIndex = CType(resources.GetObject("resource.TabIndex"), Integer)
        Me.sprReport.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Me.sprReport.Name = "sprReport"
        Me.sprReport.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.sprReport_Sheet1})
        Me.sprReport.VerticalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.sprReport.VerticalScrollBar.Name = ""
        Me.sprReport.VerticalScrollBar.Renderer = DefaultScrollBarRenderer2
        Me.sprReport.VerticalScrollBar.TabIndex = CType(resources.GetObject("resource.TabIndex1"), Integer)
        Me.sprReport.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        '
        'sprReport_Sheet1
        '
        Me.sprReport_Sheet1.Reset()
        Me.sprReport_Sheet1.SheetName = "Sheet1"
        Me.sprReport_Sheet1.ReferenceStyle = ReferenceStyle.R1C1
        Me.sprReport_Sheet1.ColumnCount = 3
        Me.sprReport_Sheet1.RowCount = 2
        Me.sprReport_Sheet1.AllowNoteEdit = True
        Me.sprReport_Sheet1.ColumnHeader.Visible = False
        Me.sprReport_Sheet1.OperationMode = FarPoint.Win.Spread.OperationMode.ReadOnly
        Me.sprReport_Sheet1.RowHeader.Visible = False
        Me.sprReport_Sheet1.ReferenceStyle = ReferenceStyle.A1
        '
        'dlgSaveAs
        '
        '
        'docPrinter
        '
        Me.docPrinter.AutoUpdateStatus = True
        Me.docPrinter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.docPrinter.ResizeColumnsToFit = False
        Me.docPrinter.Spreadsheet = Nothing
        '
        'dlgPrint
        '
        Me.dlgPrint.AllowCurrentPage = True
        Me.dlgPrint.AllowPrintToFile = False
        Me.dlgPrint.Document = Me.docPrinter
        Me.dlgPrint.UseEXDialog = True
        '
        'FormViewStdReport
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.sprReport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewStdReport"
        Me.ShowInTaskbar = False
        CType(Me.sprReport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sprReport_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
