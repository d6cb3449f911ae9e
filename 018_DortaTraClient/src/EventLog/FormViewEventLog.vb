' Shows the event log as a read-only spreadsheet view, driven by a ViewController and shown only
' to users with admin authority. BuildLog queries event_log for the configured window and feeds
' each record through AddLogEntry. The window is either a rolling duration or a fixed start and
' end, or the last seven days when there is no config. AddLogEntry filters by that window and
' appends a row carrying a hidden text sort key. Live entries arrive through LogServices events,
' subscribed on Load and removed on Disposed, and RemoveOldEvents trims expired rows in rolling
' mode. Header clicks, task-panel commands and view commands all converge on the same sort, setup,
' export, print and delete handlers.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model
Imports Bribelio.DotNet.Core.FarPointExt
Imports Logging
Imports DortaTra.Client.Security
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.Database.Database
Imports DortaTra.WinForms

Namespace EventLog
Public Class FormViewEventLog
    Implements IFormView

#Region "************************************* EVENTS *************************************"
    '******************************************************************************
    'CUSTOM EVENTS
    '******************************************************************************
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand
#End Region

#Region "********************************* DECLARATIONS ********************************"
    ''' <summary>
    ''' Raises ShowedView, QueryCanShowView and the Command* events handled below, and is exposed
    ''' through the Controller property.
    ''' </summary>
    Private WithEvents m_ctlView As New ViewController(Me)
    ''' <summary>
    ''' Its commands are forwarded to the same handlers as the view commands, and on Load it
    ''' receives m_cfgLog so that both edit one config object.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As FormPanelEventLog = New FormPanelEventLog
    ''' <summary>
    ''' Shared with the task panel and the setup dialog. IsRolling with RollingDuration, or
    ''' StartTime with EndTime, defines the window used by BuildLog, AddLogEntry and
    ''' RemoveOldEvents.
    ''' </summary>
    Private m_cfgLog As New ConfigLog
    ''' <summary>
    ''' Dirty flag: True means the grid must be rebuilt the next time the view is shown. It is set
    ''' when BuildLog runs while hidden or when an entry arrives with a delayed update, and cleared
    ''' at the end of a full BuildLog.
    ''' </summary>
    Private m_bBuildLog As Boolean = True
    ''' <summary>
    ''' Starts on the time stamp column. Clicking the same header again flips m_bSortAscending. It
    ''' is reused to re-sort after live entries and rebuilds, and RemoveOldEvents reads its sort
    ''' indicator to find the oldest end.
    ''' </summary>
    Private m_iSortLastColumn As Integer = 1
    Private m_bSortAscending As Boolean = True
    ''' <summary>
    ''' Held only around the row append in AddLogEntry.
    ''' </summary>
    Private lockObject As Object = New Object
    ''' <summary>
    ''' Cleared during the bulk load in BuildLog. While False, AutoSortingColumn still cancels the
    ''' built-in sort but sorts nothing.
    ''' </summary>
    Private m_bSortEnabled As Boolean = True
    ''' <summary>
    ''' Single cell-type instances shared by every row; the date format is set on Load.
    ''' </summary>
    Private m_ctDateTime As New DateTimeCellType
    Private m_ctText As New TextCellType
    ''' <summary>
    ''' Column 0 is hidden and holds a text key of timestamp plus a running counter, so rows with
    ''' equal timestamps keep their arrival order when sorted.
    ''' </summary>
    Private Const ColumnIndexSort As Integer = 0
    Private Const ColumnIndexTimeStamp As Integer = 1
    Private Const ColumnIndexUser As Integer = 2
    Private Const ColumnIndexEvent As Integer = 3
    Private Const ColumnIndexMessage As Integer = 4
#End Region

