Imports FarPoint.Win.Spread
Imports DortaTra.Client.Viewing
Imports DortaTra.Client.Security
Imports DortaTra.Client.Printing
Imports DortaTra.Core
Imports DortaTra.WinForms
Imports Bribelio.DortaTra.Service.DataTables
Imports Security

Namespace DataTables
''' <summary>
''' Read-only view of a single data table. It is shown through a view link whose first argument is
''' the table ID, and it rebuilds when that table changes.
''' </summary>
Public Class FormViewDataTable

    Implements IFormView

#Region " Members "

    'Views 
    Private WithEvents m_ctlView As New ViewController(Me)
    ''' <summary>
    ''' The task panel raises the same six commands as the view controller, and its handlers below
    ''' forward each one to the matching m_ctlView handler, so both entry points run the same code.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As New FormPanelDataTable

    'Table Builder
    Private m_tableBuilder As New DataTableBuilder

#End Region

#Region " Form Event Handlers "

    ''' <summary>
    ''' Margins are in hundredths of an inch, so 75 gives 0.75 inch on each side of the page;
    ''' printing, preview and the Excel save all start from these page settings.
    ''' </summary>
    Private Sub FormViewDataTable_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Setup printer document (margins in hundredths of an inch)
        docPrinter.DefaultPageSettings.Margins.Left = 75
        docPrinter.DefaultPageSettings.Margins.Right = 75
        docPrinter.DefaultPageSettings.Margins.Top = 75
        docPrinter.DefaultPageSettings.Margins.Bottom = 75
        docPrinter.DefaultPageSettings.Landscape = False

        'Setup appearance of spreadsheet
        sprTable.SetCursor(FarPoint.Win.Spread.CursorType.ActiveCell, Cursors.Arrow)
        sprTable.SetCursor(FarPoint.Win.Spread.CursorType.TableCell, Cursors.Arrow)
        sprTable.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Floating
        With sprTable.ActiveSheet.PrintInfo
            .PageOrder = PrintPageOrder.OverThenDown
            .ShowColumnHeader = FarPoint.Win.Spread.PrintHeader.Hide
            .ShowRowHeader = FarPoint.Win.Spread.PrintHeader.Hide
            .UseMax = False
        End With

        'Setup table builder; Config stays Nothing until a view link supplies a table ID
        m_tableBuilder.Control = sprTable
        m_tableBuilder.Config = Nothing

        'Save As Filter
        dlgSaveAs.Filter = Strings.DataTableSaveAsFilter

        'Listen for changes to data tables
        AddHandler DataTableServices.ModifiedDataTable, AddressOf DataTableServices_ModifiedDataTable

    End Sub

    ''' <summary>
    ''' Disposed undoes the subscription made in Load, so DataTableServices stops calling this
    ''' form's handler, and it releases the table builder.
    ''' </summary>
    Private Sub FormViewDataTable_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed

        RemoveHandler DataTableServices.ModifiedDataTable, AddressOf DataTableServices_ModifiedDataTable
        m_tableBuilder.Dispose()

    End Sub

#End Region

#Region " View Controller Event Handlers "

    ''' <summary>
    ''' The commands are enabled only when the link carries at least one argument. If the first
    ''' argument is not an Integer, the commands are still enabled but Config keeps whatever it held
    ''' before.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(sender As Object, e As EventArgsViewLink) Handles m_ctlView.ShowedView

        If e IsNot Nothing AndAlso
            e.ViewLink IsNot Nothing AndAlso
            e.ViewLink.ViewArguments IsNot Nothing AndAlso
            e.ViewLink.ViewArguments.Length > 0 Then

            'Update the state of the commands
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.New, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, True))

            If TypeOf e.ViewLink.ViewArguments(0) Is Integer Then

                'Get the config
                Dim iTableID As Integer = DirectCast(e.ViewLink.ViewArguments(0), Integer)
                ' Every command handler below treats m_tableBuilder.Config as the current table,
                ' and the task panel is given that same object so its details match the displayed
                ' table.
                m_tableBuilder.Config = DataTableServices.Items(iTableID)
                m_frmTaskPanel.SelectedItem = m_tableBuilder.Config

                'Build the table; a rolling table is rebuilt every time it is shown
                BuildTable()

            End If

        End If

    End Sub

    Private Sub m_ctlView_CommandNew(sender As Object, e As EventArgs) Handles m_ctlView.CommandNew

        'Create a new table and show it
        Dim cfgNew As ConfigDataTable = DataTableWindowServices.CreateDataTable()
        If cfgNew IsNot Nothing Then
            ' The new link uses this form's own view ID with the new table's ID as its only
            ' argument, which is the shape ShowedView reads.
            Dim view_link As New ViewLink(m_ctlView.ViewID, New Object() {cfgNew.DataTableID})
            view_link.Invoke()
        End If

    End Sub

    Private Sub m_ctlView_CommandSetup(sender As Object, e As EventArgs) Handles m_ctlView.CommandSetup

        ' With no table loaded, Setup does nothing.
        If m_tableBuilder.Config IsNot Nothing Then
            DataTableWindowServices.SetupDataTable(m_tableBuilder.Config.DataTableID)
        End If

    End Sub

    Private Sub m_ctlView_CommandDelete(sender As Object, e As EventArgs) Handles m_ctlView.CommandDelete

        ' The checks run in order: a table must be loaded, the user must hold at least User
        ' authority, a current user must exist, and then ownership is checked. Any failed check
        ' ends the delete without a change.
        If m_tableBuilder.Config Is Nothing OrElse
            Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then
            Return
        End If

        Dim cfgUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
        If cfgUser Is Nothing Then Return

        'Users below Admin may delete only the tables they own
        If cfgUser.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso
            m_tableBuilder.Config.OwnerID <> cfgUser.UserID Then
            ' CompareTo below zero means the user's authority ranks under Admin; such a user gets
            ' this error unless their UserID equals the table's OwnerID.
            MessageBox.Show(Strings.ErrorDataTableCantDeleteConfigYouDontOwn, MessageBoxType.Error)
            Return
        End If

        ' AndAlso means the user is asked to authenticate only after answering Yes; declining
        ' either prompt leaves the table in place.
        If MessageBox.Show(Strings.MessageDataTableOkToDelete, MessageBoxType.Question) = DialogResult.Yes AndAlso
            SecurityWindowServices.AuthenticateCurrentUser() Then

            ' The config is taken before the removal, so the log entry can still build the table's
            ' name afterwards.
            Dim cfgTable As ConfigDataTable = m_tableBuilder.Config

            'Redirect the view to its parent view before deleting the table
            Dim view_link As ViewLink = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me), New Object() {cfgTable.DataTableID})
            ' The link is found by this view's ID and this table's ID. If no link is found, or it
            ' has no parent, the view is not redirected, but the table is still removed.
            If view_link IsNot Nothing AndAlso view_link.ParentViewLink IsNot Nothing Then
                view_link.ParentViewLink.Invoke()
            End If

            ' The log entry is written only when Remove reports success.
            If DataTableServices.Items.Remove(cfgTable.DataTableID) Then
                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Delete, String.Format(Strings.LogDataTableDeleted, DataTableServices.BuildUniqueName(cfgTable)), False)
            End If
        End If

    End Sub

    Private Sub m_ctlView_CommandSaveAs(sender As Object, e As EventArgs) Handles m_ctlView.CommandSaveAs

        If dlgSaveAs.ShowDialog() = Global.System.Windows.Forms.DialogResult.OK AndAlso
            dlgSaveAs.FileName.Length > 0 Then

            ' FilterIndex 2 writes a delimited text file; every other filter index writes an Excel
            ' file.
            Select Case dlgSaveAs.FilterIndex
                Case 2

                    ' The field separator differs from the decimal separator: "," or else ";".
                    Dim separator As String = Global.System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberDecimalSeparator
                    ' For example, a culture whose decimal separator is "." gives ",", and a
                    ' culture that uses "," gives ";".
                    separator = If(Not separator.Equals(","), ",", ";")

                    Try
                        ' The text file has no header rows, ends each line with
                        ' Environment.NewLine and quotes fields with the double-quote character.
                        sprTable.ActiveSheet.SaveTextFile(dlgSaveAs.FileName, True, Model.IncludeHeaders.None, Environment.NewLine, separator, ControlChars.Quote)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, MessageBoxType.Exception)
                    End Try

                Case Else

                    'Headers are shown and protection lifted only for the Excel save
                    With sprTable.ActiveSheet
                        ' The catch only shows the error, so execution always reaches the three
                        ' lines after the Try, which hide the headers and protect the sheet again
                        ' whether or not the save worked.
                        .RowHeaderVisible = True
                        .ColumnHeaderVisible = True
                        .Protect = False

                        Try
                            docPrinter.DocumentName = DataTableServices.BuildUniqueName(m_tableBuilder.Config)
                            ' The printer's page settings are copied to the sheet only when a
                            ' valid printer exists; otherwise the file is saved with the sheet's
                            ' current print settings.
                            If docPrinter.PrinterSettings.IsValid Then
                                docPrinter.CopySettingsTo(sprTable.ActiveSheet)
                                .PrintInfo.Footer = .PrintInfo.Footer.Replace("/n", String.Empty)
                            End If

                            sprTable.SaveExcel(dlgSaveAs.FileName)
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, MessageBoxType.Exception)
                        End Try
                        .RowHeaderVisible = False
                        .ColumnHeaderVisible = False
                        .Protect = True
                    End With
            End Select
        End If

    End Sub

    Private Sub m_ctlView_CommandPrint(sender As Object, e As EventArgs) Handles m_ctlView.CommandPrint

        ' BeginInvoke queues ShowPrintDialog on this form's message loop, so the print dialog
        ' opens only after the current command handler has returned.
        Me.BeginInvoke(New MethodInvoker(AddressOf ShowPrintDialog))

    End Sub

    Private Sub m_ctlView_CommandPrintPreview(sender As Object, e As EventArgs) Handles m_ctlView.CommandPrintPreview

        ' Without a valid printer, the user sees an error and no clone is made.
        If docPrinter.PrinterSettings.IsValid Then

            'The preview prints a clone, so paging cannot alter the displayed table
            docPrinter.DocumentName = DataTableServices.BuildUniqueName(m_tableBuilder.Config)
            docPrinter.Font = sprTable.Font
            docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprTable.ActiveSheet)

            Using preview_dialog As New FormPrintPreviewSpreadsheet
            preview_dialog.Document = docPrinter
            preview_dialog.ShowDialog()
            End Using

            ' After the preview closes, settings changed there are copied to the displayed sheet.
            ' The clone is then disposed and cleared, so the next print or preview starts from a
            ' new clone.
            docPrinter.CopySettingsTo(sprTable.ActiveSheet)
            docPrinter.Spreadsheet.Dispose()
            docPrinter.Spreadsheet = Nothing
        Else
            MessageBox.Show(Strings.PrintingNoPrinterInstalled, MessageBoxType.Error)
        End If

    End Sub

#End Region

#Region " Task Panel Event Handlers "

    Private Sub m_frmTaskPanel_CommandNew(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandNew
        m_ctlView_CommandNew(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSetup(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandSetup
        m_ctlView_CommandSetup(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandDelete(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandDelete
        m_ctlView_CommandDelete(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSaveAs(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandSaveAs
        m_ctlView_CommandSaveAs(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandPrint(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandPrint
        m_ctlView_CommandPrint(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandPrintPreview(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandPrintPreview
        m_ctlView_CommandPrintPreview(sender, e)
    End Sub

#End Region

#Region " DataTableServices Event Handlers "

    ''' <summary>
    ''' The event can come for any table. Nothing is done until this form has a table loaded.
    ''' </summary>
    Private Sub DataTableServices_ModifiedDataTable(sender As Object, e As EventArgsDataTable)

        If e IsNot Nothing AndAlso
            e.DataTable IsNot Nothing AndAlso
            m_tableBuilder.Config IsNot Nothing Then

            ' The task panel is refreshed whenever any table changes, but the table is rebuilt
            ' only when the changed table's ID matches the loaded one.
            m_frmTaskPanel.SelectedItem = m_tableBuilder.Config

            'If our table was modified, then rebuild
            If e.DataTable.DataTableID = m_tableBuilder.Config.DataTableID Then
                BuildTable()
            End If

        End If

    End Sub

