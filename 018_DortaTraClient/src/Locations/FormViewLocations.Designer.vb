Namespace Locations

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class FormViewLocations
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

        Friend WithEvents sprLocations As FarPoint.Win.Spread.FpSpread
        Friend WithEvents sprLocations_Sheet1 As FarPoint.Win.Spread.SheetView
        Friend WithEvents docPrinter As DortaTra.Client.Printing.SpreadsheetPrintDocument
        Friend WithEvents dlgPrint As System.Windows.Forms.PrintDialog
        Friend WithEvents dlgSaveAs As System.Windows.Forms.SaveFileDialog
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewLocations))
            Dim defaultScrollBarRenderer1 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
            Dim defaultScrollBarRenderer2 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
            Me.sprLocations = New FarPoint.Win.Spread.FpSpread()
            Me.sprLocations_Sheet1 = New FarPoint.Win.Spread.SheetView()
            Me.dlgSaveAs = New System.Windows.Forms.SaveFileDialog()
            Me.docPrinter = New DortaTra.Client.Printing.SpreadsheetPrintDocument()
            Me.dlgPrint = New System.Windows.Forms.PrintDialog()
            CType(Me.sprLocations, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sprLocations_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'sprLocations
            '
            resources.ApplyResources(Me.sprLocations, "sprLocations")
            Me.sprLocations.AllowUserZoom = False
            Me.sprLocations.BackColor = System.Drawing.SystemColors.Control
            Me.sprLocations.ColumnSplitBoxPolicy = FarPoint.Win.Spread.SplitBoxPolicy.Never
            Me.sprLocations.HorizontalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
            Me.sprLocations.HorizontalScrollBar.Name = ""
            Me.sprLocations.HorizontalScrollBar.Renderer = defaultScrollBarRenderer1
            Me.sprLocations.HorizontalScrollBar.TabIndex = CType(resources.GetObject("resource.TabIndex"), Integer)
            Me.sprLocations.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
            Me.sprLocations.Name = "sprLocations"
            Me.sprLocations.RowSplitBoxPolicy = FarPoint.Win.Spread.SplitBoxPolicy.Never
            Me.sprLocations.ScrollBarTrackPolicy = FarPoint.Win.Spread.ScrollBarTrackPolicy.Both
            Me.sprLocations.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.Rows
            Me.sprLocations.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.sprLocations_Sheet1})
            Me.sprLocations.VerticalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
            Me.sprLocations.VerticalScrollBar.Name = ""
            Me.sprLocations.VerticalScrollBar.Renderer = defaultScrollBarRenderer2
            Me.sprLocations.VerticalScrollBar.TabIndex = CType(resources.GetObject("resource.TabIndex1"), Integer)
            '
            'sprLocations_Sheet1
            '
            Me.sprLocations_Sheet1.Reset()
            Me.sprLocations_Sheet1.SheetName = "Sheet1"
            'Formulas and custom names must be loaded with R1C1 reference style
            Me.sprLocations_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            Me.sprLocations_Sheet1.ColumnCount = 4
            Me.sprLocations_Sheet1.RowCount = 4
            Me.sprLocations_Sheet1.AllowNoteEdit = True
            Me.sprLocations_Sheet1.AlternatingRows.Get(1).BackColor = System.Drawing.SystemColors.ControlLight
            Me.sprLocations_Sheet1.ColumnHeader.AutoText = FarPoint.Win.Spread.HeaderAutoText.Blank
            Me.sprLocations_Sheet1.ColumnHeader.Cells.Get(0, 0).Value = "Valid for Portables"
            Me.sprLocations_Sheet1.ColumnHeader.Cells.Get(0, 1).Value = "Number"
            Me.sprLocations_Sheet1.ColumnHeader.Cells.Get(0, 2).Value = "Short Name"
            Me.sprLocations_Sheet1.ColumnHeader.Cells.Get(0, 3).Value = "Long Name"
            Me.sprLocations_Sheet1.Columns.Get(0).Label = "Valid for Portables"
            Me.sprLocations_Sheet1.Columns.Get(0).Width = 115.0!
            Me.sprLocations_Sheet1.Columns.Get(1).Label = "Number"
            Me.sprLocations_Sheet1.Columns.Get(1).Width = 75.0!
            Me.sprLocations_Sheet1.Columns.Get(2).Label = "Short Name"
            Me.sprLocations_Sheet1.Columns.Get(2).Width = 106.0!
            Me.sprLocations_Sheet1.Columns.Get(3).Label = "Long Name"
            Me.sprLocations_Sheet1.Columns.Get(3).Width = 304.0!
            Me.sprLocations_Sheet1.OperationMode = FarPoint.Win.Spread.OperationMode.SingleSelect
            Me.sprLocations_Sheet1.RowHeader.Columns.Default.Resizable = False
            Me.sprLocations_Sheet1.RowHeader.Visible = False
            Me.sprLocations_Sheet1.SelectionPolicy = FarPoint.Win.Spread.Model.SelectionPolicy.Single
            Me.sprLocations_Sheet1.SelectionUnit = FarPoint.Win.Spread.Model.SelectionUnit.Row
            Me.sprLocations_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
            '
            'dlgSaveAs
            '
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
            'FormViewLocations
            '
            resources.ApplyResources(Me, "$this")
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.ControlBox = False
            Me.Controls.Add(Me.sprLocations)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormViewLocations"
            Me.ShowInTaskbar = False
            CType(Me.sprLocations, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sprLocations_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
