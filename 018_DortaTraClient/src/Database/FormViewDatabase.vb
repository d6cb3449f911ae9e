' Shows an administrator the state of the active database and of the drive it sits on, and runs
' the archive, delete and compact actions on it. Each action handler calls DatabaseServices and
' then refreshes the labels through UpdateDatabaseFields and UpdateHardDiskFields, which read
' DatabaseServices.DB.Data and label it archive or main by its IsArchive flag. The ViewController
' wires the form into the host: it hides the view from non-admins, sets which shared commands are
' enabled when the view is shown, and routes the SaveAs and Delete commands to the archive and
' delete buttons.
Imports FarPoint.Win.Spread.Model

Imports Bribelio.Core.Operations
Imports Bribelio.DotNet.Win32
Imports Bribelio.DortaTra.Service
Imports Bribelio.DortaTra.WinForms
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.Database.Database
Imports DortaTra.WinForms
Imports Security


Namespace Database
Public Class FormViewDatabase
    Implements IFormView


    ''' <summary>
    ''' Holds the migration dialog only while a ".dat" file is being converted during archive
    ''' opening; it is disposed by the Using block that shows it.
    ''' </summary>
    Private frmDatabaseMigration As Form

#Region "form opening - load fields"

    Private Sub FormViewDatabase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Places the open-archive picture exactly over the closed-archive picture, so toggling
        ' their Visible flags in UpdateDatabaseFields swaps one image in place.
        picArchiveOpen.Left = picArchiveClosed.Left

    End Sub

    Private Sub btnArchiveOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnArchiveOpen.Click

        If dlgFileOpen Is Nothing Then Exit Sub

        'set filter to show only archive files since commandline allows opening either
        dlgFileOpen.Filter = Strings.DatabaseOpenArchiveAllFileFilter

        'display dialog and execute if user clicks OK
        If dlgFileOpen.ShowDialog = DialogResult.OK Then 'show dialog to user
            If dlgFileOpen.FileName.Length <= 0 Then Exit Sub 'bail on the wrong name
            Dim isarchive As Boolean = False
            Dim archivePath As String = String.Empty
            Dim archivePaths As String = String.Empty

            ' The current archive state is captured before anything is opened, so a failed open
            ' further down can restore the archive that was open before.
            isarchive = DatabaseServices.DB.Data.IsArchive
            archivePath = DatabaseServices.DB.Data.PathFileName

            ' The main database cannot be opened as an archive; the user is told and nothing
            ' changes.
            If dlgFileOpen.FileName.Equals(DatabaseServices.DB.Main.PathFileName) = True Then
                DortaTra.WinForms.MessageBox.Show(Strings.ErrorDatabaseFileNotArchiveDatabase, MessageBoxType.Information)
                Return
            End If

            ' Picking the archive that is already open does nothing at all, not even a refresh.
            If dlgFileOpen.FileName.Equals(archivePath) = False Then
                archivePaths = dlgFileOpen.FileName

                ' A path containing ".dat" is first converted through the migration dialog, and
                ' the path returned by GetSQLitePath is opened instead; if the dialog is not
                ' closed with OK, the open is abandoned.
                If dlgFileOpen.FileName.Contains(".dat") = True Then
                    frmDatabaseMigration = New FormDatabaseMigration(archivePaths, True)
                    Using frmDatabaseMigration
                    frmDatabaseMigration.ShowDialog()
                    If frmDatabaseMigration.DialogResult = DialogResult.OK Then
                        archivePaths = DatabaseServices.GetSQLitePath(archivePaths)
                    Else
                        System.Windows.Forms.MessageBox.Show("Database convertion failed")
                        Return
                    End If
                    End Using
                End If

                ' When the new archive fails to open and an archive was open before, that previous
                ' archive is reopened; no message is shown, and the fields are refreshed in every
                ' case.
                If DatabaseServices.OpenArchive(archivePaths) = False Then
                    If isarchive = True Then
                        DatabaseServices.OpenArchive(archivePath)
                    End If
                End If
                Me.UpdateDatabaseFields()
                Me.UpdateHardDiskFields()

            End If
        End If
    End Sub


    Private Sub btnArchiveClose_Click(sender As Object, e As EventArgs) Handles btnArchiveClose.Click


        ' Closing is only attempted when an archive is open, but the fields are refreshed either
        ' way.
        If DatabaseServices.DB.Data.IsArchive = True Then
            DatabaseServices.CloseArchive()
        End If

        Me.UpdateDatabaseFields()
        Me.UpdateHardDiskFields()

    End Sub

    Private Sub btnDataArchive_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataArchive.Click

        If dlgFileSave Is Nothing Then Exit Sub

        ' The save filter follows the main database's file type: a main path containing ".db3"
        ' gets the SQLite archive filter.
        If DatabaseServices.DB.Main.PathFileName.Contains(".db3") = True Then
            dlgFileSave.Filter = Strings.DatabaseSaveSqliteArchiveFileFilter
        Else
            dlgFileSave.Filter = Strings.DatabaseSaveArchiveFileFilter
        End If

        'show dialog to user
        If dlgFileSave.ShowDialog = DialogResult.OK Then
            If dlgFileSave.FileName.Length <= 0 Then Exit Sub 'bail on the wrong name

            'make sure we aren't saving over a named database
            If dlgFileSave.FileName.Equals(DatabaseServices.DB.Main.PathFileName) = True _
                OrElse dlgFileSave.FileName.Equals(DatabaseServices.DB.Data.PathFileName) = True Then

                ' Both the main database path and the path of the database currently shown are
                ' refused as targets, and the message names the chosen file.
                Dim message As String = String.Format(Strings.ErrorDatabaseCantOverwriteActiveDatabase, dlgFileSave.FileName)
                DortaTra.WinForms.MessageBox.Show(message, MessageBoxType.Stop)
                Exit Sub  'cannot overwrite active database
            End If

            'create the archive, bailing if we got an error
            Dim op As OperationResult = DatabaseServices.CreateArchive(DatabaseServices.DB.Main, dlgFileSave.FileName)
            ' The archive is always built from DB.Main, even while an archive is open; on success
            ' no refresh is done, because the shown database is unchanged.
            If op.HasFailed = True Then
                DortaTra.WinForms.MessageBox.Show(op.Message, MessageBoxType.Stop)
                Exit Sub
            End If
        End If

    End Sub

    Private Sub btnDataDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataDelete.Click

        'show dialog to user
        Using frm As FormDeleteData = New FormDeleteData
        If frm Is Nothing = False Then
            ' The fields are refreshed only when the delete dialog reports OK.
            If frm.ShowDialog = DialogResult.OK Then
                UpdateDatabaseFields()
                UpdateHardDiskFields()
            End If
        End If
        End Using

    End Sub

    Private Sub btnDataCompact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataCompact.Click

        'ask the user if we want to do this
        If DortaTra.WinForms.MessageBox.Show(Strings.DatabaseCompactDatabase, MessageBoxType.WarningYesNo) = DialogResult.Yes Then
            ' Compacting runs on the main database in place, with its own path as the target; the
            ' fields are refreshed whether or not it succeeded.
            Dim success As Boolean = DatabaseServices.Compact(DatabaseServices.DB.Main, DatabaseServices.DB.Main.PathFileName)
            If success = False Then
                DortaTra.WinForms.MessageBox.Show(Strings.ErrorDatabaseCantCompact, MessageBoxType.Stop)
            End If
            UpdateDatabaseFields()
            UpdateHardDiskFields()
        End If

    End Sub

