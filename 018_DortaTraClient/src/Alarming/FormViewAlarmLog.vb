' Shows the alarm log in a Spread sheet and keeps it current while the form is visible. BuildLog
' clears the sheet, reads entries for a time range from an AlarmLogReader and adds one row per
' entry through AddLogEntry. The time range is rolling or fixed, taken from the shared
' ConfigAlarmLog. A timer rebuilds the sheet periodically, and AlarmServices events either shorten
' that timer, rebuild at once, or patch acknowledgement cells in place. Commands from the view
' controller and the task panel go to the same handlers for setup, save, print, preview and
' acknowledgement, and the timer is stopped around each modal dialog so a rebuild cannot replace
' rows underneath it.
Imports Bribelio.DortaTra.Service.Alarming
Imports DortaTra.Client.Printing
Imports DortaTra.Client.Security
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Alarming
Imports DortaTra.Database.Extensions
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.Alarming
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model
Imports DortaTra.WinForms
Imports Logging
Imports Security

Namespace Alarming
''' <summary>
''' The IFormView members let the host reach the controller, the form and the task panel, and the
''' host learns through UpdateCommand which of its commands this view supports.
''' </summary>
Public Class FormViewAlarmLog
    Implements IFormView

#Region " Public Events "

    ''' <summary>
    ''' Raised only from ShowedView, once per command type, to enable or disable the host's command
    ''' for this view.
    ''' </summary>
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

#End Region

#Region " Private Constants "

    ''' <summary>
    ''' These indexes must match the nine columns laid out in Load, which sets ColumnCount to 9 so
    ''' that indexes 0 through 8 exist. The ID column's cell Tag carries the AlarmLogEntry object
    ''' for its row, and the ack handlers look entries up there.
    ''' </summary>
    Private Const ColumnIndexID As Integer = 0
    Private Const ColumnIndexTimeStamp As Integer = 1
    Private Const ColumnIndexStatusFrom As Integer = 2
    Private Const ColumnIndexStatusTo As Integer = 3
    Private Const ColumnIndexDataSet As Integer = 4
    Private Const ColumnIndexMessage As Integer = 5
    Private Const ColumnIndexAckedOn As Integer = 6
    Private Const ColumnIndexAckedBy As Integer = 7
    Private Const ColumnIndexAckMessage As Integer = 8

#End Region

#Region " Private Read-Write Properties "

    ''' <summary>
    ''' Created with this form as its owner; its ShowedView and Command events are handled in the
    ''' menu region below.
    ''' </summary>
    Private WithEvents m_ctlView As ViewController = New ViewController(Me)

    ''' <summary>
    ''' The panel's commands are forwarded one-to-one to the same handlers the view controller uses,
    ''' so both entry points behave identically.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As FormPanelAlarmLog = New FormPanelAlarmLog

#End Region

