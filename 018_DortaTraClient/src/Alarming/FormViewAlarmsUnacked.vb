' Shows the unacknowledged alarm log entries in a read-only spreadsheet and lets a power user
' acknowledge one entry or all of them, export the list, print it or preview it. BuildLog fills
' the sheet from AlarmServices.UnackedAlarmLogEntries when the view is shown, and the added and
' removed alarm events then keep it current one row at a time. Each row keeps its AlarmLogEntry in
' the Tag of its ID cell, which the acknowledge and remove paths read back. Sorting is always done
' by the code in sprLog_AutoSortingColumn, using the last clicked column and direction held in
' fields. Handlers on shared alarm and property events are attached in Load and detached in
' Disposed.
Imports Bribelio.DortaTra.Service
Imports DortaTra.Client.Viewing
Imports DortaTra.Client.Printing
Imports DortaTra.Database.Properties
Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.Database.Alarming
Imports DortaTra.Database.Extensions
Imports FarPoint.Win.Spread
Imports DortaTra.WinForms

Namespace Alarming
''' <summary>
''' Implements IFormView so that a ViewController and a task panel can drive it; commands from
''' either one reach the same handlers.
''' </summary>
Public Class FormViewAlarmsUnacked
    Implements IFormView

    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

    ''' <summary>
    ''' These indexes must match the order in which AddLogEntry fills the cells and the six columns
    ''' created in Load, because the sort keys and the row lookups use them directly.
    ''' </summary>
    Private Const ColumnIndexID As Integer = 0
    Private Const ColumnIndexTimeStamp As Integer = 1
    Private Const ColumnIndexStatusFrom As Integer = 2
    Private Const ColumnIndexStatusTo As Integer = 3
    Private Const ColumnIndexDataSet As Integer = 4
    Private Const ColumnIndexMessage As Integer = 5

    WithEvents m_ctlView As New ViewController(Me)
    ''' <summary>
    ''' The task panel raises the SaveAs, Print, PrintPreview, Ack and AckAll commands, and its
    ''' UnackedEntriesExist flag is kept in step with the row count.
    ''' </summary>
    WithEvents m_frmTaskPanel As New FormPanelAlarmsUnacked

    ''' <summary>
    ''' True while a rebuild is still pending; BuildLog clears it only after a full fill, so a view
    ''' that was hidden is rebuilt the next time it is shown.
    ''' </summary>
    Private m_bBuildLog As Boolean = True
    ''' <summary>
    ''' Starts on the timestamp column, ascending; AddLogEntry and BuildLog re-sort by this column
    ''' and in this direction.
    ''' </summary>
    Private m_iSortLastColumn As Integer = 1
    Private m_bSortAscending As Boolean = True
    ''' <summary>
    ''' When False, the sort handler still cancels the built-in sort but performs none, which lets
    ''' BuildLog add many rows without sorting after each one.
    ''' </summary>
    Private m_bSortEnabled As Boolean = True

    ''' <summary>
    ''' These cell type instances are shared by every row, so the format settings made in Load apply
    ''' to all cells that use them.
    ''' </summary>
    Private m_ctDateTime As New FarPoint.Win.Spread.CellType.DateTimeCellType()
    Private m_ctText As New FarPoint.Win.Spread.CellType.TextCellType()
    Private m_ctNumber As New FarPoint.Win.Spread.CellType.NumberCellType()

    '  Methods
    '  Constructor & Destructor

    Private Sub FormViewAlarmsUnacked_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sht As SheetView
        Dim g As Graphics
        Dim xSize As SizeF

        '  DOCUMENT PRINTER
        '   Name
        docPrinter.DocumentName = Strings.ViewAlarmsUnacked
        '   Margins
        docPrinter.DefaultPageSettings.Margins.Left = 75
        docPrinter.DefaultPageSettings.Margins.Right = 75
        docPrinter.DefaultPageSettings.Margins.Top = 75
        docPrinter.DefaultPageSettings.Margins.Bottom = 75
        '   Orientation
        docPrinter.DefaultPageSettings.Landscape = True

        '  SPREAD
        '   Column count
        sht = sprLog.ActiveSheet
        ' Six columns, one for each ColumnIndex constant.
        sht.ColumnCount = 6
        '   Autosizing
        g = sprLog.CreateGraphics

        ' Widths are measured only when a Graphics object can be created; without one the columns
        ' keep the spreadsheet's default widths.
        If (g IsNot Nothing) Then
            '    Column 0
            With sht.Columns(ColumnIndexID)
                .Label = Strings.AlarmLogColumnID
                '     Use max potential size for autosizing to work
                xSize = g.MeasureString("0000000", sprLog.Font)
                ' Width is 110% of the measured sample text but never below the floor; for
                ' example, a sample measuring 50 px gives 55, while one measuring 30 px gives 33,
                ' which is raised to 40.
                .Width = Math.Max(40.0!, xSize.Width * 1.1!)
            End With
            '    Column 1
            With sht.Columns(ColumnIndexTimeStamp)
                .Label = Strings.AlarmLogColumnDateTime
                '     Use max potential size for autosizing to work
                xSize = g.MeasureString("00/00/0000 00:00:00", sprLog.Font)
                .Width = Math.Max(90.0!, xSize.Width * 1.1!)
            End With
            '    Column 2
            With sht.Columns(ColumnIndexStatusFrom)
                .Label = Strings.AlarmLogColumnFromStatus
                '     Use max potential size for autosizing to work
                xSize = g.MeasureString(AlarmStatuses.FaultWarning.Name, sprLog.Font)
                ' The status column is sized to the FaultWarning status name with no minimum
                ' width.
                .Width = xSize.Width * 1.1!
            End With
            '    Column 3
            With sht.Columns(ColumnIndexStatusTo)
                ' The to-status column copies the from-status width, since both hold the same set
                ' of status names.
                .Label = Strings.AlarmLogColumnToStatus
                '     Use max potential size for autosizing to work
                .Width = sprLog.ActiveSheet.Columns(ColumnIndexStatusFrom).Width
            End With
            '    Column 4
            With sht.Columns(ColumnIndexDataSet)
                .Label = Strings.AlarmLogColumnDataSet
                '     Use max potential size for autosizing to work
                .Width = 350.0!
            End With
            '    Column 5
            With sht.Columns(ColumnIndexMessage)
                .Label = Strings.AlarmLogColumnMessage
                '     Use max potential size for autosizing to work
                .Width = 350.0!
            End With

            ' Second pass: each column is widened if its header label is wider than the width set
            ' above. For example, a label measuring 120 px on a 90 px column gives 132.
            For Each c As FarPoint.Win.Spread.Column In sht.Columns
                If (c IsNot Nothing) Then
                    '     Size
                    xSize = g.MeasureString(c.Label, sprLog.Font)
                    c.Width = Math.Max(c.Width, xSize.Width * 1.1!)
                    '     Alignment
                    c.HorizontalAlignment = CellHorizontalAlignment.Left
                    ' The header cell gets the same left alignment as the data cells.
                    sht.ColumnHeader.Columns(c.Index).HorizontalAlignment = c.HorizontalAlignment
                End If
            Next
            ' The Graphics object from CreateGraphics is disposed here; it is used for measuring
            ' only.
            g.Dispose()
        End If

        ' Printing runs across and then down, and shows column headers but not row headers.
        With sht.PrintInfo
            .PageOrder = PrintPageOrder.OverThenDown
            .ShowColumnHeader = PrintHeader.Show
            .ShowRowHeader = PrintHeader.Hide
            .UseMax = False
        End With

        ' The sheet starts with no rows; BuildLog fills it when the view is shown.
        sprLog.ActiveSheet.RowCount = 0
        sprLog.SetCursor(CursorType.ColumnHeader, Cursors.Arrow)
        sprLog.SetCursor(CursorType.Normal, Cursors.Arrow)
        sprLog.TextTipPolicy = TextTipPolicy.Floating
        sprLog.TextTipDelay = 200

        sht = Nothing

        '  CELL TYPES
        '   Formats
        If (m_ctDateTime IsNot Nothing) Then
            ' The date format follows the current culture's short date with a 24-hour time. For
            ' example, a culture whose pattern is M/d/yyyy gives "M/d/yyyy HH:mm:ss".
            m_ctDateTime.DateTimeFormat = FarPoint.Win.Spread.CellType.DateTimeFormat.UserDefined
            '   Get user defined format from the current regional settings in Windows
            m_ctDateTime.UserDefinedFormat = Application.CurrentCulture.DateTimeFormat.ShortDatePattern & " HH:mm:ss"
            m_ctDateTime.StringTrim = StringTrimming.EllipsisCharacter
        End If
        If (m_ctText IsNot Nothing) Then
            m_ctText.ReadOnly = True
            m_ctText.StringTrim = StringTrimming.EllipsisCharacter
        End If
        If (m_ctNumber IsNot Nothing) Then
            m_ctNumber.DecimalPlaces = 0
            m_ctNumber.StringTrim = StringTrimming.EllipsisCharacter
        End If

        '  Start building the log
        m_bBuildLog = True
        ' Both controls fill the form and only one is visible at a time; the property handler
        ' called next sets which one, using the current value of "alarm_ack_alerts_enable".
        sprLog.Dock = DockStyle.Fill
        lblAlertsDisabledInfo.Dock = DockStyle.Fill

        '  ionid_boards_add_remove
        PropertyMngr_ModifiedProperty(Nothing, New EventArgsProperty("alarm_ack_alerts_enable"))

        '  FILE - SHOW
        If (m_frmTaskPanel IsNot Nothing) Then
            ' The panel is told that the unacked entry view is active.
            m_frmTaskPanel.UnackedEntrySelected = True
        End If

        '  ADD LOG HANDLERS
        AddHandler AlarmServices.AddedUnackedAlarmLogEntry, AddressOf AlarmServices_AddedUnackedAlarmLogEntry
        AddHandler AlarmServices.RemovedUnackedAlarmLogEntry, AddressOf AlarmServices_RemovedUnackedAlarmLogEntry
        '  ionid_boards_add_remove
        AddHandler PropertyManager.ModifiedProperty, AddressOf PropertyMngr_ModifiedProperty

    End Sub

    ''' <summary>
    ''' Removes the three handlers added in Load; the events are raised by shared services, which
    ''' would otherwise keep a reference to this disposed form and keep calling it.
    ''' </summary>
    Private Sub FormViewAlarmsUnacked_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        '  REMOVE LOG HANDLERS
        RemoveHandler AlarmServices.AddedUnackedAlarmLogEntry, AddressOf AlarmServices_AddedUnackedAlarmLogEntry
        RemoveHandler AlarmServices.RemovedUnackedAlarmLogEntry, AddressOf AlarmServices_RemovedUnackedAlarmLogEntry
        '  ionid_boards_add_remove
        RemoveHandler PropertyManager.ModifiedProperty, AddressOf PropertyMngr_ModifiedProperty

    End Sub

    '  Input Handlers
    Private Sub sprLog_CellDoubleClick(ByVal sender As Object, ByVal e As CellClickEventArgs) Handles sprLog.CellDoubleClick

        ' A double-click on a data cell acknowledges the active row; clicks on header cells are
        ' ignored.
        If ((e IsNot Nothing) AndAlso (Not e.ColumnHeader) AndAlso (Not e.RowHeader)) Then
            m_frmTaskPanel_CommandAck(Me, EventArgs.Empty)
        End If

    End Sub

    Private Sub sprLog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles sprLog.KeyDown

        ' Enter is marked handled so the spreadsheet does not also use it, for example to move the
        ' active cell.
        If ((e IsNot Nothing) AndAlso (e.KeyCode = Windows.Forms.Keys.Enter)) Then
            e.Handled = True
            m_frmTaskPanel_CommandAck(Me, EventArgs.Empty)
        End If

    End Sub

    Private Sub sprLog_CellClick(ByVal sender As Object, ByVal e As CellClickEventArgs) Handles sprLog.CellClick

        ' Clicking the same header again reverses the direction, while a new column keeps the
        ' current direction. From the start state (column 1, ascending), a click on column 1 gives
        ' descending, and a following click on column 4 sorts column 4 descending.
        If ((e IsNot Nothing) AndAlso (e.ColumnHeader)) Then
            If ((m_iSortLastColumn = e.Column)) Then
                m_bSortAscending = Not (m_bSortAscending)
            End If
            m_iSortLastColumn = e.Column
            ' The sort request is handled by sprLog_AutoSortingColumn, which replaces the built-in
            ' sort.
            sprLog.ActiveSheet.AutoSortColumn(e.Column)
        End If

    End Sub

    ''' <summary>
    ''' Always cancels the built-in auto-sort and, when sorting is enabled, sorts every row with a
    ''' key list built here and sets the header indicators to match.
    ''' </summary>
    Private Sub sprLog_AutoSortingColumn(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.AutoSortingColumnEventArgs) _
        Handles sprLog.AutoSortingColumn

        Dim xSortInfo As SortInfo()

        '  A filter restricts the rows in the SpreadSheet to only sort the limited qty of rows &  NOt  
        '  the db query. As such, the sort really won't be working just on the DB query anymore.
        If ((e IsNot Nothing) AndAlso (e.Sheet IsNot Nothing)) Then
            '  Always perform the manual sort
            e.Cancel = True
            '  Only sort if enabled
            If (m_bSortEnabled) Then
                ' Only the sorted column shows an indicator, with an arrow that matches
                ' m_bSortAscending; all other columns are cleared.
                For Each c As FarPoint.Win.Spread.Column In e.Sheet.ColumnHeader.Columns
                    If (c IsNot Nothing) Then
                        If ((c.Index = e.Column)) Then
                            '    Column is selected for sorting, init indicator
                            If (m_bSortAscending) Then
                                c.SortIndicator = FarPoint.Win.Spread.Model.SortIndicator.Ascending
                            Else
                                c.SortIndicator = FarPoint.Win.Spread.Model.SortIndicator.Descending
                            End If
                            c.ShowSortIndicator = True
                        Else
                            '    Else, column is not selected for sorting, clear indicator
                            c.SortIndicator = FarPoint.Win.Spread.Model.SortIndicator.None
                            c.ShowSortIndicator = False
                        End If
                    End If
                Next
                '   Sort
                Select Case e.Column
                    ' The keys fall back to timestamp, then ID. Column 4 gives keys [4, 1, 0],
                    ' column 1 gives [1, 0], and column 0 gives [0]. All keys use the same
                    ' direction.
                    Case ColumnIndexID
                        '    ID - not really meaningful, but could be usefull, use as primary sort key
                        ReDim xSortInfo(0)
                        xSortInfo(0) = New SortInfo(ColumnIndexID, m_bSortAscending)
                    Case ColumnIndexTimeStamp
                        '    Time - primary sort key is the column selected for sorting
                        ReDim xSortInfo(1)
                        xSortInfo(0) = New SortInfo(ColumnIndexTimeStamp, m_bSortAscending)
                        xSortInfo(1) = New SortInfo(ColumnIndexID, m_bSortAscending)
                    Case Else
                        '    Generic column
                        ReDim xSortInfo(2)
                        '     Primary sort key is the column selected for sorting
                        xSortInfo(0) = New SortInfo(e.Column, m_bSortAscending)
                        '     Secondary sort key is time, then id
                        xSortInfo(1) = New SortInfo(ColumnIndexTimeStamp, m_bSortAscending)
                        xSortInfo(2) = New SortInfo(ColumnIndexID, m_bSortAscending)
                End Select
                ' Sorts the whole sheet, from row 0 through RowCount rows.
                e.Sheet.SortRows(0, e.Sheet.RowCount, xSortInfo)
            End If
        End If

    End Sub

    '  View Controller Handlers
    Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView

        ' New, Setup and Delete are sent with False, and SaveAs, Print and PrintPreview with True,
        ' each time the view is shown.
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.[New], False))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, False))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, False))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, True))

        ' The rebuild runs only if one is still pending, either from Load or from an earlier call
        ' made while the form was hidden.
        If (m_bBuildLog) Then
            BuildLog()
        End If

    End Sub

    '  Excel
    Private Sub m_ctlView_CommandSaveAs(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandSaveAs

        If (dlgSaveAs IsNot Nothing) Then
            dlgSaveAs.Filter = Strings.DataTableSaveAsFilter

            If (dlgSaveAs.ShowDialog() = DialogResult.OK) Then
                If (dlgSaveAs.FileName.Length > 0) Then
                    Dim xCulture As String

                    Select Case dlgSaveAs.FilterIndex
                        Case 2 'Comma separated csv
                            ' The list separator is a comma, unless the culture uses a comma as
                            ' its decimal separator; then it is a semicolon. For example, a
                            ' culture with a "," decimal mark gives ";".
                            xCulture = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator
                            xCulture = Eval.IIf(Not (xCulture.Equals(",")), ",", ";")
                            With sprLog.ActiveSheet
                                Try
                                    ' Exports every row and column with no headers, one line per
                                    ' row, and uses a double quote as the text qualifier.
                                    .SaveTextFileRange(0, 0, .RowCount, .ColumnCount, dlgSaveAs.FileName,
                                                       True, Model.IncludeHeaders.None, Environment.NewLine, xCulture, """")
                                Catch ex As Exception
                                    '  Handle files unable to overwrite
                                    MessageBox.Show(ex.Message, MessageBoxType.Error)
                                End Try
                            End With
                        Case Else 'xml or xlsx
                            With sprLog.ActiveSheet
                                ' Row headers are shown and protection is lifted only for the
                                ' Excel save. They are set back below whether or not the save
                                ' fails, because the exception is caught inside this block.
                                .RowHeaderVisible = True
                                .Protect = False
                                Try
                                    If (docPrinter.PrinterSettings.IsValid) Then
                                        '  Notice if no printer installed, default printer settings are used - use A4 Portrait
                                        docPrinter.CopySettingsTo(sprLog.ActiveSheet)
                                        ' The page settings of a valid printer are copied into the
                                        ' sheet first, and any "/n" sequences are removed from the
                                        ' copied footer.
                                        .PrintInfo.Footer = .PrintInfo.Footer.Replace("/n", String.Empty)
                                    End If
                                    sprLog.SaveExcel(dlgSaveAs.FileName)
                                Catch ex As Exception
                                    MessageBox.Show(ex.Message, MessageBoxType.Error)
                                End Try
                                ' The sheet always returns to hidden row headers and protected
                                ' state, whatever it was before the export.
                                .RowHeaderVisible = False
                                .Protect = True
                            End With
                    End Select
                End If
            End If
        End If

    End Sub

    '  Print handles
    Private Sub m_ctlView_CommandPrint(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandPrint
        ' The print dialog is queued with BeginInvoke, so it opens after the current command
        ' handler has returned.
        Me.BeginInvoke(New MethodInvoker(AddressOf ShowPrintDialog))
    End Sub

    '  Print preview handles
    Private Sub m_ctlView_CommandPrintPreview(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandPrintPreview
        ' Preview needs a valid printer; otherwise the user gets a warning and nothing is shown.
        If Not (docPrinter.PrinterSettings.IsValid) Then
            MessageBox.Show(Strings.PrintingNoPrinterInstalled, MessageBoxType.Warning)
            Return
        End If

        With docPrinter
            .Font = sprLog.Font
            ' The preview works on a clone of the sheet, so the live sheet is not changed while it
            ' is shown.
            .Spreadsheet = .CreateCloneFrom(sprLog.ActiveSheet)
            '  Use spreadsheet page setup form
            Using xFrm As New FormPrintPreviewSpreadsheet With {.Document = docPrinter}
            xFrm.ShowDialog()
            End Using
            ' Page setup changes made in the preview are copied back to the live sheet. The clone
            ' is then disposed and detached so the next print or preview starts fresh.
            .CopySettingsTo(sprLog.ActiveSheet)
            .Spreadsheet.Dispose()
            .Spreadsheet = Nothing
        End With
    End Sub

    '  Task Panel Handlers
    Private Sub m_frmTaskPanel_CommandSaveAs(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandSaveAs
        ' Task panel commands are forwarded to the view controller handlers, so both paths behave
        ' the same.
        m_ctlView_CommandSaveAs(sender, e)
    End Sub

    '  Print handles
    Private Sub m_frmTaskPanel_CommandPrint(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandPrint
        m_ctlView_CommandPrint(sender, e)
    End Sub


    Private Sub m_frmTaskPanel_CommandPrintPreview(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandPrintPreview
        m_ctlView_CommandPrintPreview(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandAck(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandAck

        Dim xEntry As AlarmLogEntry = Nothing

        '  Get entry to acknowledge (per id)
        Try
            ' The entry comes from the Tag of column 0 of the active row. A missing row, cell or
            ' tag returns at once, with no warning shown.
            If sprLog.ActiveSheet.ActiveRow Is Nothing Then Return
            Dim xCell As FarPoint.Win.Spread.Cell = sprLog.ActiveSheet.Cells(sprLog.ActiveSheet.ActiveRowIndex, 0)
            If xCell Is Nothing Then Return
            If xCell.Tag Is Nothing Then Return
            xEntry = DirectCast(xCell.Tag, AlarmLogEntry)
        Catch ex As Exception
            ' A failed read, such as a Tag that is not an AlarmLogEntry, is logged and then
            ' treated as no selection by the check below.
            Logging.DiagnosticServices.Log(ex)
        End Try

        If (xEntry Is Nothing) Then
            MessageBox.Show(Strings.ErrorAlarmAckMustSelectLogEntry, MessageBoxType.Warning)
            Return
        End If

        '  Security authorization
        If (SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.PowerUser)) Then

            ' The acknowledge dialog opens only if the current user passes the PowerUser authority
            ' check.
            Using xFrm As New FormAlarmAck
            If (xFrm IsNot Nothing) Then
                '   Pass entry to form
                xFrm.AlarmLogEntry = xEntry
                xFrm.ShowDialog()
            End If
            End Using

        End If

    End Sub

    Private Sub m_frmTaskPanel_CommandAckAll(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandAckAll

        ' The first unacked entry serves only as the subject of the comment dialog. If there is
        ' none, the user is told there is nothing to acknowledge.
        Dim xEntry As AlarmLogEntry = AlarmServices.UnackedAlarmLogEntries.Cast(Of AlarmLogEntry)().FirstOrDefault()

        If (xEntry Is Nothing) Then
            MessageBox.Show(Strings.ErrorAlarmAckNothingToAck, MessageBoxType.Information)
            Return
        ElseIf (Not MessageBox.Show(Strings.MessageAlarmAckOkToAckAll, MessageBoxType.YesNo) = DialogResult.Yes) Then
            Return
        End If

        '  Security authorization
        If (SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.PowerUser)) Then
            '  Ack all unacked entries, use comment from first entry
            Using xFrmAck As New FormAlarmAck()
            If (xFrmAck IsNot Nothing) Then
                '   Dialog to get comment
                xFrmAck.AlarmLogEntry = xEntry
                ' If the dialog is cancelled, no entries are written.
                If (xFrmAck.ShowDialog() = DialogResult.OK) Then
                    If (xEntry.Acknowledgements IsNot Nothing) Then
                        ' The message of the first entry's first acknowledgement becomes the
                        ' comment written to every unacked entry. The collection is copied with
                        ' ToList before the loop, so the writes do not run over the live
                        ' collection.
                        Dim xAck As AlarmAck = xEntry.Acknowledgements(0)
                        If (xAck IsNot Nothing) Then
                            '   Write ack against each entry with comment
                            For Each xUnacked As AlarmLogEntry In AlarmServices.UnackedAlarmLogEntries.Cast(Of AlarmLogEntry)().ToList()
                                If (xUnacked IsNot Nothing) Then
                                    AlarmAckWriter.Write(xUnacked, xAck.Message, Nothing)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            End Using
        End If

    End Sub

    '  Alarm Log Handlers
    Private Sub AlarmServices_AddedUnackedAlarmLogEntry(ByVal sender As Object, ByVal e As EventArgsAlarmLogEntry)

        ' Events without an entry are ignored; otherwise the new entry is appended and the sheet
        ' re-sorted by AddLogEntry.
        If ((e IsNot Nothing) AndAlso (e.AlarmLogEntry IsNot Nothing)) Then
            AddLogEntry(e.AlarmLogEntry)
        End If

    End Sub

    Private Sub AlarmServices_RemovedUnackedAlarmLogEntry(ByVal sender As Object, ByVal e As EventArgsAlarmLogEntry)
        Dim xCell As FarPoint.Win.Spread.Cell

        ' Rows are scanned from the bottom up, comparing the ID of each row's tagged entry with
        ' the removed entry. Only the first match is removed.
        If ((e IsNot Nothing) AndAlso (e.AlarmLogEntry IsNot Nothing)) Then
            '  Search for row that contains entry and delete, also update form task pane
            For x As Integer = sprLog.ActiveSheet.RowCount - 1 To 0 Step -1
                xCell = sprLog.ActiveSheet.Cells(x, ColumnIndexID)
                If ((xCell IsNot Nothing) AndAlso (xCell.Tag IsNot Nothing) _
                        AndAlso (CType(xCell.Tag, AlarmLogEntry).ID = e.AlarmLogEntry.ID)) Then
                    ' After the removal, the panel's UnackedEntriesExist flag is set from the
                    ' remaining row count, so it becomes False when the last row goes.
                    sprLog.ActiveSheet.RemoveRows(x, 1)
                    If (m_frmTaskPanel Is Nothing) Then Exit For
                    m_frmTaskPanel.UnackedEntriesExist = (sprLog.ActiveSheet.Rows.Count > 0)
                    Exit For
                End If
            Next
        End If

    End Sub

    Private Sub PropertyMngr_ModifiedProperty(ByVal sender As Object, ByVal e As EventArgsProperty)

        ' Only the "alarm_ack_alerts_enable" key is handled; all other property changes are
        ' ignored.
        If ((e IsNot Nothing) AndAlso (e.Key IsNot Nothing) AndAlso (e.Key.Equals("alarm_ack_alerts_enable"))) Then
            ' True is passed as the fallback, so the spreadsheet is shown and the info label
            ' hidden unless the property says otherwise.
            Dim xEnable As Boolean = PropertyManager.Get(e.Key, True)
            sprLog.Visible = xEnable
            lblAlertsDisabledInfo.Visible = Not xEnable
        End If

    End Sub

    '  Properties
    Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Exposes the task panel through the IFormView interface; it is the same instance whose
    ''' commands this form handles.
    ''' </summary>
    Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
        Get
            Return m_frmTaskPanel
        End Get
    End Property


    '  Support Methods
    Private Sub AddLogEntry(ByVal entry As AlarmLogEntry)

        ' Appends one row for the entry, fills all six columns, stores the entry for later lookup,
        ' and re-sorts the sheet.
        If (entry IsNot Nothing) Then

            Dim iID As UInteger
            Dim iRow As Integer
            Dim sht As SheetView = sprLog.ActiveSheet

            ' The new row index is the old row count; for example, with 3 rows the entry goes into
            ' row 3 and RowCount becomes 4.
            iRow = sht.RowCount
            sht.RowCount += 1

            '  Color exclusively by status
            If (Not (entry.AlarmStatus.Equals(AlarmStatuses.None))) Then
                ' Rows whose status is not None take their text color from that status; None rows
                ' keep the default color.
                sht.Rows(iRow).ForeColor = entry.AlarmStatus.Colors.ControlText
            End If
            ' Every cell in the row is locked, so the sheet stays read-only.
            sht.Cells(iRow, 0, iRow, sht.ColumnCount - 1).Locked = True
            '  Id is 8-digit hex value (max)
            iID = BitConverter.ToUInt32(BitConverter.GetBytes(entry.ID), 0)
            '  Save entry in tag for this column
            sht.Cells(iRow, 0).Tag = entry
            ' The ID cell holds the entry object, which the acknowledge and remove handlers read
            ' back. Its value is the first four bytes of the entry's ID read as an unsigned 32-bit
            ' number and stored as a Double, so the cell never holds a negative value.
            sht.Cells(iRow, 0).CellType = m_ctText
            sht.Cells(iRow, 0).Value = Convert.ToDouble(Convert.ToDouble(iID))
            sht.Cells(iRow, 1).CellType = m_ctDateTime
            sht.Cells(iRow, 1).Value = entry.TimeStamp
            sht.Cells(iRow, 2).CellType = m_ctText
            sht.Cells(iRow, 2).Text = entry.LastAlarmStatus.Name
            sht.Cells(iRow, 3).CellType = m_ctText
            sht.Cells(iRow, 3).Text = entry.AlarmStatus.Name
            sht.Cells(iRow, 4).CellType = m_ctText
            sht.Cells(iRow, 4).Text = entry.DataSetName()
            sht.Cells(iRow, 5).CellType = m_ctText
            sht.Cells(iRow, 5).Text = entry.Message

            ' Each added row triggers a re-sort by the last column. During BuildLog this call does
            ' nothing because sorting is disabled there.
            sht.AutoSortColumn(m_iSortLastColumn)
            sht = Nothing
            If (m_frmTaskPanel IsNot Nothing) Then
                m_frmTaskPanel.UnackedEntriesExist = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Clears the sheet and refills it from all current unacked entries, with a single sort at the
    ''' end. It does nothing while the form is hidden.
    ''' </summary>
    Private Sub BuildLog()

        Dim xLogEntry As AlarmLogEntry

        '  UI responsiveness
        If Not (Me.Visible) Then
            ' A hidden form only marks the rebuild as pending; ShowedView runs it later.
            m_bBuildLog = True
            Return
        End If

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' The panel is told there are no entries until AddLogEntry adds the first row again.
        sprLog.ActiveSheet.RowCount = 0
        If (m_frmTaskPanel IsNot Nothing) Then
            m_frmTaskPanel.UnackedEntriesExist = False
        End If

        ' Layout is suspended and sorting disabled while the rows are added, so the sort runs once
        ' rather than once per row.
        sprLog.SuspendLayout()
        '   Sort performance
        m_bSortEnabled = False
        For Each xLogEntry In AlarmServices.UnackedAlarmLogEntries
            If (xLogEntry IsNot Nothing) Then
                AddLogEntry(xLogEntry)
            End If
        Next
        ' Sorting is turned back on before the single sort that follows, otherwise that sort would
        ' do nothing as well.
        m_bSortEnabled = True
        '   Perform just one sort
        sprLog.ActiveSheet.AutoSortColumn(m_iSortLastColumn)
        sprLog.ResumeLayout()

        ' Cleared only after a complete fill, so a later ShowedView does not rebuild again.
        m_bBuildLog = False

        Me.Cursor = System.Windows.Forms.Cursors.Arrow

    End Sub

    ''' <summary>
    ''' Prints only after the dialog returns OK. A clone of the sheet starts at the current page of
    ''' sprLog, is printed by a progress form that opens, prints and closes itself, and its settings
    ''' are then copied back to the live sheet before the clone is disposed.
    ''' </summary>
    Private Sub ShowPrintDialog()
        With dlgPrint
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                With docPrinter
                    .Font = sprLog.Font
                    .Spreadsheet = Nothing
                    .Spreadsheet = .CreateCloneFrom(sprLog.ActiveSheet)
                    ' The print starts from the page that sprLog is currently showing.
                    .SetCurrentPageFrom(sprLog)
                    Dim xFrmPrint As New FormPrintProgress With {.Document = docPrinter, .PrintOnShow = True, .CloseOnEndPrint = True}
                    xFrmPrint.ShowDialog()
                    xFrmPrint.Dispose()
                    .CopySettingsTo(sprLog.ActiveSheet)
                    .Spreadsheet.Dispose()
                    .Spreadsheet = Nothing
                End With
            End If
        End With
    End Sub
End Class
End Namespace
