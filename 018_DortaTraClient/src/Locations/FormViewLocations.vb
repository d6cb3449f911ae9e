' Shows every configured location in a spreadsheet grid and lets an administrator toggle each
' location's valid-for-portables flag, open a location's setup, sort, print, preview and export
' the list. The view controller and the task panel both raise commands, and each task panel
' command is passed to the same handler as the matching view command. The grid is filled once, on
' the first show of the view, from LocationServices.Items. After that, ModifiedLocation
' notifications keep the name cells current. Sorting is tracked in m_iSortLastColumn and
' m_bSortAscending, and the AutoSortingColumn handler applies that state in place of the grid's
' own sort.
Imports System.ComponentModel
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports DortaTra.Client.Printing
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.WinForms

Namespace Locations

    Partial Public Class FormViewLocations : Implements IFormView

#Region "Constants"

        ''' <summary>
        ''' The four indexes fix the column order used by BuildList and every handler; the setup
        ''' command reads the column after this one, so the number column must stay at index 1.
        ''' </summary>
        Private Const ColumnIndexValidPortable As Integer = 0                       ' Column index for valid for portable values.
        Private Const ColumnIndexNumber As Integer = 1                              ' Column index for location numbers.
        Private Const ColumnIndexShortName As Integer = 2                           ' Column index for short names.
        Private Const ColumnIndexLongName As Integer = 3                            ' Column index for long names.

#End Region

#Region "Events"

        ''' <summary>
        ''' Raised when the view is shown to tell the host which commands to enable for this view.
        ''' </summary>
        Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

#End Region

#Region "User Members"

        ''' <summary>
        ''' Created with this form as its owner; its ShowedView, QueryCanShowView and command events
        ''' drive the handlers below.
        ''' </summary>
        Private WithEvents m_ctlView As New ViewController(Me)                      ' View controller.
        Private WithEvents m_frmTaskPanel As New FormPanelLocations                 ' Task panel form.
        ''' <summary>
        ''' Starts at 1, the number column, so the first sort is by location number.
        ''' </summary>
        Private m_iSortLastColumn As Integer = 1                                    ' Last column sorted.
        Private m_bSortAscending As Boolean = True                                  ' Set to sort ascending.
        ''' <summary>
        ''' Each of these cell types is shared by every row that uses it, so the settings made in
        ''' Load apply to all those cells at once.
        ''' </summary>
        Private m_ctNumber As New NumberCellType                                    ' Number cell type.
        Private m_ctText As New TextCellType                                        ' Text cell type.
        Private m_ctCheckbox As New CheckBoxCellType                                ' Checkbox cell type.

#End Region

#Region "User Event Handlers"

