Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.WinForms
Imports Bribelio.Core.Operations
Imports Bribelio.WinForms

Namespace DataCollection.Downloads
Public Class FormDataImportWizard

#Region "Data"

    ''' <summary>
    ''' A single importer is reused for every load in the wizard and is disposed only when the form
    ''' closes.
    ''' </summary>
    Private m_importer As New Global.Instrumentation.Importers.Lorledor.LorledorInstrumentLsdImporter

    ' Import results
    Private m_iImportedRecordCount As Integer
    Private m_iCorruptedRecordCount As Integer
    Private m_iSkippedRecordCount As Integer
    ''' <summary>
    ''' These hold the designer label texts as format templates, because the labels themselves are
    ''' overwritten on every update.
    ''' </summary>
    Private m_sImportedRecordCountMessage As String
    Private m_sCorruptedRecordCountMessage As String

#End Region

#Region "Initialization"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Events"

    Private Sub FormDataImportWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Associate our unknown sample location handler
        m_importer.UnknownLocationDetectedHandler = AddressOf UnknownLocationDetected

        ' Initialize our results
        m_iImportedRecordCount = 0
        m_iCorruptedRecordCount = 0
        m_iSkippedRecordCount = 0

        ' Initialize our record count messages
        m_sImportedRecordCountMessage = lblImportRecordCount.Text
        m_sCorruptedRecordCountMessage = lblImportCorruptedRecordCount.Text

        ' Initialize our open file dialog box
        dlgFileOpen.Filter = Strings.InstrumentDataOpenFileFilter

        ' Adjust our identification error messages
        pnlIdentifyFileFormatError.Location = pnlIdentifyInstrumentInfo.Location
        pnlIdentifyVersionError.Location = pnlIdentifyInstrumentInfo.Location
        pnlIdentifyFileFormatError.Size = pnlIdentifyInstrumentInfo.Size
        pnlIdentifyVersionError.Size = pnlIdentifyInstrumentInfo.Size

        ' Adjust our results screens
        lblImportFinishedWithErrors.Location = lblImportFinishedWithAllRecords.Location
        lblImportCorruptionError.Location = lblImportFinished.Location
    End Sub

    Private Sub FormDataImportWizard_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled when the user chooses to keep importing.
        e.Cancel = Not CanAbortImport()
    End Sub

    ''' <summary>
    ''' The timer is stopped before Dispose so that no tick touches a disposed importer.
    ''' </summary>
    Private Sub FormDataImportWizard_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Stop our import service
        timService.Enabled = False

        ' Release our importer(s)
        m_importer.Dispose()
    End Sub

    Private Sub btnSelectFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFile.Click
        ' Show our open file dialog
        If dlgFileOpen.ShowDialog() = DialogResult.OK AndAlso dlgFileOpen.FileName.Length > 0 Then
            txtDataFile.Text = dlgFileOpen.FileName
            wizMain.SetFocusOnNextButton()
        End If
    End Sub

    Private Sub pgSelectFile_GoingToNextPage(ByVal sender As Object, ByVal e As Bribelio.WinForms.WizardNavigationEventArgs) Handles pgSelectFile.GoingToNextPage
        ' Check the current file
        If Not e Is Nothing Then
            If txtDataFile.Text.Length <= 0 Then
                MessageBox.Show(Strings.ErrorImportFileNotSelected, MessageBoxType.ExclaimWarning)
                e.Cancel = True
            Else
                Try
                    ' Ensure our file exists
                    If Not IO.File.Exists(txtDataFile.Text) Then
                        MessageBox.Show(Strings.ErrorImportFileNotFound, MessageBoxType.ExclaimWarning)
                        e.Cancel = True
                        Exit Sub
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message, MessageBoxType.ExclaimError)
                    e.Cancel = True
                    Exit Sub
                End Try

                ' Detect our instrument and identification information
                Dim LoadResult As Global.Instrumentation.Importers.LoadImportFileResult = LoadFile()
                ' The file is loaded here only to fill in the identification page, then released
                ' so it is not held open. pgIdentify_GoingToNextPage loads it again.
                m_importer.Unload()

                ' Catch any errors
                If LoadResult.Error = Global.Instrumentation.Importers.LoadImportFileError.FileFailure Then
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub pgIdentify_Opened(ByVal sender As Object, ByVal e As Bribelio.WinForms.WizardPageOpenedEventArgs) Handles pgIdentify.Opened
        ' Next is enabled only when LoadFile succeeded, since only success shows the instrument
        ' panel.
        wizMain.NextButtonEnabled = pnlIdentifyInstrumentInfo.Visible
    End Sub

    Private Sub pgIdentify_GoingToNextPage(ByVal sender As Object, ByVal e As Bribelio.WinForms.WizardNavigationEventArgs) Handles pgIdentify.GoingToNextPage
        ' Load our file - note that we may have to load the background information again for this file
        Dim LoadResult As Global.Instrumentation.Importers.LoadImportFileResult = LoadFile()

        ' Catch any errors
        If LoadResult.HasFailed Then
            ' A cancelled load returns to file selection instead of leaving the wizard on a page
            ' it cannot finish.
            If LoadResult.Error = Global.Instrumentation.Importers.LoadImportFileError.FileFailure Then
                ' If we were cancelled, go back to the file selection screen
                e.NextPage = pgSelectFile
            Else
                ' On any other error, do not move forward
                e.Cancel = True
                ' LoadFile has already shown the error, so Next is disabled to keep the user from
                ' retrying the same file.
                wizMain.NextButtonEnabled = False
            End If
            Exit Sub
        End If

        ' Initialize our import counts
        m_iImportedRecordCount = 0
        m_iCorruptedRecordCount = 0
        m_iSkippedRecordCount = 0

        ' Initialize our results screen
        lblImportFinished.Visible = False
        lblImportFinishedWithAllRecords.Visible = False
        lblImportFinishedWithErrors.Visible = False
        lblImportCorruptionError.Visible = False
        lblImportNoData.Visible = False

        ' Update our progress
        UpdateImportProgress()

        ' Don't go through with the import if there are no data records
        If m_importer.RecordCount <= 0 Then
            lblImportNoData.Visible = True
            m_importer.Unload()
            Exit Sub
        End If

        ' Add the instrument if needed
        If Not InstrumentServices.Items.Contains(m_importer.InstrumentConfig.InstrumentID) Then
            InstrumentServices.Items.Add(m_importer.InstrumentConfig)
        End If

        ' Start our import.  Log "started" message BEFORE starting to import any new (normally offline logged-in) data
        DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Import, String.Format(Strings.LogImportDataStarted, txtDataFile.Text, m_importer.InstrumentConfig.Name), False)
        timService.Start()
    End Sub

    Private Sub pgImport_Opened(ByVal sender As Object, ByVal e As Bribelio.WinForms.WizardPageOpenedEventArgs) Handles pgImport.Opened
        ' Update NEXT button once we're done importing
        wizMain.NextButtonEnabled = lblImportFinished.Visible OrElse lblImportCorruptionError.Visible OrElse lblImportNoData.Visible
    End Sub

    Private Sub pgImport_GoingToPreviousPage(ByVal sender As Object, ByVal e As Bribelio.WinForms.WizardNavigationEventArgs) Handles pgImport.GoingToPreviousPage
        ' Check if we can safely abort the import operation
        e.Cancel = Not CanAbortImport()
    End Sub

    Private Sub wizMain_Finished(ByVal sender As Object, ByVal e As System.EventArgs) Handles wizMain.Finished
        ' Delete the current file if requested
        If radDeleteFile.Checked Then
            Try
                ' Ask for confirmation that we still want to delete this file.  Note while this can be annoying,
                ' it is a necessary check
                If MessageBox.Show(String.Format(Strings.MessageDataImportOkToDeleteFile, txtDataFile.Text), MessageBoxType.ExclaimQuestion) <> DialogResult.Yes Then
                    ' Setting DialogResult to None keeps the wizard open so the user can change
                    ' the choice or try again.
                    DialogResult = DialogResult.None
                    Exit Sub
                End If

                ' Ensure our file exists - we could already have a file deleted from under us due to FAT corruption
                If Not IO.File.Exists(txtDataFile.Text) Then
                    DialogResult = DialogResult.None
                    MessageBox.Show(Strings.ErrorImportedFileNotFound, MessageBoxType.ExclaimWarning)
                    Exit Sub
                End If

                ' Delete this file
                IO.File.Delete(txtDataFile.Text)
            Catch ex As Exception
                ' Stop the closing process and display an error to the user
                DialogResult = DialogResult.None
                MessageBox.Show(ex.Message, MessageBoxType.ExclaimError)
            End Try
        End If
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Each tick imports records for at most 500 ms and then yields to the UI. The timer is
    ''' disabled first so that no tick can start again while this one runs, for example while the
    ''' unknown location dialog is open. It is re-enabled at the end only if records remain.
    ''' </summary>
    Private Sub timService_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timService.Tick
        ' Stop our service
        timService.Enabled = False
        SecurityWindowServices.AutoLogout.Reset()

        ' Check how long we have to process
        Dim TimeToStop As Ticks = Ticks.Now.AddMilliseconds(500)

        ' Loop until we've spent all of our time processing
        Do While Ticks.Now.CompareTo(TimeToStop) < 0
            ' Check if we have imported all records
            If m_importer.RecordIndex >= m_importer.RecordCount Then
                Exit Do
            End If

            ' Import our next record
            Dim RecordResult As Global.Instrumentation.Importers.ImportFileRecordResult = m_importer.ImportNextRecord()
            If (RecordResult.Error = Global.Instrumentation.Importers.ImportFileRecordError.None) Then
                ' Synced our imported record
                m_iImportedRecordCount += 1
            ElseIf RecordResult.Error = Global.Instrumentation.Importers.ImportFileRecordError.CorruptedRecord Then
                ' Deal with the corrupted record
                m_iCorruptedRecordCount += 1
            ElseIf RecordResult.Error = Global.Instrumentation.Importers.ImportFileRecordError.UnknownLocation Then
                ' Don't do anything - the record was skipped for whatever reason
            Else

                ' The import failed - abort
                UpdateImportProgress()
                m_importer.Unload()
                MessageBox.Show(RecordResult.Message, MessageBoxType.ExclaimError)
                wizMain.GoToPage(pgSelectFile)
                Exit Sub
            End If

        Loop

        ' Update our results
        UpdateImportProgress()

        ' Clean up our import once we have imported all records
        If m_importer.RecordIndex >= m_importer.RecordCount Then
            ' Insert our last buffer cached in memory
            m_importer.InsertCurrentBuffer()

            ' Update the import complete message
            lblImportFinished.Visible = True
            ' "All records" is shown only when no record was corrupted or skipped.
            If m_iImportedRecordCount >= m_importer.RecordCount Then
                lblImportFinishedWithAllRecords.Visible = True
            End If
            lblImportFinishedWithErrors.Visible = m_iCorruptedRecordCount > 0

            ' Finally, enable next button and set focus to it
            wizMain.NextButtonEnabled = True
            wizMain.SetFocusOnNextButton()

            ' Log a message to the system log database
            Dim sShortDatePattern As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm:ss"
            Dim sLogMessage As String
            ' The first and last timestamps are read only when at least one record was imported.
            If m_iImportedRecordCount < 1 Then
                sLogMessage = Strings.LogImportNoDataRecords
            ElseIf m_iImportedRecordCount = 1 Then
                sLogMessage = String.Format(Strings.LogImportDataRecordFinished, m_importer.FirstImportedTimestamp.ToString(sShortDatePattern))
            Else
                sLogMessage = String.Format(Strings.LogImportDataRecordsFinished, m_iImportedRecordCount, m_importer.FirstImportedTimestamp.ToString(sShortDatePattern), m_importer.LastImportedTimestamp.ToString(sShortDatePattern))
            End If
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Import, sLogMessage, False)

            ' We've finished the import process.  Release our imports to avoid file locking.
            m_importer.Unload()
        Else
            ' Carry on processing
            timService.Enabled = True
        End If
    End Sub

    Private Function LoadFile() As Global.Instrumentation.Importers.LoadImportFileResult
        ' Load our data file
        Dim Result As Global.Instrumentation.Importers.LoadImportFileResult = m_importer.Load(txtDataFile.Text)

        ' Initialize our error screens
        pnlIdentifyInstrumentInfo.Visible = False
        pnlIdentifyFileFormatError.Visible = False
        pnlIdentifyVersionError.Visible = False

        If Result.HasSucceeded Then
            ' Update our identification information
            Dim imageIndex As Integer = DortaTra.WinForms.ImageLists.Instruments.GetImageIndexFrom(m_importer.InstrumentConfig.Model)
            picIdentifyInstrument.Image = DortaTra.WinForms.ImageLists.Instruments.ImageList_48x48.Images(imageIndex)
            lblIdentifyInstrumentName.Text = m_importer.InstrumentConfig.Name
            lblIdentifySerialNumber.Text = m_importer.InstrumentConfig.SerialNumber
            Dim sDataRecordCount As String = m_importer.RecordCount.ToString(Globalization.CultureInfo.CurrentCulture)
            lblIdentifyDataRecords.Text = sDataRecordCount

            ' Finally, show our identification panel
            pnlIdentifyInstrumentInfo.Visible = True
        ElseIf Result.Error = Global.Instrumentation.Importers.LoadImportFileError.FormatVersionNotSupported Then
            ' Show our version error
            pnlIdentifyVersionError.Visible = True
        ElseIf Result.Error = Global.Instrumentation.Importers.LoadImportFileError.WrongFormat Then
            ' Show our identification error
            pnlIdentifyFileFormatError.Visible = True
        Else
            ' Unidentified error
            MessageBox.Show(Result.Message, MessageBoxType.ExclaimError)
        End If

        ' Finally, return our result 
        Return Result
    End Function

    Private Sub UpdateImportProgress()
        If m_importer.IsNotLoaded = False Then
            ' Update our progress bar
            Const maxValue As Integer = 100
            Dim value As Integer
            If m_importer.RecordCount > 0 Then
                ' We have data - scale the progress bar to the number of data records
                value = m_importer.RecordIndex * maxValue \ m_importer.RecordCount
            Else
                value = pbarImport.Maximum
            End If

            ' The bar value is clamped to Maximum, but the percent label shows the unclamped
            ' value.
            pbarImport.Value = Math.Min(value, pbarImport.Maximum)
            Dim SPercent As String = String.Format(Strings.PercentInteger, value)
            lblImportPercent.Text = SPercent

            ' Update our record count(s) and loss
            Dim sValue As String = String.Format(m_sImportedRecordCountMessage, m_iImportedRecordCount)
            lblImportRecordCount.Text = sValue

            ' If we have corrupted records, append this to the screen
            lblImportCorruptedRecordCount.Visible = m_iCorruptedRecordCount > 0
            If lblImportCorruptedRecordCount.Visible Then
                sValue = String.Format(m_sCorruptedRecordCountMessage, m_iCorruptedRecordCount)
                lblImportCorruptedRecordCount.Text = sValue
            End If
        End If
    End Sub

    Private Sub UnknownLocationDetected(ByVal sender As Object, ByVal e As Global.Instrumentation.Drivers.EventArgsDownloadLocationUnknown)
        ' Ensure we have arguments
        If e Is Nothing Then Exit Sub

        ' First, update our import progress
        UpdateImportProgress()

        ' Handle our location detection
        Using form As New FormSyncLocation
        If form IsNot Nothing Then
            form.SetUnknownLocation(e.UnknownLocationIndex, e.UnknownLocationName)
            form.ShowDialog()
            ' SyncToLocationId is set only when the user chose to sync. Otherwise only the flag is
            ' passed back.
            e.SyncLocationEnabled = form.SynchLocations
            If form.SynchLocations Then
                e.SyncToLocationId = form.SynchLocationID
            End If
        End If
        End Using
    End Sub
    Private Function CanAbortImport() As Boolean
        ' After a finished import the importer is unloaded, so closing or going back from that
        ' point never prompts.
        If m_importer.IsNotLoaded Then
            ' Nothing to abort if the file isn't loaded
            Return True
        ElseIf Not wizMain.CurrentPage Is pgImport Then
            ' We can abort on any other step
            Return True
        Else
            ' Ask the user if they want to abort the import process on the result screen
            Dim timerEnabled As Boolean = timService.Enabled
            ' The timer is stopped while the modal prompt is up so that no batch runs underneath
            ' the question.
            If timerEnabled Then timService.Stop()

            ' If we do NOT want to abort the import, re-enable the timer and return false
            If MessageBox.Show(Strings.MessageDataImportWizardOkToAbort, MessageBoxType.ExclaimQuestion) <> DialogResult.Yes Then
                If timerEnabled Then timService.Start()
                Return False
            Else
                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Import, Strings.LogImportDataCanceled, False)
                Return True
            End If
        End If
    End Function

#End Region

End Class
End Namespace
