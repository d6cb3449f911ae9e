' Shows a particle standard report in a spreadsheet control and lets the user create, set up,
' delete, export, print and preview it. When the view controller shows the view, the first view
' argument is read as a report id, its config is loaded into the shared StdReportBuilder, and
' BuildReport fills the sheet. Task panel commands forward to the same handlers as the view
' controller's commands, so both routes run the same checks. The form subscribes to the shared
' ModifiedStdReport event on load and unsubscribes on dispose, rebuilding when the shown report
' changes. Print and preview work on a clone of the active sheet held by the print document, then
' copy settings back and dispose the clone.
Imports System.ComponentModel
Imports FarPoint.Win.Spread
Imports DortaTra.Client.Viewing
Imports DortaTra.Client.Security
Imports DortaTra.Client.Printing
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.WinForms
Imports Bribelio.DortaTra.Service.ParticleStandards
Imports Security

Namespace ParticleStandards
''' <summary>
''' Implements IFormView so the hosting view system can reach the controller, the form itself and
''' the task panel, and can listen to UpdateCommand to enable commands.
''' </summary>
Public Class FormViewStdReport

    Implements IFormView

#Region " Members "

    'Views 
    Private WithEvents m_ctlView As New ViewController(Me)
    ''' <summary>
    ''' Its command events are forwarded to the matching view controller handlers, and its
    ''' SelectedItem is kept in step with the builder's current config.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As New FormPanelStdReport

    'Report Builder
    Private m_reportBuilder As New StdReportBuilder

#End Region

#Region " Form Event Handlers "

    Private Sub FormViewStdReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Setup printer document
        docPrinter.DefaultPageSettings.Margins.Left = 75
        ' Margins values are in hundredths of an inch, so each side is 0.75 inch; these defaults
        ' are later copied to the sheet when exporting and after printing.
        docPrinter.DefaultPageSettings.Margins.Right = 75
        docPrinter.DefaultPageSettings.Margins.Top = 75
        docPrinter.DefaultPageSettings.Margins.Bottom = 75
        docPrinter.DefaultPageSettings.Landscape = False

        'Setup appearance of spreadsheet print control
        sprReport.SetCursor(FarPoint.Win.Spread.CursorType.ActiveCell, Cursors.Arrow)
        ' An arrow cursor over active and table cells keeps the report looking read-only rather
        ' than editable.
        sprReport.SetCursor(FarPoint.Win.Spread.CursorType.TableCell, Cursors.Arrow)
        sprReport.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Floating
        With sprReport.ActiveSheet.PrintInfo
            ' Pages are printed across then down, and row and column headers are left out so the
            ' printout shows only the report cells.
            .PageOrder = PrintPageOrder.OverThenDown
            .ShowColumnHeader = FarPoint.Win.Spread.PrintHeader.Hide
            .ShowRowHeader = FarPoint.Win.Spread.PrintHeader.Hide
            .UseMax = False
        End With

        'Setup report builder
        If Not m_reportBuilder Is Nothing Then
            ' The builder always writes into sprReport; Config stays Nothing until ShowedView
            ' loads one, and the Setup and Delete handlers test for that.
            m_reportBuilder.Control = sprReport
            m_reportBuilder.Config = Nothing
        End If

        'Save As Filter
        dlgSaveAs.Filter = Strings.DataTableSaveAsFilter

        'Listen for changes to Std Report
        AddHandler StdReportServices.ModifiedStdReport, AddressOf StdReportServices_ModifiedDataTable

    End Sub

    ''' <summary>
    ''' ModifiedStdReport is reached through the type name, so its handler list outlives this form;
    ''' removing the handler here stops a disposed form from still being called on report changes.
    ''' </summary>
    Private Sub FormViewStdReport_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed

        'Stop listening for changes to Std Report
        RemoveHandler StdReportServices.ModifiedStdReport, AddressOf StdReportServices_ModifiedDataTable

    End Sub

#End Region

#Region " View Controller Event Handlers "

    ''' <summary>
    ''' The six commands are enabled for any non-empty argument list, but only an Integer first
    ''' argument loads a config and builds the report.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(sender As Object, e As EventArgsViewLink) Handles m_ctlView.ShowedView

        If Not e Is Nothing AndAlso
            Not m_reportBuilder Is Nothing AndAlso
            Not e.ViewLink Is Nothing AndAlso
            Not e.ViewLink.ViewArguments Is Nothing AndAlso
            e.ViewLink.ViewArguments.Length > 0 Then

            'Update the state of the commands
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.New, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, True))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, True))

            ' A view link created by CommandNew carries {StdReportID} as its arguments, so that id
            ' arrives here as the first argument.
            If TypeOf e.ViewLink.ViewArguments(0) Is Integer Then

                'Get the config
                Dim config_id As Integer = DirectCast(e.ViewLink.ViewArguments(0), Integer)
                m_reportBuilder.Config = StdReportServices.Items(config_id)
                If Not m_frmTaskPanel Is Nothing Then
                    ' Keep the task panel's selection on the report now being shown.
                    m_frmTaskPanel.SelectedItem = m_reportBuilder.Config
                End If

                'Build the report
                BuildReport()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Creates a report and, if one is returned, invokes a link to this same view with the new
    ''' report's id as the first argument; a Nothing result leaves the current view unchanged.
    ''' </summary>
    Private Sub m_ctlView_CommandNew(sender As Object, e As EventArgs) Handles m_ctlView.CommandNew

        'Create a new report
        Dim new_config_report As ConfigStdReport = StdReportWindowServices.CreateStdReport()
        If Not new_config_report Is Nothing Then
            If Not m_ctlView Is Nothing Then

                'Show the view 
                Dim view_link As ViewLink = New ViewLink(m_ctlView.ViewID, {new_config_report.StdReportID})
                If Not view_link Is Nothing Then
                    view_link.Invoke()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the setup for the report currently loaded; nothing happens before a config has been
    ''' shown.
    ''' </summary>
    Private Sub m_ctlView_CommandSetup(sender As Object, e As EventArgs) Handles m_ctlView.CommandSetup

        'Validate operation
        If Not m_reportBuilder Is Nothing AndAlso
            Not m_reportBuilder.Config Is Nothing Then

            'Setup the Std Report configuration
            StdReportWindowServices.SetupStdReport(m_reportBuilder.Config.StdReportID)

        End If

    End Sub

    ''' <summary>
    ''' Deletion runs in a fixed order: authority check, ownership check, confirmation prompt,
    ''' re-authentication, navigation away, then removal and logging.
    ''' </summary>
    Private Sub m_ctlView_CommandDelete(sender As Object, e As EventArgs) Handles m_ctlView.CommandDelete

        'Validate operation
        If Not m_reportBuilder Is Nothing AndAlso
            Not m_reportBuilder.Config Is Nothing AndAlso
            SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then

            'Config user 
            Dim cfgUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            If Not cfgUser Is Nothing Then

                'Verify current user can delete a report it doesn't own
                If cfgUser.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso
                    m_reportBuilder.Config.OwnerID <> cfgUser.UserID Then
                    MessageBox.Show(Strings.ErrorStdReportCantDeleteConfigYouDontOwn, MessageBoxType.Error)
                    Return
                End If

                'Check with the user
                If MessageBox.Show(Strings.MessageStdReportOkToDelete, MessageBoxType.Question) =
                    DialogResult.Yes Then

                    'Only delete on user validation
                    If SecurityWindowServices.AuthenticateCurrentUser() AndAlso
                        Not m_ctlView Is Nothing Then

                        'Redirect the view (if applicable) to its parent view prior to deleting the report
                        Dim view_link As ViewLink = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me), New Object() {m_reportBuilder.Config.StdReportID})
                        If Not view_link Is Nothing AndAlso
                            Not view_link.ParentViewLink Is Nothing Then
                            view_link.ParentViewLink.Invoke()
                        End If

                        'Delete report
                        If StdReportServices.Items.Remove(m_reportBuilder.Config.StdReportID) Then
                            ' Logging happens only when Remove reports success; the name is still
                            ' built from the builder's config, which the builder keeps holding
                            ' after removal.
                            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Delete, String.Format(Strings.LogStdReportDeleted, StdReportServices.BuildUniqueName(m_reportBuilder.Config)), False)
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' FilterIndex is 1-based, so index 2 writes CSV and every other index writes an Excel file.
    ''' </summary>
    Private Sub m_ctlView_CommandSaveAs(sender As Object, e As EventArgs) Handles m_ctlView.CommandSaveAs

        'Validate processing 
        If Not dlgSaveAs Is Nothing AndAlso
            dlgSaveAs.ShowDialog() = Global.System.Windows.Forms.DialogResult.OK AndAlso
            dlgSaveAs.FileName.Length > 0 Then

            'Save the report
            Select Case dlgSaveAs.FilterIndex
                Case 2

                    ' Set the separator based on UI culture.
                    Dim separator As String = Global.System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberDecimalSeparator
                    ' The field separator must differ from the decimal separator: a "." culture
                    ' gets ",", while a "," culture gets ";" so values such as 3,5 are not split
                    ' into two fields.
                    separator = IIf(Not separator.Equals(","), ",", ";")

                    'Save spreadsheet as csv file
                    Try
                        ' Rows end with the environment new line, headers are left out, and fields
                        ' are quoted with double quotes.
                        sprReport.ActiveSheet.SaveTextFile(dlgSaveAs.FileName, True, Model.IncludeHeaders.None, Environment.NewLine, separator, ControlChars.Quote)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, MessageBoxType.Exception)
                    End Try

                Case Else

                    'Setup spreadsheet to include headers and protect status when saved to Excel binary
                    With sprReport.ActiveSheet
                        ' Headers are shown and protection is lifted only for the export; the
                        ' lines after the Try restore them whether or not the save failed.
                        .RowHeaderVisible = True
                        .ColumnHeaderVisible = True
                        .Protect = False

                        'Save spreadsheet as Excel binary
                        Try

                            'Update document name
                            If Not m_reportBuilder Is Nothing Then
                                docPrinter.DocumentName = StdReportServices.BuildUniqueName(m_reportBuilder.Config)
                            End If

                            'Setup print document to use the active sheet's print info
                            If docPrinter.PrinterSettings.IsValid Then
                                ' The printer's page settings are copied into the sheet's print
                                ' info so the Excel file carries them, and every "/n" sequence is
                                ' removed from the footer text.
                                docPrinter.CopySettingsTo(sprReport.ActiveSheet)
                                .PrintInfo.Footer = .PrintInfo.Footer.Replace("/n", String.Empty)
                            End If

                            sprReport.SaveExcel(dlgSaveAs.FileName)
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

    ''' <summary>
    ''' BeginInvoke defers the print dialog until the current command event handling has returned.
    ''' </summary>
    Private Sub m_ctlView_CommandPrint(sender As Object, e As EventArgs) Handles m_ctlView.CommandPrint

        'Show print dialog
        Me.BeginInvoke(New MethodInvoker(AddressOf ShowPrintDialog))

    End Sub

    Private Sub m_ctlView_CommandPrintPreview(sender As Object, e As EventArgs) Handles m_ctlView.CommandPrintPreview

        ' Previews a clone of the active sheet, then copies the document's settings back to the
        ' sheet and disposes the clone; without a valid printer only an error is shown.
        If docPrinter.PrinterSettings.IsValid Then

            'Create spreadsheet printout
            If Not m_reportBuilder Is Nothing Then
                docPrinter.DocumentName = StdReportServices.BuildUniqueName(m_reportBuilder.Config)
            End If
            docPrinter.Font = sprReport.Font
            docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprReport.ActiveSheet)

            'Show spreadsheet preview
            Using preview_dialog As New FormPrintPreviewSpreadsheet
            preview_dialog.Document = docPrinter
            preview_dialog.ShowDialog()
            End Using

            'Cleanup
            docPrinter.CopySettingsTo(sprReport.ActiveSheet)
            docPrinter.Spreadsheet.Dispose()
            docPrinter.Spreadsheet = Nothing
        Else
            MessageBox.Show(Strings.PrintingNoPrinterInstalled, MessageBoxType.Error)
        End If

    End Sub