#Region "Form Event Handlers"

        ''' <summary>
        ''' Sets up the printer, the grid layout and the shared cell types, and leaves the sheet
        ''' empty so the first ShowedView calls BuildList.
        ''' </summary>
        Private Sub FormViewLocations_Load(sender As Object, e As EventArgs) Handles MyBase.Load

            ' Set the print title.
            docPrinter.DocumentName = Strings.ViewLocations

            ' Set margins.
            docPrinter.DefaultPageSettings.Margins.Left = 75
            ' Margins are in hundredths of an inch, so 75 gives a three-quarter inch border on
            ' each side.
            docPrinter.DefaultPageSettings.Margins.Right = 75
            docPrinter.DefaultPageSettings.Margins.Top = 75
            docPrinter.DefaultPageSettings.Margins.Bottom = 75

            ' Set orientation to portrait.
            docPrinter.DefaultPageSettings.Landscape = False

            ' Column labels come from localized strings and are keyed by the index constants, not
            ' by their position in the designer.
            With sprLocations.ActiveSheet


                ' Set the column headings.
                .Columns(ColumnIndexValidPortable).Label = Strings.LocationsColumnValidPortable
                .Columns(ColumnIndexNumber).Label = Strings.LocationsColumnNumber
                .Columns(ColumnIndexShortName).Label = Strings.LocationsColumnShortName
                .Columns(ColumnIndexLongName).Label = Strings.LocationsColumnLongName

                ' Headings left aligned.
                For Each c As Column In .ColumnHeader.Columns
                    ' Header columns that are Nothing are skipped.
                    If c IsNot Nothing Then c.HorizontalAlignment = CellHorizontalAlignment.Left
                Next

                ' Print settings.
                With .PrintInfo
                    ' Wide sheets print across first, then down, with column headings but no row
                    ' headers, grid lines or used-range limit.
                    .PageOrder = PrintPageOrder.OverThenDown
                    .ShowColumnHeader = PrintHeader.Show
                    .ShowRowHeader = PrintHeader.Hide
                    .ShowGrid = False
                    .UseMax = False
                End With

                ' No selection cursors.
                sprLocations.SetCursor(CursorType.ColumnHeader, Cursors.Arrow)
                ' Arrow cursors over headers and cells, so the grid does not show selection or
                ' resize cursors.
                sprLocations.SetCursor(CursorType.Normal, Cursors.Arrow)

                ' Text tool tips.
                sprLocations.TextTipPolicy = TextTipPolicy.Floating
                ' A cell whose text does not fit shows a floating tip after 200 ms.
                sprLocations.TextTipDelay = 200

                ' Clear the spreadsheet.
                .RowCount = 0

            End With

            ' Set the cell numeric spec.
            If m_ctNumber IsNot Nothing Then m_ctNumber.DecimalPlaces = 0

            ' Set the cell text spec.
            If m_ctText IsNot Nothing Then m_ctText.ReadOnly = True

            ' Set the cell heading column (i.e., the column selected for sort).
            sprLocations.ActiveSheet.AutoSortColumn(m_iSortLastColumn)

            ' Wire up event handlers.
            AddHandler DortaTra.Database.Locations.LocationServices.ModifiedLocation, AddressOf LocationServices_ModifiedLocation

        End Sub

        ''' <summary>
        ''' Removes the handler that Load added to LocationServices.ModifiedLocation, so a disposed
        ''' form no longer gets location updates from that event source.
        ''' </summary>
        Private Sub FormViewLocations_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed

            ' Unwire event handlers.
            RemoveHandler DortaTra.Database.Locations.LocationServices.ModifiedLocation, AddressOf LocationServices_ModifiedLocation

        End Sub

#End Region

