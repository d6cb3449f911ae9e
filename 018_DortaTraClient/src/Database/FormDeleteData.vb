' Dialog that deletes logged data points, either all of them or those timed before a chosen day,
' then removes the matching alarm log entries, writes a log entry and compacts the data database.
' The OK handler keeps DialogResult at None until every step has succeeded. The dialog therefore
' stays open if the user declines, authentication fails or the delete reports a negative row
' count.
Imports System.Globalization
Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.Database.Alarming
Imports DortaTra.Database.Database
Imports DortaTra.WinForms

Namespace Database
    Public Class FormDeleteData

        ''' <summary>
        ''' Read once at construction, so the picker keeps the culture that was current when the
        ''' form was created.
        ''' </summary>
        Private ReadOnly CultureShortDateFormat As String

#Region "Con/Destructors"
        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.CultureShortDateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        End Sub
#End Region

#Region "Methods"
        Private Sub FormDeleteData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            radDeleteBefore.Checked = True
            dtpEndTime.Format = DateTimePickerFormat.Custom
            dtpEndTime.CustomFormat = Me.CultureShortDateFormat
            ' The default cutoff is 31 days before now, keeping the current time of day in the
            ' value.
            dtpEndTime.Value = DateTime.Now.Subtract(New TimeSpan(31, 0, 0, 0))
        End Sub

        Private Sub radDeleteBefore_CheckedChanged(sender As Object, e As EventArgs) Handles radDeleteBefore.CheckedChanged
            ' The picker only matters for the "before" option, so it is disabled while delete-all
            ' is selected.
            dtpEndTime.Enabled = radDeleteBefore.Checked
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
            ' Initialize
            Me.DialogResult = DialogResult.None
            Me.btnOK.Focus()

            ' Confirm
            Dim msg As String = Strings.MessageDatabaseOkToDeleteData
            ' Both the confirmation and the re-authentication must pass. Returning here leaves
            ' DialogResult at None, so the dialog does not close.
            If DialogResult.Yes <> MessageBox.Show(msg, MessageBoxType.QUESTION) Then Return
            If Not SecurityWindowServices.AuthenticateCurrentUser() Then Return

            ' Delete all data
            If radDeleteAll.Checked Then
                msg = "DELETE FROM data_point"
            Else
                ' A strict less-than on the full picker value, converted by DateToSql into the
                ' database's date literal. Points stamped exactly at the cutoff are kept.
                msg = "DELETE FROM data_point WHERE date_time < " & DatabaseServices.DB.Main.Convert.DateToSql(dtpEndTime.Value)
            End If
            Dim ra As Int32 = DatabaseServices.DB.Data.SqlExecute(msg)

            ' Check record count 'ra'
            If ra < 0 Then
                ' Only a negative count counts as failure. Zero rows deleted is still treated as
                ' success and continues.
                msg = Strings.ErrorDatabaseDataDeleteFailed

                MessageBox.Show(msg, MessageBoxType.ERROR_OK)
                Return
            End If

            ' Delete all the alarm logs as well
            If radDeleteAll.Checked Then
                ' Alarm log entries follow the same choice and cutoff as the data points.
                AlarmServices.DeleteAllAlarmLogEntries()
            Else
                AlarmServices.DeleteAlarmLogEntries(dtpEndTime.Value)
            End If

            ' Log the deletion and compact the database
            If radDeleteAll.Checked Then
                msg = Strings.LogDatabaseDeletedAllData
                msg = String.Format(msg, DatabaseServices.DB.Data.PathFileName)
            Else
                msg = Strings.LogDatabaseDeletedAllDataBefore
                ' The format expects the data file path as {0} and the cutoff's short date as {1}.
                msg = String.Format(msg, DatabaseServices.DB.Data.PathFileName, dtpEndTime.Value.ToShortDateString())
            End If

            LogServices.Write(Logging.LogEntryType.Delete, msg, False)
            ' Compaction runs against the data database's own path, after the deletion and the log
            ' entry.
            DatabaseServices.Compact(DatabaseServices.DB.Data, DatabaseServices.DB.Data.PathFileName)

            ' Publish message to GUI for user
            msg = Strings.MessageDatabaseDataDeleted
            MessageBox.Show(msg, MessageBoxType.INFORMATION_OK)

            ' Setting OK only at the end is what closes the dialog and reports success to the
            ' caller.
            Me.DialogResult = DialogResult.OK
        End Sub
#End Region
    End Class
End Namespace