#Region " Private Data Members "

    ''' <summary>
    ''' Load gives this object to the task panel, and the setup command gives it to the setup
    ''' dialog. Its IsRolling, RollingDuration, StartTime and EndTime values decide which rows
    ''' BuildLog and RemoveOldEvents keep.
    ''' </summary>
    Private m_cfgLog As ConfigAlarmLog = New ConfigAlarmLog

    ''' <summary>
    ''' BuildLog sets this to True when it is skipped because the form is hidden, and sets it to
    ''' False after a completed build.
    ''' </summary>
    Private m_bBuildLog As Boolean = True

    ''' <summary>
    ''' Index 1 is ColumnIndexTimeStamp, so the log starts sorted by time. Because a header click
    ''' toggles direction only when the same column is clicked again, the first click on the time
    ''' header flips the initial ascending order to descending.
    ''' </summary>
    Private m_iSortLastColumn As Integer = 1
    Private m_bSortAscending As Boolean = True
    ''' <summary>
    ''' While this is False, every AutoSortColumn call ends in a cancelled sort with no reordering.
    ''' BuildLog uses this so that the per-row sort inside AddLogEntry is skipped and one sort runs
    ''' at the end.
    ''' </summary>
    Private m_bSortEnabled As Boolean = True

    ''' <summary>
    ''' These three cell type instances are shared by every cell of their kind, so the formats set
    ''' once in Load apply to all rows added later.
    ''' </summary>
    Private m_ctDateTime As New DateTimeCellType
    Private m_ctText As New TextCellType
    Private m_ctNumber As New NumberCellType

#End Region

#Region " Construction "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

#Region " Form Control Methods "

    Private Sub FormViewAlarmLog_Load(sender As Object,
                                      e As EventArgs) _
            Handles MyBase.Load

        'Setup the task panel
        If m_frmTaskPanel IsNot Nothing Then
            ' Gives the task panel the same config object the view uses, so the panel and the view
            ' read the same settings.
            m_frmTaskPanel.Config = m_cfgLog
        End If

        'Setup the printing document
        docPrinter.DocumentName = Strings.ViewAlarmLog
        ' All four page margins get the same value and the page is set to landscape. These
        ' defaults are the page settings the print, preview and Excel paths copy from docPrinter.
        docPrinter.DefaultPageSettings.Margins.Left = 75
        docPrinter.DefaultPageSettings.Margins.Right = 75
        docPrinter.DefaultPageSettings.Margins.Top = 75
        docPrinter.DefaultPageSettings.Margins.Bottom = 75
        docPrinter.DefaultPageSettings.Landscape = True

        'Setup the spreadsheet
        Dim g As Graphics
        With sprLog.ActiveSheet
            ' Exactly nine columns, one per ColumnIndex constant. Adding a column means raising
            ' this count and adding a constant.
            .ColumnCount = 9
            ' The Graphics object is used only to measure text for column widths and is disposed
            ' once all columns are sized. If it cannot be created, labels and widths keep their
            ' defaults.
            g = sprLog.CreateGraphics
            If g IsNot Nothing Then

                With .Columns(ColumnIndexID)
                    .Label = Strings.AlarmLogColumnId
                    ' The width fits a seven-digit ID plus 10%, with a floor of 40. For example,
                    ' if "0000000" measures 50, the width becomes max(40, 55) = 55.
                    Dim sz As SizeF = g.MeasureString("0000000", sprLog.Font)
                    .Width = Math.Max(40.0!, sz.Width * 1.1!)
                End With

                With .Columns(ColumnIndexTimeStamp)
                    .Label = Strings.AlarmLogColumnDateTime
                    ' Sized from a sample date-time string plus 10%, with a floor of 90, so
                    ' formatted timestamps fit without ellipsis in most cultures.
                    Dim sz As SizeF = g.MeasureString("00/00/0000 00:00:00", sprLog.Font)
                    .Width = Math.Max(90.0!, sz.Width * 1.1!)
                End With

                With .Columns(ColumnIndexStatusFrom)
                    .Label = Strings.AlarmLogColumnFromStatus
                    ' The width is the measured name of the FaultWarning status with no padding.
                    ' The To column copies this width so both status columns line up.
                    .Width = g.MeasureString(AlarmStatuses.FaultWarning.Name, sprLog.Font).Width
                End With

                With .Columns(ColumnIndexStatusTo)
                    .Label = Strings.AlarmLogColumnToStatus
                    ' This reads the From column's width after it has been set, so the From column
                    ' must be configured before this one.
                    .Width = sprLog.ActiveSheet.Columns(ColumnIndexStatusFrom).Width
                End With

                With .Columns(ColumnIndexDataSet)
                    .Label = Strings.AlarmLogColumnDataSet
                    .Width = 350.0!
                End With

                With .Columns(ColumnIndexMessage)
                    .Label = Strings.AlarmLogColumnMessage
                    .Width = 350.0!
                End With

                With .Columns(ColumnIndexAckedOn)
                    .Label = Strings.AlarmLogColumnAckedOn
                    ' Ack times use the same DateTime cell type as the timestamps, so this column
                    ' copies the timestamp width.
                    .Width = sprLog.ActiveSheet.Columns(ColumnIndexTimeStamp).Width
                End With

                With .Columns(ColumnIndexAckedBy)
                    .Label = Strings.AlarmLogColumnAckedBy
                    .Width = 100.0!
                End With

                With .Columns(ColumnIndexAckMessage)
                    .Label = Strings.AlarmLogColumnAckMessage
                    .Width = 200.0!
                End With

                ' A second pass widens any column whose header label is wider than the column, and
                ' centers both the cells and the header. For example, a 100-wide column whose
                ' label measures 120 becomes 132, while a 350 column with an 80 label stays at
                ' 350.
                For Each c As Column In .Columns
                    If c IsNot Nothing Then
                        Dim sz As SizeF = g.MeasureString(c.Label, sprLog.Font)
                        c.Width = Math.Max(c.Width, sz.Width * 1.1!)
                        c.HorizontalAlignment = CellHorizontalAlignment.Center
                        ' The header is a separate column collection, so its alignment has to be
                        ' copied from the data column.
                        .ColumnHeader.Columns(c.Index).HorizontalAlignment = c.HorizontalAlignment
                    End If
                Next

                g.Dispose()
            End If

            ' Pages print across and then down, with column headers but without row numbers.
            With .PrintInfo
                .PageOrder = PrintPageOrder.OverThenDown
                .ShowColumnHeader = PrintHeader.Show
                .ShowRowHeader = PrintHeader.Hide
                .UseMax = False
            End With

            ' The sheet starts empty; rows are added only by BuildLog through AddLogEntry.
            sprLog.ActiveSheet.RowCount = 0

            ' Rows are locked in AddLogEntry, so the locked-cell cursor is the one normally shown.
            ' Both cursors are set to an arrow so the sheet does not show an edit cursor.
            sprLog.SetCursor(FarPoint.Win.Spread.CursorType.LockedCell, Cursors.Arrow)
            sprLog.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Arrow)
            ' Fixed text tips show the full contents of cells that ellipsis trimming cuts short,
            ' appearing after a 200 delay.
            sprLog.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed
            sprLog.TextTipDelay = 200
        End With

        'Setup cell formats
        If m_ctDateTime IsNot Nothing Then
            ' Combines the culture's short date pattern with a 24-hour time. Under an en-US
            ' culture this gives "M/d/yyyy HH:mm:ss".
            m_ctDateTime.DateTimeFormat = FarPoint.Win.Spread.CellType.DateTimeFormat.UserDefined
            m_ctDateTime.UserDefinedFormat = Application.CurrentCulture.DateTimeFormat.ShortDatePattern & " HH:mm:ss"
            m_ctDateTime.StringTrim = StringTrimming.EllipsisCharacter
        End If
        If m_ctText IsNot Nothing Then
            ' The text cells are read-only and trimmed with an ellipsis.
            m_ctText.ReadOnly = True
            m_ctText.StringTrim = StringTrimming.EllipsisCharacter
        End If
        If m_ctNumber IsNot Nothing Then
            ' IDs are stored as Double in AddLogEntry, so zero decimal places makes them show as
            ' whole numbers.
            m_ctNumber.DecimalPlaces = 0
            m_ctNumber.StringTrim = StringTrimming.EllipsisCharacter
        End If

        ' The first timer tick performs the first build after the designer's interval has elapsed.
        ' The tick handler then switches the interval to one minute.
        m_bBuildLog = True
        timUpdate.Start()
        ' These are shared events, so they hold a reference to this form until the handlers are
        ' removed in Disposed.
        AddHandler AlarmServices.AddedAlarmLogEntry, AddressOf AlarmServices_AddedAlarmLogEntry
        AddHandler AlarmServices.AckedAlarmLogEntry, AddressOf AlarmServices_AckedAlarmLogEntry
        AddHandler AlarmServices.RemovedAlarmLogEntries, AddressOf AlarmServices_RemovedAlarmLogEntries
    End Sub

    ''' <summary>
    ''' Detaches from the shared AlarmServices events so they stop calling into a disposed form.
    ''' </summary>
    Private Sub FormViewAlarmLog_Disposed(sender As Object,
                                         e As EventArgs) _
            Handles MyBase.Disposed

        RemoveHandler AlarmServices.AddedAlarmLogEntry, AddressOf AlarmServices_AddedAlarmLogEntry
        RemoveHandler AlarmServices.AckedAlarmLogEntry, AddressOf AlarmServices_AckedAlarmLogEntry
        RemoveHandler AlarmServices.RemovedAlarmLogEntries, AddressOf AlarmServices_RemovedAlarmLogEntries
    End Sub

    ''' <summary>
    ''' Double-clicking a data cell opens the acknowledgement dialog for the active row. Header
    ''' double-clicks are ignored so they only sort.
    ''' </summary>
    Private Sub sprLog_CellDoubleClick(sender As Object,
                                       e As CellClickEventArgs) _
            Handles sprLog.CellDoubleClick
        If e IsNot Nothing Then
            If Not e.ColumnHeader AndAlso Not e.RowHeader Then
                'Display the ack dialog
                m_frmTaskPanel_CommandAck(Me, EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter opens the acknowledgement dialog. Setting Handled stops the sheet from also running
    ''' its own Enter behaviour.
    ''' </summary>
    Private Sub sprLog_KeyDown(sender As Object,
                               e As KeyEventArgs) _
            Handles sprLog.KeyDown
        If e IsNot Nothing Then
            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                'Display the ack dialog
                m_frmTaskPanel_CommandAck(Me, EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A header click toggles the direction only when it repeats the last sorted column; a new
    ''' column keeps the current direction. AutoSortColumn then raises AutoSortingColumn, which
    ''' performs the actual sort.
    ''' </summary>
    Private Sub sprLog_CellClick(sender As Object,
                                       e As CellClickEventArgs) _
            Handles sprLog.CellClick
        If e IsNot Nothing Then
            If e.ColumnHeader Then
                If m_iSortLastColumn = e.Column Then
                    m_bSortAscending = Not m_bSortAscending
                End If
                m_iSortLastColumn = e.Column
                sprLog.ActiveSheet.AutoSortColumn(e.Column)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The built-in single-column sort is always cancelled and replaced by a multi-key sort in
    ''' which every key uses the same direction. When m_bSortEnabled is False, nothing is sorted at
    ''' all.
    ''' </summary>
    Private Sub sprLog_AutoSortingColumn(sender As Object,
                                        e As AutoSortingColumnEventArgs) _
            Handles sprLog.AutoSortingColumn
        If e IsNot Nothing Then
            If e.Sheet IsNot Nothing Then
                'Prevent the auto sort
                e.Cancel = True
                'Sort manually for a secondary sort
                If m_bSortEnabled Then
                    'Set sort indicators
                    For Each c As Column In e.Sheet.ColumnHeader.Columns
                        ' Only the sorted column shows an indicator, and it reflects
                        ' m_bSortAscending. Every other header has its indicator cleared.
                        If c IsNot Nothing Then
                            If c.Index = e.Column Then
                                If m_bSortAscending Then
                                    c.SortIndicator = FarPoint.Win.Spread.Model.SortIndicator.Ascending
                                Else
                                    c.SortIndicator = FarPoint.Win.Spread.Model.SortIndicator.Descending
                                End If
                                c.ShowSortIndicator = True
                            Else
                                c.SortIndicator = FarPoint.Win.Spread.Model.SortIndicator.None
                                c.ShowSortIndicator = False
                            End If
                        End If
                    Next
                    'Set secondary sorts
                    ' Note: By default an alarm log entry with multiple acknowledgments
                    '   should return only the latest acknowledgment. The latest
                    '   acknowledgement is always the first acknowledgment in the
                    '   sorted history.
                    Dim siSort As SortInfo()
                    ' The ID column sorts alone; the time column breaks ties by ID; any other
                    ' column breaks ties by time and then by ID. For example, sorting descending
                    ' by Acked By groups rows by user, puts the newest timestamp first within each
                    ' user, and puts the higher ID first for equal times.
                    Select Case e.Column
                        Case ColumnIndexID
                            ReDim siSort(0)
                            siSort(0) = New SortInfo(ColumnIndexID, m_bSortAscending) 'Sort sort column
                        Case ColumnIndexTimeStamp
                            ReDim siSort(1)
                            siSort(0) = New SortInfo(ColumnIndexTimeStamp, m_bSortAscending) 'Sort sort column
                            siSort(1) = New SortInfo(ColumnIndexID, m_bSortAscending) 'Secondary sort by entry id
                        Case Else
                            ReDim siSort(2)
                            siSort(0) = New SortInfo(e.Column, m_bSortAscending) 'Sort sort column
                            siSort(1) = New SortInfo(ColumnIndexTimeStamp, m_bSortAscending) 'Secondary sort by timestamp
                            siSort(2) = New SortInfo(ColumnIndexID, m_bSortAscending) 'Tertiary sort by entry id
                    End Select
                    ' Sorts every row of the sheet, from row 0 for RowCount rows.
                    e.Sheet.SortRows(0, e.Sheet.RowCount, siSort)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds only while the form is visible; hidden ticks just reset the interval. The timer is
    ''' stopped during the rebuild and restarted after the Try block, so it restarts even when the
    ''' rebuild throws, and the exception is logged.
    ''' </summary>
    Private Sub timUpdate_Tick(sender As Object,
                               e As EventArgs) _
        Handles timUpdate.Tick
        If m_cfgLog IsNot Nothing Then
            ' Any shorter interval set by AddedAlarmLogEntry lasts for one tick only. For example,
            ' a new entry sets 5000, the next tick fires about 5 s later, rebuilds, and restores
            ' 60000.
            timUpdate.Interval = 60000
            If Visible Then
                timUpdate.Stop()
                'Remember the current scrolling pane
                Try
                    ' Saves the scroll position of viewport 0 before the rebuild resets the sheet
                    ' to zero rows.
                    Dim iRow As Integer = sprLog.GetViewportTopRow(0)
                    Dim iColumn As Integer = sprLog.GetViewportLeftColumn(0)
                    'Update the spreadsheet
                    BuildLog()
                    'Restore the current scrolling pane
                    iRow = Math.Min(iRow, sprLog.ActiveSheet.RowCount - 1)
                    ' The rebuilt sheet can have fewer rows or columns than before, so the saved
                    ' position is clamped to the last index. For example, top row 120 with only 80
                    ' rows left becomes 79.
                    iColumn = Math.Min(iColumn, sprLog.ActiveSheet.ColumnCount - 1)
                    sprLog.SetViewportTopRow(0, iRow)
                    sprLog.SetViewportLeftColumn(0, iColumn)
                Catch ex As Exception
                    DiagnosticServices.Log(ex)
                End Try
                timUpdate.Start()
            End If
        End If
    End Sub

#End Region

#Region " Menu Control Methods "

    ''' <summary>
    ''' Each time the view is shown, it enables Setup, SaveAs, Print and PrintPreview, disables New
    ''' and Delete, and then rebuilds the sheet.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(sender As Object,
                                     e As EventArgsViewLink) _
            Handles m_ctlView.ShowedView
        'Enable/disable commands
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.[New], False))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, False))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, True))
        'Build the view
        BuildLog()
    End Sub

    Private Sub m_ctlView_CommandSetup(sender As Object,
                                      e As EventArgs) _
            Handles m_ctlView.CommandSetup
        ' Setup requires at least User authority. WasModified is cleared first so that only
        ' changes made in this dialog trigger a rebuild.
        Using dlg As New FormSetupAlarmLog
        If m_cfgLog IsNot Nothing AndAlso
           dlg IsNot Nothing AndAlso
           SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then
            m_cfgLog.WasModified = False
            dlg.Config = m_cfgLog
            ' The timer is stopped while the modal dialog is open so that no rebuild runs during
            ' it.
            timUpdate.Stop()
            Dim result As DialogResult = dlg.ShowDialog
            timUpdate.Start()
            ' Cancelling the dialog, or pressing OK with nothing changed, leaves the sheet as it
            ' is.
            If result = DialogResult.OK AndAlso
               m_cfgLog.WasModified Then
                If m_frmTaskPanel IsNot Nothing Then
                    m_frmTaskPanel.UpdateDetails()
                End If
                'Refresh the view
                BuildLog()
                'Select the first or last row
                With sprLog.ActiveSheet
                    Dim iRow As Integer
                    ' Selects the last row when sorted ascending and the first row when sorted
                    ' descending, which under the default time sort is the newest entry.
                    If m_bSortAscending Then
                        iRow = .RowCount - 1
                    Else
                        iRow = 0
                    End If
                    .SetActiveCell(iRow, ColumnIndexTimeStamp, True)
                End With
            End If
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Filter index 2 saves delimited text; any other index saves an Excel file. A chosen file name
    ''' must be non-empty before anything is written.
    ''' </summary>
    Private Sub m_ctlView_CommandSaveAs(sender As Object,
                                       e As EventArgs) _
            Handles m_ctlView.CommandSaveAs
        If dlgSaveAs IsNot Nothing Then
            dlgSaveAs.Filter = Strings.DataTableSaveAsFilter
            If dlgSaveAs.ShowDialog = Windows.Forms.DialogResult.OK AndAlso
               dlgSaveAs.FileName.Length > 0 Then
                Select Case dlgSaveAs.FilterIndex
                    Case 2 'Text
                        ' The field delimiter is chosen from a comma or a semicolon based on the
                        ' culture's decimal separator, so a decimal comma such as in de-DE leads
                        ' to a semicolon and numbers are not split across fields.
                        Dim sDelimiter As String = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator
                        sDelimiter = Eval.IIf(Not sDelimiter.Equals(","), ",", ";")
                        With sprLog.ActiveSheet
                            Try
                                ' Writes every row and column without headers, one line per row,
                                ' and quotes fields with a double-quote character. Errors are
                                ' shown to the user instead of being thrown.
                                .SaveTextFileRange(0,
                                                   0,
                                                   .RowCount,
                                                   .ColumnCount,
                                                   dlgSaveAs.FileName,
                                                   True,
                                                   Model.IncludeHeaders.None,
                                                   Environment.NewLine,
                                                   sDelimiter,
                                                   Chr(34))
                            Catch ex As Exception
                                MessageBox.Show(ex.Message,
                                                MessageBoxType.Error)
                            End Try
                        End With
                    ' For the Excel path the row header is shown and sheet protection lifted only
                    ' for the save. Both are restored after the Try, so they are restored even
                    ' when the save fails.
                    Case Else 'Excel
                        With sprLog.ActiveSheet
                            'Show the row header
                            .RowHeaderVisible = True
                            .Protect = False
                            Try
                                'Reset the printing information
                                If docPrinter.PrinterSettings.IsValid Then
                                    ' When a valid printer exists, the document's page settings
                                    ' are copied onto the sheet so the workbook carries them, and
                                    ' every "/n" sequence is removed from the footer text.
                                    docPrinter.CopySettingsTo(sprLog.ActiveSheet)
                                    .PrintInfo.Footer = .PrintInfo.Footer.Replace("/n", String.Empty)
                                End If
                                sprLog.SaveExcel(dlgSaveAs.FileName)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message,
                                                MessageBoxType.Error)
                            End Try
                            'Hide the row header
                            .RowHeaderVisible = False
                            .Protect = True
                        End With
                End Select
            End If
        End If
    End Sub

    Private Sub m_ctlView_CommandPrint(sender As Object,
                                             e As EventArgs) _
            Handles m_ctlView.CommandPrint
        ' BeginInvoke queues the print dialog on the form's message loop, so it opens after the
        ' current command handler has returned.
        Me.BeginInvoke(New MethodInvoker(AddressOf ShowPrintDialog))
    End Sub

    ''' <summary>
    ''' Without a valid printer, a warning is shown and nothing else happens.
    ''' </summary>
    Private Sub m_ctlView_CommandPrintPreview(sender As Object,
                                              e As EventArgs) _
            Handles m_ctlView.CommandPrintPreview
        'Make sure a printer is installed
        If Not docPrinter.PrinterSettings.IsValid Then
            MessageBox.Show(Strings.PrintingNoPrinterInstalled,
                            MessageBoxType.Warning)
            Return
        End If

        'Make sure the document uses the same font as the current view
        docPrinter.Font = sprLog.Font

        'Create the document's spreadsheets
        docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprLog.ActiveSheet)

        'Show the dialog
        Using dlg As New FormPrintPreviewSpreadsheet
        ' The preview works on a clone of the active sheet. After it closes, the document's
        ' settings are copied back onto the real sheet before the clone is disposed, so page
        ' changes made in the preview are kept.
        dlg.Document = docPrinter
        dlg.ShowDialog()
        End Using

        'Clean up the document spreadsheets
        docPrinter.CopySettingsTo(sprLog.ActiveSheet)
        docPrinter.Spreadsheet.Dispose()
        docPrinter.Spreadsheet = Nothing
    End Sub

#End Region

#Region " Task Panel Control Methods "

    Private Sub m_frmTaskPanel_CommandSetup(sender As Object,
                                            e As EventArgs) _
            Handles m_frmTaskPanel.CommandSetup
        ' Each task panel command simply reuses the matching view controller handler.
        Call m_ctlView_CommandSetup(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSaveAs(sender As Object,
                                             e As EventArgs) _
            Handles m_frmTaskPanel.CommandSaveAs
        Call m_ctlView_CommandSaveAs(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandPrint(sender As Object,
                                            e As EventArgs) _
            Handles m_frmTaskPanel.CommandPrint
        Call m_ctlView_CommandPrint(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandPrintPreview(sender As Object,
                                                   e As EventArgs) _
            Handles m_frmTaskPanel.CommandPrintPreview
        Call m_ctlView_CommandPrintPreview(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandAck(sender As Object,
                                          e As EventArgs) _
            Handles m_frmTaskPanel.CommandAck
        ' Acknowledging requires PowerUser authority. The entry comes from the Tag of the ID cell
        ' in the active row, and a missing row, cell or Tag returns silently.
        If SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.PowerUser) Then
            Dim cell As Cell
            Dim dlg As FormAlarmAck
            Dim entry As AlarmLogEntry
            Try
                'Check for a selected entry record
                If sprLog.ActiveSheet.ActiveRow Is Nothing Then Return
                cell = sprLog.ActiveSheet.Cells(sprLog.ActiveSheet.ActiveRowIndex, ColumnIndexID)
                If cell Is Nothing Then Return
                If cell.Tag Is Nothing Then Return
                ' Tag is converted implicitly to AlarmLogEntry. A failure here, like any other
                ' exception while reading the selection, is logged and the command is abandoned.
                entry = cell.Tag
            Catch ex As Exception
                DiagnosticServices.Log(ex)
                Return
            End Try
            dlg = New FormAlarmAck
            If dlg IsNot Nothing Then
                ' The timer is stopped while the modal ack dialog is open so that a rebuild cannot
                ' replace the selected row's entry. This handler does not change the sheet;
                ' acknowledgement cells change only in AckedAlarmLogEntry.
                dlg.AlarmLogEntry = entry
                'Stop updating
                timUpdate.Stop()
                'Show the acknowledgement menu
                dlg.ShowDialog()
                'Start updating again
                timUpdate.Start()
                dlg.Dispose()
            End If
        End If
    End Sub

#End Region

#Region " Alarm Services Events "

    Private Sub AlarmServices_AddedAlarmLogEntry(sender As Object,
                                                 e As EventArgsAlarmLogEntry)
        ' New entries are not added to the sheet directly. Shortening the interval makes the next
        ' tick rebuild within 5 seconds, and that tick sets the interval back to 60000.
        timUpdate.Interval = 5000
    End Sub

    Private Sub AlarmServices_RemovedAlarmLogEntries(sender As Object,
                                                     e As EventArgs)
        ' Removed entries trigger an immediate full rebuild rather than a row search. BuildLog
        ' still does nothing while the form is hidden.
        BuildLog()
    End Sub

    ''' <summary>
    ''' Patches one row in place instead of rebuilding. It scans from the bottom row up for the ID
    ''' cell whose tagged entry has the ack's AlarmLogEntryID. After Exit For, iRowIndex still
    ''' points at the matching row.
    ''' </summary>
    Private Sub AlarmServices_AckedAlarmLogEntry(sender As Object,
                                                 e As EventArgsAlarmAck)
        'Setup local variables
        Dim cell As Cell = Nothing
        If e IsNot Nothing AndAlso
           e.Acknowledgement IsNot Nothing Then
            Dim entry As AlarmLogEntry = Nothing

            'Find the alarm log entry for this ack
            Dim iRowIndex As Integer
            For iRowIndex = sprLog.ActiveSheet.RowCount - 1 To 0 Step -1
                cell = sprLog.ActiveSheet.Cells(iRowIndex,
                                                ColumnIndexID)
                If cell IsNot Nothing AndAlso
                   cell.Tag IsNot Nothing Then
                    'Get the entry
                    entry = cell.Tag
                    'Look for a match
                    If entry.ID = e.Acknowledgement.AlarmLogEntryID Then
                        'Match found
                        Exit For
                    Else
                        ' Clearing entry on a mismatch means a scan with no match ends with entry
                        ' Nothing, so the update below is skipped even though cell is set.
                        entry = Nothing
                    End If
                End If
            Next iRowIndex

            'If found, update the entry
            If entry IsNot Nothing AndAlso
               cell IsNot Nothing Then
                'Setup the entry's acknowledgment history
                If entry.Acknowledgements Is Nothing Then
                    ' Entries loaded without a history get an empty one keyed to the entry's ID.
                    entry.Acknowledgements = New AlarmAckHistory(entry.ID)
                End If
                If entry.Acknowledgements IsNot Nothing Then
                    'Add the ack if it is not already the latest ack
                    Dim obAck As AlarmAck = entry.Acknowledgements(0)
                    If obAck Is Nothing OrElse
                       Not obAck.Equals(e.Acknowledgement) Then
                        entry.Acknowledgements.Add(e.Acknowledgement)
                    End If
                    'Update the spreadsheet
                    With sprLog.ActiveSheet
                        ' Only the three ack columns are rewritten. AckedOn is set through Value
                        ' so the shared DateTime cell type formats it.
                        .Cells(iRowIndex, ColumnIndexAckedOn).Value = e.Acknowledgement.EnteredOn
                        .Cells(iRowIndex, ColumnIndexAckedBy).Text = e.Acknowledgement.EnteredBy
                        .Cells(iRowIndex, ColumnIndexAckMessage).Text = e.Acknowledgement.Message
                    End With
                End If
            End If
        End If
    End Sub