#Region "Control Event Handlers"

        ''' <summary>
        ''' Enter opens the setup window for the active row; marking the key handled keeps the grid
        ''' from also moving to the next row.
        ''' </summary>
        Private Sub sprLocations_KeyDown(sender As Object, e As KeyEventArgs) Handles sprLocations.KeyDown
            If e IsNot Nothing AndAlso e.KeyCode = Keys.Enter Then
                ' Setup a location.
                e.Handled = True
                m_ctlView_CommandSetup(Me, EventArgs.Empty)
            End If
        End Sub


        ''' <summary>
        ''' A double click on a column header acts as a single header click and so sorts; on a cell
        ''' it opens setup; row headers are ignored.
        ''' </summary>
        Private Sub sprLocations_CellDoubleClick(sender As Object, e As FarPoint.Win.Spread.CellClickEventArgs) Handles sprLocations.CellDoubleClick
            If e IsNot Nothing AndAlso Not e.RowHeader Then
                If e.ColumnHeader Then
                    sprLocations_CellClick(sender, e)
                Else
                    m_ctlView_CommandSetup(Me, EventArgs.Empty)
                End If
            End If
        End Sub

        ''' <summary>
        ''' A header click sorts by that column; a click in the valid-for-portables column flips
        ''' that row's flag and writes it back to the location data.
        ''' </summary>
        Private Sub sprLocations_CellClick(sender As Object, e As FarPoint.Win.Spread.CellClickEventArgs) Handles sprLocations.CellClick

            If e IsNot Nothing Then

                If e.ColumnHeader Then

                    ' Sort a column.
                    If m_iSortLastColumn = e.Column Then m_bSortAscending = Not m_bSortAscending
                    ' Example: if the last sort was column 1 ascending, clicking column 1 again
                    ' sorts it descending; then clicking column 2 sorts column 2 and keeps the
                    ' descending direction.
                    m_iSortLastColumn = e.Column
                    ' This raises AutoSortingColumn, where the indicators are set and the sort
                    ' direction is applied.
                    sprLocations.ActiveSheet.AutoSortColumn(e.Column)

                ElseIf Not e.RowHeader AndAlso e.Column = ColumnIndexValidPortable Then

                    ' Switch the valid for portable cell.
                    Dim bValidForPortables As Boolean = False
                    With sprLocations.ActiveSheet
                        ' Flips the stored value; a True cell becomes False, and any other value,
                        ' Nothing included, becomes True.
                        bValidForPortables = CBool(IIf(CBool(.Cells(e.Row, ColumnIndexValidPortable).Value), False, True))
                        .Cells(e.Row, ColumnIndexValidPortable).Value = bValidForPortables

                        ' Update the cached location data.
                        Dim iLocationID As Integer = CInt(.Cells(e.Row, ColumnIndexNumber).Value)
                        ' The lookup only runs when the ID is no larger than Items.Count;
                        ' otherwise the checkbox changes but the location data does not.
                        If iLocationID <= DortaTra.Database.Locations.LocationServices.Items.Count Then
                            Dim lctModified As DortaTra.DataStructures.Locations.ConfigLocation = DortaTra.Database.Locations.LocationServices.Items(iLocationID)
                            If lctModified IsNot Nothing Then
                                lctModified.ValidForPortables = bValidForPortables
                                ' Update is given the ID after the cached ConfigLocation has been
                                ' changed in place.
                                DortaTra.Database.Locations.LocationServices.Update(iLocationID)
                            End If
                        End If
                    End With

                End If

            End If

        End Sub

        ''' <summary>
        ''' Runs for every AutoSortColumn call in this form and for header sorts started by the
        ''' grid.
        ''' </summary>
        Private Sub sprLocations_AutoSortingColumn(sender As Object, e As FarPoint.Win.Spread.AutoSortingColumnEventArgs) Handles sprLocations.AutoSortingColumn

            ' Sort a column.
            If e IsNot Nothing Then

                For Each c As Column In e.Sheet.ColumnHeader.Columns
                    If c IsNot Nothing Then
                        ' Only the sorted column shows an indicator, pointing the way
                        ' m_bSortAscending says; every other column's indicator is cleared.
                        If (c.Index = e.Column) Then
                            If (m_bSortAscending) Then
                                c.SortIndicator = Model.SortIndicator.Ascending
                            Else
                                c.SortIndicator = Model.SortIndicator.Descending
                            End If
                            c.ShowSortIndicator = True
                        Else
                            c.SortIndicator = Model.SortIndicator.None
                            c.ShowSortIndicator = False
                        End If
                    End If
                Next

                ' Cancelling stops the grid's own sort; SortRows then sorts by m_bSortAscending
                ' instead of the direction the grid chose.
                e.Cancel = True
                e.Sheet.SortRows(e.Column, m_bSortAscending, True)
            End If

        End Sub

#End Region