#End Region

#Region " IFormView Interface "

    ''' <summary>
    ''' ShowedView raises this event to enable the six commands in the host.
    ''' </summary>
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

    Public ReadOnly Property Controller As ViewController Implements IFormView.Controller
        Get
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
            Return m_frmTaskPanel
        End Get
    End Property

#End Region

#Region " Helper Functions "

    Private Sub BuildTable()

        Cursor = Cursors.WaitCursor
        ' ToBeEdited is cleared before each Build, so only the current build can set it and show
        ' the message.
        m_tableBuilder.ToBeEdited = False
        m_tableBuilder.Build()
        Cursor = Cursors.Arrow

        ' The builder stops at its row limit; the user must narrow the table to see the rest.
        If m_tableBuilder.ToBeEdited Then
            MessageBox.Show(Strings.MessageDataTableTooManyRows, MessageBoxType.Information)
        End If

    End Sub

    Private Sub ShowPrintDialog()

        If dlgPrint.ShowDialog() = DialogResult.OK Then

            docPrinter.DocumentName = DataTableServices.BuildUniqueName(m_tableBuilder.Config)
            docPrinter.Font = sprTable.Font
            ' The document's spreadsheet is cleared before the clone is set, so it never points at
            ' an earlier printout.
            docPrinter.Spreadsheet = Nothing

            'Create spreadsheet printout; the current page follows the on-screen sheet
            docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprTable.ActiveSheet)
            ' The clone gets its current page from the on-screen sheet, and then the clone is
            ' printed instead of the displayed sheet.
            docPrinter.SetCurrentPageFrom(sprTable)

            'The progress dialog prints when shown and closes when printing ends
            Dim printDialog As New FormPrintProgress
            printDialog.Document = docPrinter
            printDialog.PrintOnShow = True
            printDialog.CloseOnEndPrint = True
            ' ShowDialog returns only after the progress form closes, which CloseOnEndPrint makes
            ' happen when printing ends. Only then are the settings copied back and the clone
            ' disposed.
            printDialog.ShowDialog()
            printDialog.Dispose()

            docPrinter.CopySettingsTo(sprTable.ActiveSheet)
            docPrinter.Spreadsheet.Dispose()
            docPrinter.Spreadsheet = Nothing

        End If

    End Sub

#End Region

End Class
End Namespace