#Region "********************************** FRAMEWORK **********************************"
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Wires up printing defaults, headers, print options and cell types, then subscribes to
    ''' LogServices. No rows are loaded here: m_bBuildLog stays True, so the first ShowedView calls
    ''' BuildLog.
    ''' </summary>
    Private Sub FormViewEventLog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If m_frmTaskPanel IsNot Nothing Then
            m_frmTaskPanel.Config = m_cfgLog
        End If
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'PRINTING
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        docPrinter.DocumentName = Strings.ViewEventLog
        docPrinter.DefaultPageSettings.Margins.Left = 75
        docPrinter.DefaultPageSettings.Margins.Right = 75
        docPrinter.DefaultPageSettings.Margins.Top = 75
        docPrinter.DefaultPageSettings.Margins.Bottom = 75
        docPrinter.DefaultPageSettings.Landscape = True
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'OTHER INITIALIZATION CODE
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        With sprLog.ActiveSheet
            'SET HEADER RENAMES.
            .Columns(ColumnIndexSort).Visible = False
            ' Labels come from the localized Strings resource; the hidden key column gets none
            ' because it is never shown.
            .Columns(ColumnIndexTimeStamp).Label = Strings.EventLogColumnDateTime
            .Columns(ColumnIndexUser).Label = Strings.EventLogColumnUser
            .Columns(ColumnIndexEvent).Label = Strings.EventLogColumnEvent
            .Columns(ColumnIndexMessage).Label = Strings.EventLogColumnMessage
            '******************************************************************
            'Left-align all headers.
            '******************************************************************
            For Each colHeader As Column In .ColumnHeader.Columns
                If colHeader IsNot Nothing Then colHeader.HorizontalAlignment = CellHorizontalAlignment.Left
            Next colHeader
            '******************************************************************
            'Set printing properties.
            '******************************************************************
            With .PrintInfo
                ' Wide sheets print across before down. No row header or grid is printed, and
                ' UseMax off limits printing to the used cells.
                .PageOrder = PrintPageOrder.OverThenDown
                .ShowColumnHeader = PrintHeader.Show
                .ShowRowHeader = PrintHeader.Hide
                .ShowGrid = False
                .UseMax = False
            End With
            '******************************************************************
            'Set mouse cursor shape for column border and mouse-over tool tip.
            '******************************************************************
            sprLog.SetCursor(CursorType.ColumnResize, Cursors.Arrow)
            sprLog.SetCursor(CursorType.Normal, Cursors.Arrow)
            sprLog.TextTipPolicy = TextTipPolicy.Floating
            sprLog.TextTipDelay = 200
            ' The sheet starts empty; BuildLog or live entries fill it.
            .RowCount = 0
        End With
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'DATE AND TIME CELL TYPE
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If m_ctDateTime IsNot Nothing Then
            m_ctDateTime.DateTimeFormat = DateTimeFormat.UserDefined
            ' The date part follows the culture and the time is always 24-hour. For example, a
            ' short pattern of M/d/yyyy yields "M/d/yyyy HH:mm:ss".
            m_ctDateTime.UserDefinedFormat = Application.CurrentCulture.DateTimeFormat.ShortDatePattern + " " + "HH:mm:ss"
        End If
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'TEXT CELL TYPE
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If m_ctText IsNot Nothing Then m_ctText.ReadOnly = True
        ' Ensures the first ShowedView after load triggers a full BuildLog.
        m_bBuildLog = True
        ' These are shared events, so the form stays referenced until the matching RemoveHandler
        ' in Disposed runs.
        AddHandler DortaTra.Database.Database.LogServices.LogEntryAdded, New EventHandler(Of EventArgsLog)(AddressOf LogServices_LogEntryAdded)
        AddHandler DortaTra.Database.Database.LogServices.LogEntriesDeleted, New EventHandler(Of EventArgs)(AddressOf LogServices_LogEntriesDeleted)
    End Sub

    ''' <summary>
    ''' Removing with freshly created delegates works because VB delegates compare equal by target
    ''' and method.
    ''' </summary>
    Private Sub FormViewEventLog_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        RemoveHandler DortaTra.Database.Database.LogServices.LogEntryAdded, New EventHandler(Of EventArgsLog)(AddressOf LogServices_LogEntryAdded)
        RemoveHandler DortaTra.Database.Database.LogServices.LogEntriesDeleted, New EventHandler(Of EventArgs)(AddressOf LogServices_LogEntriesDeleted)
    End Sub

    ''' <summary>
    ''' A click on the header of the current sort column flips direction, while a click on another
    ''' column keeps the current direction. For example, from ascending on time stamp, clicking User
    ''' sorts User ascending, and clicking User again sorts it descending.
    ''' </summary>
    Private Sub sprLog_CellClick(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.CellClickEventArgs) Handles sprLog.CellClick
        If e IsNot Nothing Then
            If e.ColumnHeader Then
                If m_iSortLastColumn = e.Column Then m_bSortAscending = Not m_bSortAscending
                m_iSortLastColumn = e.Column
                ' Raises AutoSortingColumn, where the actual sort is done.
                sprLog.ActiveSheet.AutoSortColumn(e.Column)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always cancels the control's own sort, shows the indicator only on the clicked column, and
    ''' sorts rows itself. The time stamp and hidden columns sort by the hidden key alone, which
    ''' orders chronologically as text and breaks ties by counter.
    ''' </summary>
    Private Sub sprLog_AutoSortingColumn(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.AutoSortingColumnEventArgs) Handles sprLog.AutoSortingColumn
        If e IsNot Nothing Then
            If e.Sheet IsNot Nothing Then
                e.Cancel = True
                If m_bSortEnabled Then
                    For Each colHeader As Column In e.Sheet.ColumnHeader.Columns
                        If colHeader IsNot Nothing Then
                            If colHeader.Index = e.Column Then
                                If m_bSortAscending Then
                                    colHeader.SortIndicator = SortIndicator.Ascending
                                Else
                                    colHeader.SortIndicator = SortIndicator.Descending
                                End If
                                colHeader.ShowSortIndicator = True
                            Else
                                colHeader.SortIndicator = SortIndicator.None
                                colHeader.ShowSortIndicator = False
                            End If
                        End If
                    Next colHeader
                    Dim sort() As SortInfo
                    ' Other columns sort by that column, then by the key in the same direction.
                    ' For example, User descending gives sort(0)=(2,False) and sort(1)=(0,False),
                    ' so equal names list newest first.
                    If e.Column = ColumnIndexSort OrElse e.Column = ColumnIndexTimeStamp Then
                        ReDim sort(0)
                        sort(0) = New SortInfo(ColumnIndexSort, m_bSortAscending)
                    Else
                        ReDim sort(1)
                        sort(0) = New SortInfo(e.Column, m_bSortAscending)
                        sort(1) = New SortInfo(ColumnIndexSort, m_bSortAscending)
                    End If
                    ' Sorts all rows, from row 0 through RowCount.
                    e.Sheet.SortRows(0, e.Sheet.RowCount, sort)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables all six commands each time the view is shown, then rebuilds only if the grid was
    ''' flagged dirty.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.New, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, True))
        RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, True))
        If m_bBuildLog Then BuildLog()
    End Sub

    ''' <summary>
    ''' Vetoes showing the view unless the current user has admin authority.
    ''' </summary>
    Private Sub m_ctlView_QueryCanShowView(ByVal sender As Object, ByVal e As EventArgsViewLinkCanShow) Handles m_ctlView.QueryCanShowView
        If Not SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.Admin) Then
            If e IsNot Nothing Then e.CanShow = False
        End If
    End Sub

    ''' <summary>
    ''' No rebuild follows here; within this form the grid changes only through the LogServices
    ''' handlers.
    ''' </summary>
    Private Sub m_ctlView_CommandNew(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandNew
        Using frmPost As New FormPost
        If frmPost IsNot Nothing Then frmPost.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' WasModified is cleared before the dialog opens, so a True value afterwards means the dialog
    ''' changed the config. Only OK with changes refreshes the task panel and rebuilds.
    ''' </summary>
    Private Sub m_ctlView_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandSetup
        Using frmSetup As New FormSetupEventLog
        If m_cfgLog IsNot Nothing AndAlso frmSetup IsNot Nothing Then
            m_cfgLog.WasModified = False
            frmSetup.Config = m_cfgLog
            If frmSetup.ShowDialog = DialogResult.OK Then
                If m_cfgLog.WasModified Then
                    If m_frmTaskPanel IsNot Nothing Then
                        m_frmTaskPanel.UpdateDetails()
                    End If
                    BuildLog()
                End If
            End If
        End If
        End Using
    End Sub

    Private Sub m_ctlView_CommandSaveAs(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandSaveAs
        If dlgSaveAs IsNot Nothing Then
            dlgSaveAs.Filter = Strings.DataTableSaveAsFilter
            If dlgSaveAs.ShowDialog = DialogResult.OK Then
                If dlgSaveAs.FileName.Length > 0 Then
                    ' Filter index 2 writes delimited text; any other index saves an Excel file.
                    Select Case dlgSaveAs.FilterIndex
                        Case 2
                            Dim sSeparator As String = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator
                            ' Comma is the separator unless the culture's decimal separator is a
                            ' comma, then semicolon. For example, with "," as the decimal mark the
                            ' file uses ";".
                            sSeparator = Eval.IIf(Not sSeparator.Equals(","), ",", ";")
                            With sprLog.ActiveSheet
                                Try
                                    ' Starts at column 1 and spans ColumnCount-1 columns, so the
                                    ' hidden key column is left out; cells are wrapped in double
                                    ' quotes.
                                    .SaveTextFileRange(0, 1, .RowCount, .ColumnCount - 1, dlgSaveAs.FileName, True, IncludeHeaders.None, Environment.NewLine, sSeparator, Chr(34))
                                Catch exFile As Exception
                                    MessageBox.Show(exFile.Message, MessageBoxType.Error)
                                End Try
                            End With
                        Case Else '1
                            With sprLog.ActiveSheet
                                ' The row header is shown and protection lifted only for the save.
                                ' The printer settings are copied into the sheet so the workbook
                                ' carries them, and both changes are undone after the Try whether
                                ' or not saving failed.
                                .RowHeaderVisible = True
                                .Protect = False
                                Try
                                    If docPrinter.PrinterSettings.IsValid Then
                                        docPrinter.CopySettingsTo(sprLog.ActiveSheet)
                                        .PrintInfo.Footer = .PrintInfo.Footer.Replace("/n", String.Empty)
                                    End If
                                    sprLog.SaveExcel(dlgSaveAs.FileName)
                                Catch exFile As Exception
                                    MessageBox.Show(exFile.Message, MessageBoxType.Error)
                                End Try
                                .RowHeaderVisible = False
                                .Protect = True
                            End With
                    End Select
                End If
            End If
        End If
    End Sub

    Private Sub m_ctlView_CommandPrint(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandPrint
        ' Deferred with BeginInvoke so the print dialog opens after the current command handler
        ' returns.
        Me.BeginInvoke(New MethodInvoker(AddressOf ShowPrintDialog))
    End Sub

    ''' <summary>
    ''' Previews a clone so the live grid is untouched. Settings changed in the preview are copied
    ''' back to the sheet, then the clone is disposed and released.
    ''' </summary>
    Private Sub m_ctlView_CommandPrintPreview(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandPrintPreview
        If Not docPrinter.PrinterSettings.IsValid Then
            MessageBox.Show(Strings.PrintingNoPrinterInstalled, MessageBoxType.Information)
            Exit Sub
        End If
        docPrinter.Font = sprLog.Font
        docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprLog.ActiveSheet)
        Using frmPrintPreview As New Printing.FormPrintPreviewSpreadsheet With {.Document = docPrinter}
        frmPrintPreview.ShowDialog()
        End Using
        docPrinter.CopySettingsTo(sprLog.ActiveSheet)
        docPrinter.Spreadsheet.Dispose()
        docPrinter.Spreadsheet = Nothing
    End Sub

    Private Sub m_ctlView_CommandDelete(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandDelete
        Using frmDelete As New FormDeleteLog
        If frmDelete IsNot Nothing Then frmDelete.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Each task-panel command simply reuses the matching view-command handler, so both entry
    ''' points behave identically.
    ''' </summary>
    Private Sub m_frmTaskPanel_CommandPost(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandPost
        m_ctlView_CommandNew(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandSetup
        m_ctlView_CommandSetup(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSaveAs(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandSaveAs
        m_ctlView_CommandSaveAs(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandPrint(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandPrint
        m_ctlView_CommandPrint(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandPrintPreview(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandPrintPreview
        m_ctlView_CommandPrintPreview(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandDelete(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandDelete
        m_ctlView_CommandDelete(sender, e)
    End Sub

    ''' <summary>
    ''' For each live entry, expired rows are trimmed first and the new row is appended at the end,
    ''' unless the window filters it out. With a delayed update the grid is only flagged dirty;
    ''' otherwise it is re-sorted on the last column so the row moves into place.
    ''' </summary>
    Private Sub LogServices_LogEntryAdded(ByVal sender As Object, ByVal e As EventArgsLog)
        If e IsNot Nothing Then
            RemoveOldEvents()
            AddLogEntry(e.Timestamp, e.Type, e.UserName, e.Message)
            If e.DelayEventLogTableUpdate Then
                m_bBuildLog = True
            Else
                sprLog.ActiveSheet.AutoSortColumn(m_iSortLastColumn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid, or only flags it when the form is hidden.
    ''' </summary>
    Private Sub LogServices_LogEntriesDeleted(ByVal sender As Object, ByVal e As EventArgs)
        BuildLog()
    End Sub
#End Region

#Region "************************************ PROPERTIES ***********************************"
    ''' <summary>
    ''' Exposes the controller that the hosting view framework drives.
    ''' </summary>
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

    Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
        Get
            Return m_frmTaskPanel
        End Get
    End Property
#End Region

#Region "************************************* METHODS *************************************"
    ''' <summary>
    ''' Appends one row when dtTimeStamp falls in the configured window. Rolling mode drops entries
    ''' in the future or older than now minus RollingDuration; fixed mode drops those outside
    ''' StartTime..EndTime, both ends inclusive. No row is added when m_cfgLog is Nothing.
    ''' </summary>
    Private Sub AddLogEntry(ByVal dtTimeStamp As Date, ByVal iLogType As LogEntryType, ByVal sUser As String, ByVal sMessage As String)
        ' A Static counter persists across every call, including rebuilds. It is padded to nine
        ' digits in the key, so for example 42 becomes "000000042".
        Static iSort As Integer
        If m_cfgLog IsNot Nothing Then
            If m_cfgLog IsNot Nothing Then
                If m_cfgLog.IsRolling Then
                    Dim dtNow As Date = Date.Now
                    If dtTimeStamp > dtNow Then
                        Exit Sub
                    ElseIf dtTimeStamp < dtNow.Subtract(m_cfgLog.RollingDuration) Then
                        Exit Sub
                    End If
                Else
                    If dtTimeStamp < m_cfgLog.StartTime OrElse dtTimeStamp > m_cfgLog.EndTime Then
                        Exit Sub
                    End If
                End If
            End If
            iSort += 1
            If iSort < 0 Then iSort = 0
            SyncLock lockObject
                ' The row is always appended at the end regardless of the current sort; callers
                ' re-sort afterwards.
                With sprLog.ActiveSheet
                    Dim iRow As Integer = .RowCount
                    .RowCount += 1
                    .Cells(iRow, ColumnIndexSort).CellType = m_ctText
                    ' The key is the timestamp text, a space, then the counter. Fixed-width
                    ' year-first fields make text order match time order.
                    .Cells(iRow, ColumnIndexSort).Text = dtTimeStamp.ToString("yyyy/MM/dd HH:mm:ss ") + iSort.ToString("000000000")
                    .Cells(iRow, ColumnIndexTimeStamp).CellType = m_ctDateTime
                    .Cells(iRow, ColumnIndexTimeStamp).Value = dtTimeStamp
                    .Cells(iRow, ColumnIndexUser).CellType = m_ctText
                    .Cells(iRow, ColumnIndexUser).Text = sUser
                    .Cells(iRow, ColumnIndexEvent).CellType = m_ctText
                    .Cells(iRow, ColumnIndexEvent).Text = DortaTra.Database.Database.LogServices.GetLogTypeName(iLogType)
                    .Cells(iRow, ColumnIndexMessage).CellType = m_ctText
                    .Cells(iRow, ColumnIndexMessage).Text = sMessage
                    ' Locks all five cells of the new row against editing.
                    .Cells(iRow, ColumnIndexSort, iRow, ColumnIndexMessage).Locked = True
                End With
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Runs in rolling mode only and relies on the rows being in time order per the last sort
    ''' column's indicator. It scans from the oldest end, counts rows before the cutoff, stops at
    ''' the first row inside the window, and removes the counted rows in one block.
    ''' </summary>
    Private Sub RemoveOldEvents()
        Dim iRemove As Integer = 0
        If m_cfgLog IsNot Nothing AndAlso m_cfgLog.IsRolling Then
            With sprLog.ActiveSheet
                If .RowCount > 0 Then
                    Dim iNumRows As Integer
                    Dim col As Column = .Columns(m_iSortLastColumn)
                    If col IsNot Nothing Then
                        Dim dtOldest As Date = Date.Now.Subtract(m_cfgLog.RollingDuration)
                        If col.SortIndicator = SortIndicator.Descending Then
                            iNumRows = .RowCount - 1
                            For iRow As Integer = iNumRows To 0 Step -1
                                ' CompareTo <= 0 means the cutoff is at or before the row's time,
                                ' so this row and those beyond it are kept.
                                If dtOldest.CompareTo(.Cells(iRow, ColumnIndexTimeStamp).Value) <= 0 Then
                                    Exit For
                                Else
                                    iRemove += 1
                                End If
                            Next iRow
                            ' For example, with 10 rows descending and the last 3 expired, iRemove
                            ' is 3 and RemoveRows(7, 3) drops them.
                            If iRemove > 0 Then .RemoveRows(.RowCount - iRemove, iRemove)
                        Else
                            For iRow As Integer = 0 To .RowCount - 1
                                If dtOldest.CompareTo(.Cells(iRow, ColumnIndexTimeStamp).Value) <= 0 Then
                                    Exit For
                                Else
                                    iRemove += 1
                                End If
                            Next iRow
                            ' In ascending order expired rows sit at the top. For example, 2
                            ' expired rows give RemoveRows(0, 2).
                            If iRemove > 0 Then .RemoveRows(0, iRemove)
                        End If
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' While hidden it only flags the grid dirty. Otherwise it derives the window and clears the
    ''' grid, bulk-loads the rows with sorting off, re-sorts on the last column, widens columns and
    ''' selects the newest row.
    ''' </summary>
    Private Sub BuildLog()
        If Not Me.Visible Then
            m_bBuildLog = True
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        Dim dtStart, dtStop As Date
        If m_cfgLog IsNot Nothing Then
            If m_cfgLog.IsRolling Then
                dtStop = Date.Now()
                dtStart = dtStop.Subtract(m_cfgLog.RollingDuration)
            Else
                dtStart = m_cfgLog.StartTime
                dtStop = m_cfgLog.EndTime
            End If
        Else
            dtStop = Date.Now()
            ' Without a config the query covers the last seven days.
            dtStart = dtStop.Subtract(New TimeSpan(7, 0, 0, 0))
        End If
        sprLog.ActiveSheet.RowCount = 0
        sprLog.SuspendLayout()
        m_bSortEnabled = False
        ' Both bounds are inclusive. Ordering by id for equal timestamps makes the key counter
        ' follow insertion order.
        Dim sSQL As String = "SELECT date_time, type, user_name, message FROM event_log WHERE date_time >= " + DatabaseServices.DB.Main.Convert.DateTimeToSql(dtStart) + " AND date_time <= " + DatabaseServices.DB.Main.Convert.DateTimeToSql(dtStop) + " ORDER BY date_time, id"
        Dim dr As IDataReader = DatabaseServices.DB.Main.SqlSelect(sSQL)
        If dr IsNot Nothing Then
            Do While dr.Read()
                ' The type byte is cast to LogEntryType, and each record still passes
                ' AddLogEntry's window filter.
                AddLogEntry(dr.GetDateTime(0), CType(dr.GetByte(1), LogEntryType), dr.GetString(2), dr.GetString(3))
            Loop
            dr.Close()
            dr.Dispose()
        End If
        m_bSortEnabled = True
        sprLog.ActiveSheet.AutoSortColumn(m_iSortLastColumn)
        Dim iColWidth, iCol As Integer
        With sprLog.ActiveSheet
            ' Each column becomes its preferred width plus one third, but only grows and never
            ' shrinks. For example, preferred 90 gives 120; a column already at 150 stays at 150.
            For iCol = .ColumnCount - 1 To 0 Step -1
                iColWidth = CInt(.GetPreferredColumnWidth(iCol, False))
                iColWidth += iColWidth \ 3
                If iColWidth > .GetColumnWidth(iCol) Then .SetColumnWidth(iCol, iColWidth)
            Next iCol
            ' iCol is reused as a row index: the last row when ascending, the first when
            ' descending. Sorted by time, that is the newest entry.
            If m_bSortAscending Then
                iCol = .RowCount - 1
            Else
                iCol = 0
            End If
            .SetActiveCell(iCol, ColumnIndexTimeStamp, True)
        End With
        sprLog.ResumeLayout()
        m_bBuildLog = False
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Prints a clone of the sheet, starting from the grid's current page. The progress form prints
    ''' on show and closes at the end, then settings are copied back and the clone is disposed.
    ''' </summary>
    Private Sub ShowPrintDialog()
        If dlgPrint.ShowDialog = DialogResult.OK Then
            docPrinter.Font = sprLog.Font
            docPrinter.Spreadsheet = Nothing
            docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprLog.ActiveSheet)
            docPrinter.SetCurrentPageFrom(sprLog)
            Dim frmPrintProgress As New Printing.FormPrintProgress With {.Document = docPrinter, _
                                                                         .PrintOnShow = True, _
                                                                         .CloseOnEndPrint = True}
            frmPrintProgress.ShowDialog()
            frmPrintProgress.Dispose()
            docPrinter.CopySettingsTo(sprLog.ActiveSheet)
            docPrinter.Spreadsheet.Dispose()
            docPrinter.Spreadsheet = Nothing
        End If
    End Sub
#End Region

End Class
End Namespace