#End Region

#Region " IFormView Implementation "

    Public ReadOnly Property Controller As ViewController Implements IFormView.Controller
        Get
            ' Returns the controller created with this form.
            Return m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property TaskPanel As IFormPanel Implements IFormView.TaskPanel
        Get
            ' Exposes the same panel whose commands are wired to the handlers above.
            Return m_frmTaskPanel
        End Get
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Appends one row at the end of the sheet and fills all nine columns from the entry. Only the
    ''' first acknowledgement in the entry's history is shown.
    ''' </summary>
    Private Sub AddLogEntry(entry As AlarmLogEntry)
        If entry IsNot Nothing Then
            Dim ack As AlarmAck = Nothing
            If entry.Acknowledgements IsNot Nothing Then
                ack = entry.Acknowledgements(0)
            End If
            With sprLog.ActiveSheet
                Dim iVisibleRow As Integer = .RowCount
                .RowCount += 1
                ' Rows are colored by the entry's new status, except that status None keeps the
                ' default color.
                If Not entry.AlarmStatus.Equals(AlarmStatuses.None) Then
                    .Rows(iVisibleRow).ForeColor = entry.AlarmStatus.Colors.ControlText
                End If
                ' Every cell in the new row is locked, which goes with the read-only cell types
                ' and the locked-cell cursor set in Load.
                .Cells(iVisibleRow, 0,
                           iVisibleRow, .ColumnCount - 1).Locked = True
                ' The ID's bytes are reread as an unsigned 32-bit number so it never displays as
                ' negative. For a signed 32-bit ID, -1 becomes 4294967295, which is then stored as
                ' a Double for the number cell type.
                Dim iID As UInteger = BitConverter.ToUInt32(BitConverter.GetBytes(entry.ID), 0)
                ' The entry object is stored in the ID cell's Tag because the ack dialog and
                ' AckedAlarmLogEntry both read it from there.
                .Cells(iVisibleRow, ColumnIndexID).Tag = entry
                .Cells(iVisibleRow, ColumnIndexID).CellType = m_ctNumber
                .Cells(iVisibleRow, ColumnIndexID).Value = Convert.ToDouble(iID)
                .Cells(iVisibleRow, ColumnIndexTimeStamp).CellType = m_ctDateTime
                .Cells(iVisibleRow, ColumnIndexTimeStamp).Value = entry.TimeStamp
                .Cells(iVisibleRow, ColumnIndexStatusFrom).CellType = m_ctText
                .Cells(iVisibleRow, ColumnIndexStatusFrom).Text = entry.LastAlarmStatus.Name
                .Cells(iVisibleRow, ColumnIndexStatusTo).CellType = m_ctText
                .Cells(iVisibleRow, ColumnIndexStatusTo).Text = entry.AlarmStatus.Name
                .Cells(iVisibleRow, ColumnIndexDataSet).CellType = m_ctText
                .Cells(iVisibleRow, ColumnIndexDataSet).Text = entry.DataSetName
                .Cells(iVisibleRow, ColumnIndexMessage).CellType = m_ctText
                .Cells(iVisibleRow, ColumnIndexMessage).Text = entry.Message
                .Cells(iVisibleRow, ColumnIndexAckedOn).CellType = m_ctDateTime
                .Cells(iVisibleRow, ColumnIndexAckedBy).CellType = m_ctText
                .Cells(iVisibleRow, ColumnIndexAckMessage).CellType = m_ctText
                ' Entries with no acknowledgement get empty text in the three ack columns.
                If ack Is Nothing Then
                    .Cells(iVisibleRow, ColumnIndexAckedOn).Text = String.Empty
                    .Cells(iVisibleRow, ColumnIndexAckedBy).Text = String.Empty
                    .Cells(iVisibleRow, ColumnIndexAckMessage).Text = String.Empty
                Else
                    .Cells(iVisibleRow, ColumnIndexAckedOn).Value = ack.EnteredOn
                    .Cells(iVisibleRow, ColumnIndexAckedBy).Text = ack.EnteredBy
                    .Cells(iVisibleRow, ColumnIndexAckMessage).Text = ack.Message
                End If
                ' Requests a sort after each appended row. This reorders the sheet only when
                ' m_bSortEnabled is True, which is not the case during BuildLog.
                .AutoSortColumn(m_iSortLastColumn)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Trims a rolling log by counting, from one end of the sheet, the consecutive rows whose
    ''' timestamp is earlier than now minus RollingDuration, stopping at the first row inside the
    ''' window. Nothing happens for a fixed range or an empty sheet.
    ''' </summary>
    Private Sub RemoveOldEvents()
        'Check for rolling log
        If m_cfgLog IsNot Nothing AndAlso
           m_cfgLog.IsRolling AndAlso
           sprLog.ActiveSheet.RowCount > 0 Then
            Dim column As Column
            Dim dtStartOfLog As Date
            Dim iOldEvents As Integer = 0
            Dim iRowIndex As Integer
            ' For example, with a 24-hour RollingDuration at 12:00, any row stamped before 12:00
            ' the previous day counts as old.
            dtStartOfLog = Date.Now.Subtract(m_cfgLog.RollingDuration)
            With sprLog.ActiveSheet
                column = .Columns(m_iSortLastColumn)
                If column IsNot Nothing Then
                    ' A descending indicator on the last sorted column makes the count start at
                    ' the bottom row and remove from the bottom; any other indicator counts from
                    ' row 0 and removes from the top.
                    If column.SortIndicator = Model.SortIndicator.Descending Then
                        'Assume the top of the list is oldest
                        For iRowIndex = .RowCount - 1 To 0 Step -1
                            ' A comparison result of zero or less means the cutoff is not later
                            ' than this row's time, so the row is inside the window and the count
                            ' stops.
                            If dtStartOfLog.CompareTo(.Cells(iRowIndex,
                                                             ColumnIndexTimeStamp).Value) <= 0 Then
                                Exit For
                            Else
                                iOldEvents += 1
                            End If
                        Next iRowIndex
                        If iOldEvents > 0 Then
                            ' For example, if the bottom rows read 09:00 and 09:30 with a 10:00
                            ' cutoff and the row above them reads 10:15, the count is 2 and the
                            ' last two rows are removed.
                            .RemoveRows(.RowCount - iOldEvents, iOldEvents)
                        End If
                    Else
                        Dim iMaxRows As Integer = .RowCount - 1
                        'Assume the bottom of the list is oldest
                        For iRowIndex = 0 To iMaxRows
                            If dtStartOfLog.CompareTo(.Cells(iRowIndex,
                                                             ColumnIndexTimeStamp).Value) <= 0 Then
                                Exit For
                            Else
                                iOldEvents += 1
                            End If
                        Next iRowIndex
                        If iOldEvents > 0 Then
                            .RemoveRows(0, iOldEvents)
                        End If
                    End If
                    If iOldEvents > 0 Then
                        .RowCount -= iOldEvents
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole sheet from the reader. A hidden form only records that a build is pending
    ''' and returns without changing the sheet or the cursor.
    ''' </summary>
    Private Sub BuildLog()
        If Not Visible Then
            m_bBuildLog = True
            Exit Sub
        Else
            Cursor = Cursors.WaitCursor
        End If
        'Setup the time range
        Dim dtStartTime As Date
        Dim dtEndTime As Date
        If m_cfgLog IsNot Nothing Then
            ' The rolling range ends now. For example, with a 24-hour duration at 12:00, rows from
            ' 12:00 the previous day up to now are loaded.
            If m_cfgLog.IsRolling Then
                dtEndTime = Date.Now
                dtStartTime = dtEndTime.Subtract(m_cfgLog.RollingDuration)
            Else
                dtStartTime = m_cfgLog.StartTime
                dtEndTime = m_cfgLog.EndTime
            End If
        Else
            dtEndTime = Date.Now
            ' Without a config, the last seven days are loaded.
            dtStartTime = dtEndTime.Subtract(New TimeSpan(7, 0, 0, 0))
        End If

        'Disable sorting
        sprLog.ActiveSheet.RowCount = 0
        sprLog.SuspendLayout()
        ' Sorting stays off while rows are appended so each AddLogEntry does not re-sort the
        ' sheet; the single sort after loading uses m_iSortLastColumn and the current direction.
        m_bSortEnabled = False

        'Load the log
        Dim reader As New AlarmLogReader
        If reader IsNot Nothing Then
            reader.SetTimeRange(dtStartTime, dtEndTime)
            reader.Load()
            If reader.Entries IsNot Nothing Then
                For Each entry As AlarmLogEntry In reader.Entries
                    AddLogEntry(entry)
                Next entry
            End If
            ' The reader's entries are released once their rows exist, since each row keeps its
            ' own entry in the ID cell's Tag.
            reader.Clear()
        End If

        'Enable sorting
        m_bSortEnabled = True
        sprLog.ActiveSheet.AutoSortColumn(m_iSortLastColumn)
        sprLog.ResumeLayout()
        ' The pending-build flag is cleared and the cursor reset only on this success path.
        m_bBuildLog = False
        Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Runs only after the print dialog returns OK. The active sheet is cloned into the document,
    ''' which starts at the sheet's current page, and the progress dialog prints on show and closes
    ''' when printing ends.
    ''' </summary>
    Private Sub ShowPrintDialog()
        If dlgPrint.ShowDialog() = Windows.Forms.DialogResult.OK Then
            'Make sure the document uses the same font as the current view
            docPrinter.Font = sprLog.Font

            'Remove the document's spreadsheet
            docPrinter.Spreadsheet = Nothing

            'Copy over the spreadsheet(s)
            docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprLog.ActiveSheet)
            docPrinter.SetCurrentPageFrom(sprLog)

            'Show the progress dialog
            Dim dlg As New FormPrintProgress
            dlg.Document = docPrinter
            dlg.PrintOnShow = True
            dlg.CloseOnEndPrint = True
            dlg.ShowDialog()
            dlg.Dispose()

            'Clean up the document spreadsheet
            docPrinter.CopySettingsTo(sprLog.ActiveSheet)
            docPrinter.Spreadsheet.Dispose()
            docPrinter.Spreadsheet = Nothing
        End If
    End Sub

#End Region


End Class
End Namespace
