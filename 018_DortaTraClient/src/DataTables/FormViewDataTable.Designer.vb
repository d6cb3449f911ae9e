Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Namespace DataTables
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewDataTable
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

    Friend WithEvents sprTable As FpSpread
    Friend WithEvents sprTable_Sheet1 As SheetView
    Friend WithEvents docPrinter As Printing.SpreadsheetPrintDocument
    Friend WithEvents dlgPrint As PrintDialog
    Friend WithEvents dlgSaveAs As System.Windows.Forms.SaveFileDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewDataTable))
        Dim DefaultScrollBarRenderer1 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Dim DefaultScrollBarRenderer2 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Me.sprTable = New FarPoint.Win.Spread.FpSpread()
        Me.sprTable_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.dlgSaveAs = New System.Windows.Forms.SaveFileDialog()
        Me.docPrinter = New DortaTra.Client.Printing.SpreadsheetPrintDocument()
        Me.dlgPrint = New System.Windows.Forms.PrintDialog()
        CType(Me.sprTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sprTable_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sprTable
        '
        resources.ApplyResources(Me.sprTable, "sprTable")
        Me.sprTable.ColumnSplitBoxPolicy = FarPoint.Win.Spread.SplitBoxPolicy.AsNeeded
        Me.sprTable.HorizontalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.sprTable.HorizontalScrollBar.Name = ""
        Me.sprTable.HorizontalScrollBar.Renderer = DefaultScrollBarRenderer1
        Me.sprTable.HorizontalScrollBar.TabIndex = CType(resources.GetObject("resource.TabIndex"), Integer)
        Me.sprTable.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Me.sprTable.Name = "sprTable"
        Me.sprTable.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.sprTable_Sheet1})
        Me.sprTable.VerticalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.sprTable.VerticalScrollBar.Name = ""
        Me.sprTable.VerticalScrollBar.Renderer = DefaultScrollBarRenderer2
        Me.sprTable.VerticalScrollBar.TabIndex = CType(resources.GetObject("resource.TabIndex1"), Integer)
        Me.sprTable.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        '
        'sprTable_Sheet1
        '
        Me.sprTable_Sheet1.Reset()
        Me.sprTable_Sheet1.SheetName = "Sheet1"
        Me.sprTable_Sheet1.ReferenceStyle = ReferenceStyle.R1C1
        Me.sprTable_Sheet1.ColumnCount = 3
        Me.sprTable_Sheet1.RowCount = 2
        Me.sprTable_Sheet1.AllowNoteEdit = True
        Me.sprTable_Sheet1.ColumnHeader.Visible = False
        Me.sprTable_Sheet1.OperationMode = FarPoint.Win.Spread.OperationMode.ReadOnly
        Me.sprTable_Sheet1.RowHeader.Visible = False
        Me.sprTable_Sheet1.ReferenceStyle = ReferenceStyle.A1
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
        'FormViewDataTable
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.sprTable)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewDataTable"
        Me.ShowInTaskbar = False
        CType(Me.sprTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sprTable_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
