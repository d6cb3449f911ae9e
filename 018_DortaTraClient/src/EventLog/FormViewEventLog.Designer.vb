Imports FarPoint.Win.Spread

Namespace EventLog
Partial Class FormViewEventLog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents sprLog As FarPoint.Win.Spread.FpSpread
    Friend WithEvents sprLog_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents docPrinter As DortaTra.Client.Printing.SpreadsheetPrintDocument
    Friend WithEvents dlgPrint As System.Windows.Forms.PrintDialog
    Friend WithEvents dlgSaveAs As System.Windows.Forms.SaveFileDialog

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DefaultScrollBarRenderer1 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Dim DefaultScrollBarRenderer2 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Me.sprLog = New FarPoint.Win.Spread.FpSpread()
        Me.sprLog_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.dlgSaveAs = New System.Windows.Forms.SaveFileDialog()
        Me.docPrinter = New DortaTra.Client.Printing.SpreadsheetPrintDocument()
        Me.dlgPrint = New System.Windows.Forms.PrintDialog()
        CType(Me.sprLog, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sprLog_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sprLog
        '
        Me.sprLog.AccessibleDescription = ""
        Me.sprLog.AllowUserZoom = False
        Me.sprLog.ColumnSplitBoxPolicy = FarPoint.Win.Spread.SplitBoxPolicy.Never
        Me.sprLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sprLog.HorizontalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.sprLog.HorizontalScrollBar.Name = ""
        Me.sprLog.HorizontalScrollBar.Renderer = DefaultScrollBarRenderer1
        Me.sprLog.HorizontalScrollBar.TabIndex = 2
        Me.sprLog.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Me.sprLog.Location = New System.Drawing.Point(0, 0)
        Me.sprLog.Name = "sprLog"
        Me.sprLog.RowSplitBoxPolicy = FarPoint.Win.Spread.SplitBoxPolicy.Never
        Me.sprLog.ScrollBarTrackPolicy = FarPoint.Win.Spread.ScrollBarTrackPolicy.Both
        Me.sprLog.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.Columns
        Me.sprLog.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.sprLog_Sheet1})
        Me.sprLog.Size = New System.Drawing.Size(328, 280)
        Me.sprLog.TabIndex = 0
        Me.sprLog.VerticalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.sprLog.VerticalScrollBar.Name = ""
        Me.sprLog.VerticalScrollBar.Renderer = DefaultScrollBarRenderer2
        Me.sprLog.VerticalScrollBar.TabIndex = 1
        '
        'sprLog_Sheet1
        '
        Me.sprLog_Sheet1.Reset()
        Me.sprLog_Sheet1.SheetName = "Sheet1"
        'Formulas and custom names must be loaded with R1C1 reference style
        Me.sprLog_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        Me.sprLog_Sheet1.ColumnCount = 5
        Me.sprLog_Sheet1.RowCount = 5
        Me.sprLog_Sheet1.AllowNoteEdit = True
        Me.sprLog_Sheet1.AlternatingRows.Get(1).BackColor = System.Drawing.SystemColors.ControlLight
        Me.sprLog_Sheet1.ColumnHeader.AutoText = FarPoint.Win.Spread.HeaderAutoText.Blank
        Me.sprLog_Sheet1.Columns.Get(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General
        Me.sprLog_Sheet1.Columns.Get(0).Width = 90.0!
        Me.sprLog_Sheet1.Columns.Get(1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General
        Me.sprLog_Sheet1.Columns.Get(2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General
        Me.sprLog_Sheet1.Columns.Get(3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General
        Me.sprLog_Sheet1.HorizontalGridLine = New FarPoint.Win.Spread.GridLine(FarPoint.Win.Spread.GridLineType.None)
        Me.sprLog_Sheet1.OperationMode = FarPoint.Win.Spread.OperationMode.SingleSelect
        Me.sprLog_Sheet1.RowHeader.Visible = False
        Me.sprLog_Sheet1.SelectionPolicy = FarPoint.Win.Spread.Model.SelectionPolicy.Single
        Me.sprLog_Sheet1.SelectionUnit = FarPoint.Win.Spread.Model.SelectionUnit.Row
        'These are property settings that are potentially changed from Code.
        Me.sprLog_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
        '
        'docPrinter
        '
        Me.docPrinter.AutoUpdateStatus = True
        Me.docPrinter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.docPrinter.Spreadsheet = Nothing
        '
        'dlgPrint
        '
        Me.dlgPrint.AllowCurrentPage = True
        Me.dlgPrint.AllowPrintToFile = False
        Me.dlgPrint.Document = Me.docPrinter
        Me.dlgPrint.UseEXDialog = True
        '
        'FormViewEventLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(328, 280)
        Me.ControlBox = False
        Me.Controls.Add(Me.sprLog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewEventLog"
        Me.ShowInTaskbar = False
        Me.Text = "Event Log"
        CType(Me.sprLog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sprLog_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