#End Region

#Region " Task Panel Event Handlers "

    Private Sub m_frmTaskPanel_CommandNew(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandNew

        ' Each task panel handler passes its sender and arguments straight on, so the panel and
        ' the view controller share one implementation per command.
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

#Region " StdReportServices Event Handlers "

    ''' <summary>
    ''' The panel selection is refreshed for any modified report, but the sheet is rebuilt only when
    ''' the modified report's id matches the one shown.
    ''' </summary>
    Private Sub StdReportServices_ModifiedDataTable(sender As Object, e As EventArgsStdReport)

        If Not e Is Nothing AndAlso
            Not m_reportBuilder Is Nothing AndAlso
            Not e.StdReport Is Nothing AndAlso
            Not m_reportBuilder.Config Is Nothing Then

            'Update our task panel
            If Not m_frmTaskPanel Is Nothing Then
                m_frmTaskPanel.SelectedItem = m_reportBuilder.Config
            End If

            'If our report was modified, then update
            If e.StdReport.StdReportID = m_reportBuilder.Config.StdReportID Then
                BuildReport()
            End If

        End If

    End Sub

#End Region

#Region " IFormView Interface "

    ''' <summary>
    ''' Raised in ShowedView to enable the New, Setup, Delete, SaveAs, Print and PrintPreview
    ''' commands.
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

    ''' <summary>
    ''' Callers reach this with a Config set: ShowedView after loading one and the modified handler
    ''' after checking it. The 2015 type gets a fresh ReportBuilder14644_2015 on each call, fed the
    ''' same config and control, while any other type reuses the shared builder.
    ''' </summary>
    Private Sub BuildReport()

        'Create a report
        If Not m_reportBuilder Is Nothing Then
            ' The type ISO 14644-1:2015's rules set; any other StandardType is built by the general builder.
            If m_reportBuilder.Config.StandardType = Global.DortaTra.Core.Strings.ParticleStandardTypeIso14644_1_2015 Then
                Dim builder_2015 As New ReportBuilder14644_2015
                builder_2015.Config = m_reportBuilder.Config
                builder_2015.Control = m_reportBuilder.Control
                builder_2015.Build()
            Else
                m_reportBuilder.Build()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only if the user confirms the print dialog; cancelling does nothing.
    ''' </summary>
    Private Sub ShowPrintDialog()

        'Show print dialog
        If dlgPrint.ShowDialog() = DialogResult.OK Then

            'Setup printer document
            If Not m_reportBuilder Is Nothing Then
                docPrinter.DocumentName = StdReportServices.BuildUniqueName(m_reportBuilder.Config)
            End If
            docPrinter.Font = sprReport.Font
            ' Any earlier clone reference is dropped before a new clone of the active sheet is
            ' made for this print job.
            docPrinter.Spreadsheet = Nothing

            'Create spreadsheet printout
            docPrinter.Spreadsheet = docPrinter.CreateCloneFrom(sprReport.ActiveSheet)
            docPrinter.SetCurrentPageFrom(sprReport)

            'Show printing progress
            Dim printDialog As FormPrintProgress
            printDialog = New FormPrintProgress
            printDialog.Document = docPrinter
            ' The progress form starts printing as soon as it is shown and closes when printing
            ' ends, so ShowDialog returns after the job.
            printDialog.PrintOnShow = True
            printDialog.CloseOnEndPrint = True
            printDialog.ShowDialog()
            printDialog.Dispose()

            'Cleanup
            docPrinter.CopySettingsTo(sprReport.ActiveSheet)
            docPrinter.Spreadsheet.Dispose()
            docPrinter.Spreadsheet = Nothing

        End If

    End Sub

#End Region

End Class
End Namespace