#End Region

#Region "command updating"


    Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As DortaTra.Client.Viewing.EventArgsViewLink) Handles m_ctlView.ShowedView

        ' Each time the view is shown, New, Setup, Print and PrintPreview are disabled and Delete
        ' and SaveAs are enabled, since those two are routed to the handlers below; the fields are
        ' then refreshed so the figures are current.
        Dim args As EventArgsViewCommand = New EventArgsViewCommand(ViewCommandType.New, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Setup, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Delete, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.SaveAs, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Print, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
        RaiseEvent UpdateCommand(Me, args)

        Me.UpdateDatabaseFields()
        Me.UpdateHardDiskFields()

    End Sub

    Private Sub m_ctlView_QueryCanShowView(ByVal sender As Object, ByVal e As DortaTra.Client.Viewing.EventArgsViewLinkCanShow) Handles m_ctlView.QueryCanShowView

        ' Users without Admin authority cannot show this view; a null argument is left alone.
        If DortaTra.Client.Security.SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) = False AndAlso e Is Nothing = False Then
            e.CanShow = False
        End If

    End Sub

    Private Sub m_ctlView_CommandSaveAs(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandSaveAs
        ' The SaveAs command creates an archive exactly as the archive button does.
        btnDataArchive_Click(sender, e)
    End Sub

    Private Sub m_ctlView_CommandDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandDelete
        btnDataDelete_Click(sender, e)
    End Sub

#End Region

#Region "data"

    Public ReadOnly Property Controller() As DortaTra.Client.Viewing.ViewController Implements DortaTra.Client.Viewing.IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property
    Public Event UpdateCommand As EventHandler(Of DortaTra.Client.Viewing.EventArgsViewCommand) Implements DortaTra.Client.Viewing.IFormView.UpdateCommand

    ''' <summary>
    ''' Created with this form as its view, so the Handles clauses above receive its events from
    ''' construction on.
    ''' </summary>
    Private WithEvents m_ctlView As ViewController = New ViewController(Me)

    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements DortaTra.Client.Viewing.IFormView.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property TaskPanel() As DortaTra.Client.Viewing.IFormPanel Implements DortaTra.Client.Viewing.IFormView.TaskPanel
        Get
            Return m_frmTaskPanel
        End Get
    End Property

    Private WithEvents m_frmTaskPanel As FormPanelDatabase = New FormPanelDatabase

    ''' <summary>
    ''' Sets the archive indicators, labels, action buttons, date range and file size from DB.Data;
    ''' the archive and compact buttons follow what the database reports it supports.
    ''' </summary>
    Private Sub UpdateDatabaseFields()

        'update the fields for the current archive
        Dim isarchive As Boolean = DatabaseServices.DB.Data.IsArchive
        picArchiveOpen.Visible = isarchive
        picArchiveClosed.Visible = Not isarchive
        btnArchiveClose.Enabled = isarchive

        Dim txt As String = Strings.DatabaseArchiveClosed
        ' The archive box shows the open archive's path, or the closed-archive text when the main
        ' database is shown.
        If isarchive = True Then txt = DatabaseServices.DB.Data.PathFileName
        txtArchive.Text = txt

        If isarchive = True Then
            txt = Strings.DatabaseTypeArchive
        Else
            txt = Strings.DatabaseTypeMain
        End If
        lblDatabaseCurrentText.Text = txt
        lblDatabaseTypeText.Text = DatabaseServices.DB.Data.DatabaseVersion
        _btnDataArchive.Enabled = DatabaseServices.DB.Data.SupportsArchive
        _btnDataCompact.Enabled = DatabaseServices.DB.Data.SupportsCompact

        'date range
        lblDatabaseRangeText.Text = Me.GetDataRange

        'file size
        txt = Strings.DatabaseFileSizeUnknown
        ' Any failure reading the file, such as a missing path, is logged and leaves the size as
        ' unknown.
        Try
            Dim info As New System.IO.FileInfo(DatabaseServices.DB.Data.PathFileName)
            Dim size As Long = info.Length

            'round to the nearest Kilobyte
            size = (size + 500) \ 1000
            ' Sizes use decimal kilobytes rounded to nearest: 1,499 bytes gives (1499 + 500) \
            ' 1000 = 1, 1,500 bytes gives 2; a file under 500 bytes rounds to 0 and stays unknown.
            If size > 0 Then txt = String.Format(Strings.DatabaseFileSizeKB, size)

        Catch ex As Exception
            Logging.DiagnosticServices.Log(ex)
        End Try
        lblDatabaseSizeText.Text = txt

    End Sub

    ''' <summary>
    ''' Shows the name, capacity and free space of the drive holding DB.Data; if the drive cannot be
    ''' resolved, the labels keep their previous text.
    ''' </summary>
    Private Sub UpdateHardDiskFields()

        'get the drive information
        Dim info As DriveInfo
        Dim name As String
        Dim size As Long

        Try
            name = DatabaseServices.DB.Data.PathFileName
            ' The drive root is taken as the colon plus the next character: "C:\data\x.db3" has
            ' the colon at 1, giving Substring(0, 3) = "C:\". A bare "C:" makes Substring run past
            ' the end, and a path without a colon gives an empty name; any exception is logged and
            ' the method exits.
            Dim ix As Integer = name.IndexOf(":"c) 'get the drive,  assume two characters
            If ix >= 0 Then
                name = name.Substring(0, ix + 2)
            Else
                name = String.Empty
            End If
            info = New DriveInfo(name)
            If info Is Nothing Then Exit Sub

        Catch ex As Exception
            Logging.DiagnosticServices.Log(ex)
            Exit Sub
        End Try

        'drive
        Dim txt As String = Strings.DatabaseFileSizeUnknown
        ' The drive text becomes "(name)", prefixed by the volume name when there is one, for
        ' example "Data (C:\)".
        If info.DriveName.Length > 0 Then
            txt = "(" & info.DriveName & ")"
            If info.VolumeName.Length > 0 Then
                txt = info.VolumeName & " " & txt
            End If
        End If
        lblHardDiskDriveText.Text = txt

        'capacity
        txt = Strings.DatabaseFileSizeUnknown
        ' Same nearest-kilobyte rounding as the file size; a zero capacity is shown as unknown.
        If info.Capacity > 0 Then

            'round to the nearest Kilobyte
            size = (info.Capacity + 500) \ 1000
            txt = String.Format(Strings.DatabaseFileSizeKB, size)
        End If
        lblHardDiskCapacityText.Text = txt

        'free space
        txt = Strings.DatabaseFileSizeUnknown
        ' Zero free space is shown as unknown rather than as 0 KB.
        If info.FreeSpace > 0 Then

            'round to the nearest Kilobyte
            size = (info.FreeSpace + 500) \ 1000
            txt = String.Format(Strings.DatabaseFileSizeKB, size)
        End If
        lblHardDiskSpaceText.Text = txt

    End Sub

#End Region

    ''' <summary>
    ''' The range is reported only when both the earliest and the latest date_time were found; if
    ''' either lookup returns the no-data text, the whole range reads as no data.
    ''' </summary>
    Private Function GetDataRange() As String

        'the min and max date both have a time as part of the date, so avoiding the code
        'to parse the data in both directions, just reading the part we need for now (June 4, 2013)
        Dim mindate As String = Me.GetDateFromDatabase("SELECT MIN(date_time) FROM data_point")
        Dim maxdate As String = Me.GetDateFromDatabase("SELECT MAX(date_time) FROM data_point")

        'build the strings
        Dim range As String = Strings.DatabaseNoData
        If mindate.Equals(Strings.DatabaseNoData) = False And _
            maxdate.Equals(Strings.DatabaseNoData) = False Then

            range = String.Format(Strings.DatabaseDataRange, mindate, maxdate)
        End If

        Return range

    End Function

    ''' <summary>
    ''' Reads the first column of the first row; an empty result, a NULL value (MIN and MAX give
    ''' NULL on an empty table) or a null reader all leave the no-data text.
    ''' </summary>
    Private Function GetDateFromDatabase(ByVal sql As String) As String

        'if there is an error before we figure out the resulting date, the return value
        'will be the string "No data"
        Dim date1 As String = Strings.DatabaseNoData
        Dim reader As System.Data.IDataReader = DatabaseServices.DB.Data.SqlSelect(sql)

        If reader Is Nothing = False Then
            If reader.Read = True AndAlso reader.IsDBNull(0) = False Then
                ' Dates use the culture's short date pattern plus a 24-hour time, so under
                ' "M/d/yyyy" the pattern becomes "M/d/yyyy HH:mm".
                Dim format As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern & " HH:mm"
                date1 = reader.GetDateTime(0).ToString(format)
            End If
            ' The reader is closed and disposed only after a successful read attempt, so the
            ' connection is released before the next query in GetDataRange.
            reader.Close()
            reader.Dispose()
        End If

        'return the date
        Return date1

    End Function
End Class

End Namespace
