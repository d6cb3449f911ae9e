' Creates and edits standard report configurations through the setup dialog, checking the current
' user's authority before each. Creation fills a new config in the form, adds it to the report
' collection and logs the addition. Editing keeps a clone of the stored config so that changes can
' be logged against the earlier values once the update succeeds.
Imports Bribelio.DotNet.Core
Imports Bribelio.DortaTra.Service.ParticleStandards
Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.WinForms
Imports Security

Namespace ParticleStandards

Public Class StdReportWindowServices
    ' this class cannot be instantiated
    Private Sub New()
    End Sub


    ''' <summary>
    ''' Returns Nothing when authority is too low, there is no current user, the user ID is -1, the
    ''' dialog is not confirmed, or the add fails.
    ''' </summary>
    Public Shared Function CreateStdReport() As ConfigStdReport
        If SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) = False Then Return Nothing

        Dim user As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
        If user Is Nothing Then Return Nothing
        If user.UserID = -1 Then Return Nothing

        Dim config As New ConfigStdReport
        Using form As New FormSetupStdReport
        If config Is Nothing Then Return Nothing
        If form Is Nothing Then Return Nothing

        ' The form edits this object directly, so after OK it holds the user's entries.
        form.Config = config
        If form.ShowDialog <> DialogResult.OK Then Return Nothing
        End Using

        If StdReportServices.Items.Add(config) = False Then Return Nothing

        ' write a log entry
        Dim sMessage As String = String.Format(DortaTra.Core.Strings.LogStdReportAdded, StdReportServices.BuildUniqueName(config))
        DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, sMessage, False)

        Return config
    End Function


    Public Shared Function SetupStdReport(ByVal iStdReportID As Integer) As DialogResult
        Dim config As ConfigStdReport = StdReportServices.Items(iStdReportID)
        If config Is Nothing Then Return DialogResult.Abort

        ' first check to validate security
        If SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) = False Then Return DialogResult.None

        Dim user As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
        If user Is Nothing Then Return DialogResult.Abort

        ' Users below Admin may only edit reports whose OwnerID matches their own UserID.
        If user.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso config.OwnerID <> user.UserID Then
            DortaTra.WinForms.MessageBox.Show(DortaTra.Core.Strings.ErrorStdReportCantModifyConfigYouDontOwn, MessageBoxType.Error)
            Return DialogResult.Abort
        End If

        ' The clone is taken before the form edits config, so LogChanges can compare old and new
        ' values.
        Dim configOld As ConfigStdReport = CType(config.Clone(), ConfigStdReport)
        If configOld Is Nothing Then Return DialogResult.Abort

        Using form As New FormSetupStdReport()
        If form Is Nothing Then Return DialogResult.Abort

        form.Config = config
        Dim result As DialogResult = form.ShowDialog()
        ' A result other than OK is returned unchanged, and the update and logging are skipped.
        If result <> DialogResult.OK Then Return result

        ' update this report
        If StdReportServices.Update(iStdReportID) = False Then Return DialogResult.Abort

        StdReportServices.LogChanges(config, configOld)

        Return result
        End Using
    End Function


End Class

End Namespace