#Region "View Link Event Handlers"

        ''' <summary>
        ''' New and Delete stay disabled because this view only edits existing locations; Setup,
        ''' Save As, Print and Print Preview are enabled.
        ''' </summary>
        Private Sub m_ctlView_ShowedView(sender As Object, e As EventArgsViewLink) Handles m_ctlView.ShowedView
            ' Update command states.
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.New, False))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, False))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, True))
            ' Build the list.
            If sprLocations.ActiveSheet.RowCount <= 0 Then BuildList()
        End Sub

        ''' <summary>
        ''' The view refuses to open for a user without the Admin authority; with a Nothing argument
        ''' nothing is changed.
        ''' </summary>
        Private Sub m_ctlView_QueryCanShowView(sender As Object, e As EventArgsViewLinkCanShow) Handles m_ctlView.QueryCanShowView
            ' Check permissions.
            If Not Security.SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.Admin) Then
                If e IsNot Nothing Then e.CanShow = False
            End If
        End Sub

        ''' <summary>
        ''' Reads the active row and opens setup only when that row index lies between 0 and
        ''' RowCount - 1, so an empty grid or no active row does nothing.
        ''' </summary>
        Private Sub m_ctlView_CommandSetup(sender As Object, e As EventArgs) Handles m_ctlView.CommandSetup

            With sprLocations.ActiveSheet

                ' Get the selected location.
                Dim iRow As Integer = .ActiveRowIndex
                If iRow >= 0 AndAlso iRow < .RowCount Then

                    ' Open setup window for the selected location.
                    Dim iIndex As Integer = DirectCast(.Cells(iRow, ColumnIndexValidPortable + 1).Value, Integer)
                    Locations.LocationWindowServices.SetupLocation(iIndex)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Saves the visible sheet either as delimited text or as an Excel workbook, depending on
        ''' the filter the user picked.
        ''' </summary>
        Private Sub m_ctlView_CommandSaveAs(sender As Object, e As EventArgs) Handles m_ctlView.CommandSaveAs

            If dlgSaveAs IsNot Nothing Then

                ' Set the filter.
                dlgSaveAs.Filter = Strings.LocationsSaveAsFilter

                ' Save file.
                If dlgSaveAs.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' An OK with an empty file name saves nothing.
                    If dlgSaveAs.FileName.Length > 0 Then

                        Dim sSeparator As String

                        ' FilterIndex counts from 1, so 2 is the second entry in
                        ' LocationsSaveAsFilter; every other index saves as Excel.
                        Select Case dlgSaveAs.FilterIndex
                            Case 2

                                ' Save as csv file.
                                sSeparator = System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberDecimalSeparator

                                ' Uses a comma between values unless the culture's decimal
                                ' separator is a comma; for example, with "," as the decimal
                                ' separator, ";" is used so numbers keep their commas.
                                sSeparator = Eval.IIf(Not sSeparator.Equals(","), ",", ";")

                                Try

                                    ' Writes the rows without headers, ends each row with the
                                    ' system newline and puts a double quote around each value; a
                                    ' failure shows the error message and nothing else.
                                    sprLocations.ActiveSheet.SaveTextFile(dlgSaveAs.FileName, True, _
                                                                          FarPoint.Win.Spread.Model.IncludeHeaders.None, _
                                                                          System.Environment.NewLine, sSeparator, """")
                                Catch ex As Exception
                                    MessageBox.Show(ex.Message, MessageBoxType.Failed)
                                End Try

                            Case Else

                                ' Save as xls file.
                                With sprLocations.ActiveSheet

                                    ' Row headers are shown and protection is lifted only for the
                                    ' export; both are put back after the Try, including when
                                    ' saving fails.
                                    .RowHeaderVisible = True
                                    .Protect = False

                                    Try

                                        If docPrinter.PrinterSettings.IsValid Then
                                            ' With a valid printer, the current page setup is
                                            ' copied into the sheet so the workbook keeps it, and
                                            ' "/n" is removed from the footer before saving.
                                            docPrinter.CopySettingsTo(sprLocations.ActiveSheet)
                                            .PrintInfo.Footer = .PrintInfo.Footer.Replace("/n", String.Empty)
                                        End If

                                        sprLocations.SaveExcel(dlgSaveAs.FileName)

                                    Catch ex As Exception
                                        MessageBox.Show(ex.Message, MessageBoxType.Failed)
                                    End Try

                                    .RowHeaderVisible = False
                                    .Protect = True
                                End With

                        End Select

                    End If
                End If
            End If
        End Sub

        Private Sub m_ctlView_CommandPrint(sender As Object, e As EventArgs) Handles m_ctlView.CommandPrint
            ' Posts the print dialog to the message queue, so the command handler returns before
            ' the modal dialog opens.
            BeginInvoke(New MethodInvoker(AddressOf ShowPrintDialog))
        End Sub

        ''' <summary>
        ''' Previews a clone of the sheet, so the visible grid is not changed; without a valid
        ''' printer only a warning is shown.
        ''' </summary>
        Private Sub m_ctlView_CommandPrintPreview(sender As Object, e As EventArgs) Handles m_ctlView.CommandPrintPreview

            If docPrinter.PrinterSettings.IsValid Then
                docPrinter.Font = sprLocations.Font
                docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprLocations.ActiveSheet)

                Dim frm As New FormPrintPreviewSpreadsheet With {
                    .Document = docPrinter
                }
                frm.ShowDialog()
                frm.Dispose()

                ' Copies any page settings changed in the preview back to the grid, so later
                ' prints and Excel exports use them.
                docPrinter.CopySettingsTo(sprLocations.ActiveSheet)

                ' The clone belongs only to this preview and is disposed and cleared once the
                ' dialog closes.
                docPrinter.Spreadsheet.Dispose()
                docPrinter.Spreadsheet = Nothing

            Else
                MessageBox.Show(Strings.PrintingNoPrinterInstalled, MessageBoxType.Warning)
            End If

        End Sub

#End Region

#Region "Task Panel Event Handlers"

        ''' <summary>
        ''' Task panel commands call the same handlers as the view controller, so both routes behave
        ''' alike.
        ''' </summary>
        Private Sub m_frmTaskPanel_CommandSetup(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandSetup
            m_ctlView_CommandSetup(sender, e)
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

#Region "Cached Information Event Handlers"

        ''' <summary>
        ''' Finds the row whose number matches the changed location, refreshes its names, then
        ''' re-sorts so the row moves to its new place.
        ''' </summary>
        Private Sub LocationServices_ModifiedLocation(ByVal sender As Object, ByVal e As DortaTra.DataStructures.Locations.EventArgsLocation)
            ' Handle a modified location.
            If e IsNot Nothing AndAlso e.Location IsNot Nothing Then
                With sprLocations.ActiveSheet

                    ' Update the short and long names.
                    For iRow As Integer = 0 To .RowCount - 1
                        ' The first matching row is updated and the loop stops there, because each
                        ' location ID appears in only one row.
                        Dim iLocationID As Integer = DirectCast(.Cells(iRow, ColumnIndexNumber).Value, Integer)
                        If iLocationID = e.Location.ID Then
                            .Cells(iRow, ColumnIndexShortName).Text = e.Location.NameShort
                            .Cells(iRow, ColumnIndexLongName).Text = e.Location.NameLong
                            ' Update the column width.
                            With .Columns(ColumnIndexLongName)
                                ' The long-name column is only ever made wider: for example, a
                                ' preferred width of 100 gives a target of 150, applied when the
                                ' column is narrower than that.
                                Dim dblWidth As Single = .GetPreferredWidth()
                                dblWidth += (dblWidth / 2)
                                If .Width < dblWidth Then .Width = dblWidth
                            End With
                            Exit For
                        End If
                    Next

                    ' Sort the columns.
                    .AutoSortColumn(m_iSortLastColumn)

                End With
            End If
        End Sub

#End Region

#End Region

#Region "IFormView Implements"

        ''' <summary>
        ''' These properties give the host the controller, the form and the task panel through
        ''' IFormView.
        ''' </summary>
        Public ReadOnly Property Controller As ViewController Implements IFormView.Controller
            Get
                Return m_ctlView
            End Get
        End Property

        Public ReadOnly Property Form As Form Implements IFormView.Form
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property TaskPanel As DortaTra.Client.Viewing.IFormPanel Implements DortaTra.Client.Viewing.IFormView.TaskPanel
            Get
                Return m_frmTaskPanel
            End Get
        End Property


#End Region

#Region "Main Methods"

        ''' <summary>
        ''' Clears the grid and adds one row for each ID from MinLocationID to MaxLocationID that
        ''' has a location in LocationServices.Items; IDs with no location are skipped.
        ''' </summary>
        Private Sub BuildList()

            ' Clear spreadsheet.
            sprLocations.ActiveSheet.RowCount = 0

            ' Suspend layout to reduce flicker.
            sprLocations.SuspendLayout()

            ' For each location in the location database.
            For iLocationID As Integer = DortaTra.DataStructures.Locations.Constants.MinLocationID To DortaTra.DataStructures.Locations.Constants.MaxLocationID

                ' Get location.
                Dim lctLoad As DortaTra.DataStructures.Locations.ConfigLocation = DortaTra.Database.Locations.LocationServices.Items(iLocationID)
                If lctLoad IsNot Nothing Then
                    With sprLocations.ActiveSheet

                        ' Add a row.
                        Dim iRow As Integer = .RowCount
                        .RowCount += 1

                        ' Set the Valid For Portables cell.
                        .Cells(iRow, ColumnIndexValidPortable).CellType = m_ctCheckbox
                        .Cells(iRow, ColumnIndexValidPortable).Value = lctLoad.ValidForPortables
                        ' Only the checkbox cell is unlocked; the number and name cells are
                        ' locked, and the toggle itself is done in the CellClick handler.
                        .Cells(iRow, ColumnIndexValidPortable).Locked = False

                        ' Set the Number cell.
                        .Cells(iRow, ColumnIndexNumber).CellType = m_ctNumber
                        .Cells(iRow, ColumnIndexNumber).Value = lctLoad.ID
                        ' Numbers are left aligned to match the left-aligned headers.
                        .Cells(iRow, ColumnIndexNumber).HorizontalAlignment = CellHorizontalAlignment.Left
                        .Cells(iRow, ColumnIndexNumber).Locked = True

                        ' Set the Short Name cell.
                        .Cells(iRow, ColumnIndexShortName).CellType = m_ctText
                        .Cells(iRow, ColumnIndexShortName).Text = lctLoad.NameShort
                        .Cells(iRow, ColumnIndexShortName).Locked = True

                        ' Set the Long Name cell.
                        .Cells(iRow, ColumnIndexLongName).CellType = m_ctText
                        .Cells(iRow, ColumnIndexLongName).Text = lctLoad.NameLong
                        .Cells(iRow, ColumnIndexLongName).Locked = True

                    End With
                End If

            Next

            ' Reset column.
            sprLocations.ActiveSheet.AutoSortColumn(ColumnIndexNumber, True)

            sprLocations.ResumeLayout()

        End Sub

        ''' <summary>
        ''' Prints a clone of the sheet through a progress form that starts printing when shown and
        ''' closes when printing ends.
        ''' </summary>
        Private Sub ShowPrintDialog()

            If dlgPrint.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                ' Set font.
                docPrinter.Font = sprLocations.Font

                ' Print the spreadsheet.
                docPrinter.Spreadsheet = Nothing
                ' The previous clone reference is cleared first, then a new clone is taken and the
                ' printer's current page is taken from the grid.
                docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprLocations.ActiveSheet)
                docPrinter.SetCurrentPageFrom(sprLocations)

                Dim frm As New FormPrintProgress With {
                    .Document = docPrinter,
                    .PrintOnShow = True,
                    .CloseOnEndPrint = True
                }
                frm.ShowDialog()
                frm.Dispose()

                ' As in the preview, page settings are copied back to the grid, then the clone is
                ' disposed so it does not outlive the print.
                docPrinter.CopySettingsTo(sprLocations.ActiveSheet)

                docPrinter.Spreadsheet.Dispose()
                docPrinter.Spreadsheet = Nothing

            End If
        End Sub

#End Region

    End Class

End Namespace
