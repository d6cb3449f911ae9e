Imports System.Drawing.Printing
Imports FarPoint.Win.Spread

Namespace Printing

''' <summary>
''' Prints a spreadsheet sheet. The sheet is cut into pages of whole rows and whole columns,
''' taken in the order its PrintInfo asks for, with the column header repeated on every page
''' when PrintInfo shows it, grid lines when PrintInfo shows the grid, and the footer at the
''' bottom of every page.
''' </summary>
''' <remarks>
''' The footer uses the spreadsheet codes: /l, /c and /r start a left, centred or right part,
''' /p is the page number, /pc the page count, /ds the date and /n starts a new line.
''' </remarks>
Public Class SpreadsheetPrintDocument
    Inherits PrintDocument

#Region "Events"
    ''' <summary>Raised when Status changes while printing, if AutoUpdateStatus is set.</summary>
    Public Event StatusChanged As EventHandler
#End Region

#Region "Variables"
    Private m_sheet As SheetView
    Private m_font As Font = New Font("Microsoft Sans Serif", 8.25!)
    Private m_bAutoUpdateStatus As Boolean = True
    Private m_bResizeColumnsToFit As Boolean
    Private m_strStatus As String = String.Empty

    ' Pages of the current print: first row, row count, first column, column count.
    Private m_lstPages As New List(Of Rectangle)
    Private m_lstPrintPages As New List(Of Integer)
    Private m_iNextPrintPage As Integer
    Private m_sngScale As Single = 1.0!

    ' The cell at the top left of the spreadsheet's view; its page is the "current page".
    Private m_ptCurrentCell As New Point(0, 0)

    ' Screen pixels to hundredths of an inch.
    Private Const PixelsToPrintUnits As Single = 100.0! / 96.0!
    Private Const CellPadding As Single = 3.0!
#End Region

#Region "Properties"
    ''' <summary>The sheet to print; usually a clone made with CreateCloneFrom.</summary>
    Public Property Spreadsheet As SheetView
        Get
            Return m_sheet
        End Get
        Set(value As SheetView)
            m_sheet = value
        End Set
    End Property

    ''' <summary>The font of cells that have no font of their own.</summary>
    Public Property Font As Font
        Get
            Return m_font
        End Get
        Set(value As Font)
            If value IsNot Nothing Then m_font = value
        End Set
    End Property

    ''' <summary>When set, Status is updated and StatusChanged raised for every page.</summary>
    Public Property AutoUpdateStatus As Boolean
        Get
            Return m_bAutoUpdateStatus
        End Get
        Set(value As Boolean)
            m_bAutoUpdateStatus = value
        End Set
    End Property

    ''' <summary>When set, columns wider than the page are scaled down to fit its width.</summary>
    Public Property ResizeColumnsToFit As Boolean
        Get
            Return m_bResizeColumnsToFit
        End Get
        Set(value As Boolean)
            m_bResizeColumnsToFit = value
        End Set
    End Property

    ''' <summary>What the document is doing ("Printing page 2 of 5").</summary>
    Public ReadOnly Property Status As String
        Get
            Return m_strStatus
        End Get
    End Property

    ''' <summary>The number of pages of the sheet with the current page settings.</summary>
    Public ReadOnly Property PageCount As Integer
        Get
            Paginate()
            Return m_lstPages.Count
        End Get
    End Property
#End Region

#Region "Sheet Copies"
    ''' <summary>
    ''' A copy of the sheet as it shows: the text of every cell (formulas computed), its
    ''' alignment, colours, font and spans, the columns' labels, widths and visibility, and the
    ''' print settings.
    ''' </summary>
    Public Function CreateCloneFrom(ByVal sheet As SheetView) As SheetView
        If sheet Is Nothing Then Return Nothing
        Dim sheetClone As New SheetView
        sheetClone.SheetName = sheet.SheetName
        sheetClone.ColumnCount = sheet.ColumnCount
        sheetClone.RowCount = sheet.RowCount
        sheetClone.ColumnHeaderVisible = sheet.ColumnHeaderVisible
        sheetClone.RowHeaderVisible = sheet.RowHeaderVisible
        For iCol As Integer = 0 To sheet.ColumnCount - 1
            With sheetClone.Columns(iCol)
                .Label = sheet.Columns(iCol).Label
                .Width = sheet.Columns(iCol).Width
                .Visible = sheet.Columns(iCol).Visible
                .HorizontalAlignment = sheet.Columns(iCol).HorizontalAlignment
            End With
            sheetClone.ColumnHeader.Columns(iCol).HorizontalAlignment = sheet.ColumnHeader.Columns(iCol).HorizontalAlignment
        Next
        For iRow As Integer = 0 To sheet.RowCount - 1
            sheetClone.Rows(iRow).ForeColor = sheet.Rows(iRow).ForeColor
            For iCol As Integer = 0 To sheet.ColumnCount - 1
                Dim cellSource As Cell = sheet.Cells(iRow, iCol)
                Dim strText As String = cellSource.Text
                With sheetClone.Cells(iRow, iCol)
                    If Not String.IsNullOrEmpty(strText) Then .Value = strText
                    .HorizontalAlignment = cellSource.HorizontalAlignment
                    .VerticalAlignment = cellSource.VerticalAlignment
                    If Not cellSource.ForeColor.IsEmpty Then .ForeColor = cellSource.ForeColor
                    If Not cellSource.BackColor.IsEmpty Then .BackColor = cellSource.BackColor
                    If cellSource.Font IsNot Nothing Then .Font = cellSource.Font
                    If cellSource.ColumnSpan > 1 Then .ColumnSpan = cellSource.ColumnSpan
                    If cellSource.RowSpan > 1 Then .RowSpan = cellSource.RowSpan
                End With
            Next
        Next
        CopyPrintInfo(sheet.PrintInfo, sheetClone.PrintInfo)
        Return sheetClone
    End Function

    ''' <summary>
    ''' Copies the print settings of the document's sheet, with the footer this document prints,
    ''' to the sheet, so the next print or export of it uses them.
    ''' </summary>
    Public Sub CopySettingsTo(ByVal sheet As SheetView)
        If sheet Is Nothing Then Exit Sub
        If m_sheet IsNot Nothing AndAlso m_sheet IsNot sheet Then CopyPrintInfo(m_sheet.PrintInfo, sheet.PrintInfo)
        sheet.PrintInfo.Footer = GetFooter()
    End Sub

    ''' <summary>
    ''' Remembers the cell at the top left of the spreadsheet's view; the page that holds it is
    ''' printed when the print range is the current page.
    ''' </summary>
    Public Sub SetCurrentPageFrom(ByVal spread As FpSpread)
        If spread Is Nothing Then Exit Sub
        m_ptCurrentCell = New Point(spread.GetViewportLeftColumn(0), spread.GetViewportTopRow(0))
    End Sub

    Private Shared Sub CopyPrintInfo(ByVal infoFrom As PrintInfo, ByVal infoTo As PrintInfo)
        infoTo.PageOrder = infoFrom.PageOrder
        infoTo.ShowColumnHeader = infoFrom.ShowColumnHeader
        infoTo.ShowRowHeader = infoFrom.ShowRowHeader
        infoTo.ShowGrid = infoFrom.ShowGrid
        infoTo.UseMax = infoFrom.UseMax
        infoTo.Footer = infoFrom.Footer
    End Sub

    ''' <summary>The sheet's own footer, else the document name and the page number.</summary>
    Private Function GetFooter() As String
        If m_sheet IsNot Nothing AndAlso Not String.IsNullOrEmpty(m_sheet.PrintInfo.Footer) Then Return m_sheet.PrintInfo.Footer
        Return "/l" & DocumentName & "/r" & String.Format(Core.Strings.PrintingPageNumber, "/p", "/pc") & "/n/l/ds"
    End Function
#End Region

#Region "Paging"
    Private Function RowHeight() As Single
        Return m_font.GetHeight(100.0!) + CellPadding * 2
    End Function

    Private Function ColumnWidth(ByVal iCol As Integer) As Single
        If Not m_sheet.Columns(iCol).Visible Then Return 0
        Return m_sheet.Columns(iCol).Width * PixelsToPrintUnits * m_sngScale
    End Function

    Private Function ShowHeader() As Boolean
        Return m_sheet.PrintInfo.ShowColumnHeader = PrintHeader.Show
    End Function

    Private Function FooterHeight() As Single
        Dim iLines As Integer = GetFooter().Split(New String() {"/n"}, StringSplitOptions.None).Length
        Return iLines * m_font.GetHeight(100.0!) + CellPadding * 2
    End Function

    ''' <summary>Cuts the sheet into pages that fit the content bounds.</summary>
    Private Sub Paginate()
        m_lstPages.Clear()
        m_sngScale = 1.0!
        If m_sheet Is Nothing OrElse m_sheet.ColumnCount = 0 Then Exit Sub
        Dim rectContent As Rectangle = PrintServices.GetContentBoundsFrom(Me)

        If m_bResizeColumnsToFit Then
            Dim sngTotal As Single = 0
            For iCol As Integer = 0 To m_sheet.ColumnCount - 1
                sngTotal += ColumnWidth(iCol)
            Next
            If sngTotal > rectContent.Width AndAlso sngTotal > 0 Then m_sngScale = rectContent.Width / sngTotal
        End If

        ' Bands of whole columns across the page width; a column wider than the page gets a
        ' page of its own.
        Dim lstColBands As New List(Of Point)
        Dim iFirst As Integer = 0
        Dim sngWidth As Single = 0
        For iCol As Integer = 0 To m_sheet.ColumnCount - 1
            Dim sngCol As Single = ColumnWidth(iCol)
            If sngWidth > 0 AndAlso sngWidth + sngCol > rectContent.Width Then
                lstColBands.Add(New Point(iFirst, iCol - iFirst))
                iFirst = iCol
                sngWidth = 0
            End If
            sngWidth += sngCol
        Next
        lstColBands.Add(New Point(iFirst, m_sheet.ColumnCount - iFirst))

        ' Bands of whole rows down the page height, less the header and the footer.
        Dim sngRows As Single = rectContent.Height - FooterHeight()
        If ShowHeader() Then sngRows -= RowHeight()
        Dim iRowsPerPage As Integer = System.Math.Max(1, CInt(System.Math.Floor(sngRows / RowHeight())))
        Dim lstRowBands As New List(Of Point)
        For iRow As Integer = 0 To m_sheet.RowCount - 1 Step iRowsPerPage
            lstRowBands.Add(New Point(iRow, System.Math.Min(iRowsPerPage, m_sheet.RowCount - iRow)))
        Next
        If lstRowBands.Count = 0 Then lstRowBands.Add(New Point(0, 0))

        If m_sheet.PrintInfo.PageOrder = PrintPageOrder.OverThenDown Then
            For Each bandRow As Point In lstRowBands
                For Each bandCol As Point In lstColBands
                    m_lstPages.Add(New Rectangle(bandRow.X, bandRow.Y, bandCol.X, bandCol.Y))
                Next
            Next
        Else
            For Each bandCol As Point In lstColBands
                For Each bandRow As Point In lstRowBands
                    m_lstPages.Add(New Rectangle(bandRow.X, bandRow.Y, bandCol.X, bandCol.Y))
                Next
            Next
        End If
    End Sub

    ''' <summary>The page (0-based) holding the remembered top-left cell.</summary>
    Private Function CurrentPageIndex() As Integer
        For iPage As Integer = 0 To m_lstPages.Count - 1
            Dim rectPage As Rectangle = m_lstPages(iPage)
            If m_ptCurrentCell.Y >= rectPage.X AndAlso m_ptCurrentCell.Y < rectPage.X + System.Math.Max(1, rectPage.Y) AndAlso _
               m_ptCurrentCell.X >= rectPage.Width AndAlso m_ptCurrentCell.X < rectPage.Width + rectPage.Height Then
                Return iPage
            End If
        Next
        Return 0
    End Function
#End Region

#Region "Printing"
    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
        MyBase.OnBeginPrint(e)
        Paginate()
        m_lstPrintPages.Clear()
        Select Case PrinterSettings.PrintRange
            Case PrintRange.SomePages
                For iPage As Integer = System.Math.Max(1, PrinterSettings.FromPage) To System.Math.Min(m_lstPages.Count, PrinterSettings.ToPage)
                    m_lstPrintPages.Add(iPage - 1)
                Next
            Case PrintRange.CurrentPage
                If m_lstPages.Count > 0 Then m_lstPrintPages.Add(CurrentPageIndex())
            Case Else
                For iPage As Integer = 0 To m_lstPages.Count - 1
                    m_lstPrintPages.Add(iPage)
                Next
        End Select
        m_iNextPrintPage = 0
        If m_lstPrintPages.Count = 0 Then e.Cancel = True
    End Sub

    Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
        MyBase.OnPrintPage(e)
        If e.Cancel OrElse m_sheet Is Nothing OrElse m_iNextPrintPage >= m_lstPrintPages.Count Then
            e.HasMorePages = False
            Exit Sub
        End If
        Dim iPage As Integer = m_lstPrintPages(m_iNextPrintPage)
        SetStatus(String.Format(Core.Strings.PrintingProgress, m_iNextPrintPage + 1, m_lstPrintPages.Count))
        DrawPage(e.Graphics, iPage)
        m_iNextPrintPage += 1
        e.HasMorePages = m_iNextPrintPage < m_lstPrintPages.Count
    End Sub

    Protected Overrides Sub OnEndPrint(ByVal e As PrintEventArgs)
        MyBase.OnEndPrint(e)
        SetStatus(String.Empty)
    End Sub

    Private Sub SetStatus(ByVal strStatus As String)
        If Not m_bAutoUpdateStatus Then Exit Sub
        m_strStatus = strStatus
        RaiseEvent StatusChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>Draws one page: header, cells, grid and footer.</summary>
    Private Sub DrawPage(ByVal g As Graphics, ByVal iPage As Integer)
        Dim rectPage As Rectangle = m_lstPages(iPage)
        Dim iFirstRow As Integer = rectPage.X, iRowCount As Integer = rectPage.Y
        Dim iFirstCol As Integer = rectPage.Width, iColCount As Integer = rectPage.Height
        Dim rectContent As Rectangle = PrintServices.GetContentBoundsFrom(Me)
        Dim sngRowHeight As Single = RowHeight()
        Dim sngY As Single = rectContent.Top
        Dim sngRight As Single = rectContent.Left
        For iCol As Integer = iFirstCol To iFirstCol + iColCount - 1
            sngRight += ColumnWidth(iCol)
        Next
        sngRight = System.Math.Min(sngRight, rectContent.Right)

        Using penGrid As New Pen(Color.Gray, 1)
            If ShowHeader() Then
                Using fontHeader As New Font(m_font, FontStyle.Bold)
                    Dim sngX As Single = rectContent.Left
                    For iCol As Integer = iFirstCol To iFirstCol + iColCount - 1
                        Dim sngWidth As Single = ColumnWidth(iCol)
                        If sngWidth > 0 Then
                            Dim rectCell As New RectangleF(sngX, sngY, sngWidth, sngRowHeight)
                            DrawText(g, m_sheet.Columns(iCol).Label, fontHeader, Color.Black, _
                                     m_sheet.ColumnHeader.Columns(iCol).HorizontalAlignment, rectCell)
                            sngX += sngWidth
                        End If
                    Next
                End Using
                g.DrawLine(Pens.Black, rectContent.Left, sngY + sngRowHeight, sngRight, sngY + sngRowHeight)
                sngY += sngRowHeight
            End If

            For iRow As Integer = iFirstRow To iFirstRow + iRowCount - 1
                Dim sngX As Single = rectContent.Left
                Dim iCol As Integer = iFirstCol
                Do While iCol < iFirstCol + iColCount
                    Dim cell As Cell = m_sheet.Cells(iRow, iCol)
                    Dim iSpan As Integer = System.Math.Min(System.Math.Max(1, cell.ColumnSpan), iFirstCol + iColCount - iCol)
                    Dim sngWidth As Single = 0
                    For iSpanCol As Integer = iCol To iCol + iSpan - 1
                        sngWidth += ColumnWidth(iSpanCol)
                    Next
                    If sngWidth > 0 Then
                        Dim rectCell As New RectangleF(sngX, sngY, sngWidth, sngRowHeight)
                        If Not cell.BackColor.IsEmpty Then
                            Using brushBack As New SolidBrush(cell.BackColor)
                                g.FillRectangle(brushBack, rectCell)
                            End Using
                        End If
                        Dim colorText As Color = cell.ForeColor
                        If colorText.IsEmpty Then colorText = m_sheet.Rows(iRow).ForeColor
                        If colorText.IsEmpty Then colorText = Color.Black
                        DrawText(g, cell.Text, If(cell.Font, m_font), colorText, cell.HorizontalAlignment, rectCell)
                        If m_sheet.PrintInfo.ShowGrid Then g.DrawRectangle(penGrid, rectCell.X, rectCell.Y, rectCell.Width, rectCell.Height)
                        sngX += sngWidth
                    End If
                    iCol += iSpan
                Loop
                sngY += sngRowHeight
            Next
        End Using

        DrawFooter(g, rectContent, iPage)
    End Sub

    Private Sub DrawText(ByVal g As Graphics, ByVal strText As String, ByVal fontText As Font, ByVal colorText As Color, _
                         ByVal alignment As CellHorizontalAlignment, ByVal rectCell As RectangleF)
        If String.IsNullOrEmpty(strText) Then Exit Sub
        Using fmt As New StringFormat(StringFormatFlags.NoWrap)
            fmt.Trimming = StringTrimming.EllipsisCharacter
            fmt.LineAlignment = StringAlignment.Center
            Select Case alignment
                Case CellHorizontalAlignment.Center
                    fmt.Alignment = StringAlignment.Center
                Case CellHorizontalAlignment.Right
                    fmt.Alignment = StringAlignment.Far
                Case Else
                    fmt.Alignment = StringAlignment.Near
            End Select
            Dim rectText As RectangleF = RectangleF.Inflate(rectCell, -CellPadding, 0)
            Using brushText As New SolidBrush(colorText)
                g.DrawString(strText, fontText, brushText, rectText, fmt)
            End Using
        End Using
    End Sub

    ''' <summary>Draws the footer lines at the bottom of the content bounds.</summary>
    Private Sub DrawFooter(ByVal g As Graphics, ByVal rectContent As Rectangle, ByVal iPage As Integer)
        Dim strFooter As String = GetFooter()
        If String.IsNullOrEmpty(strFooter) Then Exit Sub
        strFooter = strFooter.Replace("/pc", (m_lstPages.Count).ToString()).Replace("/p", (iPage + 1).ToString())
        strFooter = strFooter.Replace("/ds", DateTime.Now.ToShortDateString()).Replace("/dl", DateTime.Now.ToLongDateString())
        strFooter = strFooter.Replace("/ts", DateTime.Now.ToShortTimeString())
        Dim strLines() As String = strFooter.Split(New String() {"/n"}, StringSplitOptions.None)
        Dim sngLine As Single = m_font.GetHeight(100.0!)
        Dim sngY As Single = rectContent.Bottom - strLines.Length * sngLine
        For Each strLine As String In strLines
            ' Each line holds up to three parts, each starting with /l, /c or /r.
            Dim alignment As CellHorizontalAlignment = CellHorizontalAlignment.Left
            Dim iPos As Integer = 0
            Do While iPos <= strLine.Length
                Dim iNext As Integer = strLine.Length
                For Each strCode As String In New String() {"/l", "/c", "/r"}
                    Dim iFound As Integer = strLine.IndexOf(strCode, iPos, StringComparison.Ordinal)
                    If iFound >= 0 AndAlso iFound < iNext Then iNext = iFound
                Next
                DrawText(g, strLine.Substring(iPos, iNext - iPos), m_font, Color.Black, alignment, _
                         New RectangleF(rectContent.Left, sngY, rectContent.Width, sngLine))
                If iNext >= strLine.Length Then Exit Do
                Select Case strLine.Substring(iNext, 2)
                    Case "/c"
                        alignment = CellHorizontalAlignment.Center
                    Case "/r"
                        alignment = CellHorizontalAlignment.Right
                    Case Else
                        alignment = CellHorizontalAlignment.Left
                End Select
                iPos = iNext + 2
            Loop
            sngY += sngLine
        Next
    End Sub
#End Region

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then m_sheet = Nothing
        MyBase.Dispose(disposing)
    End Sub

End Class

End Namespace
