' Shared helpers that create and edit graph configurations through a setup dialog, with authority
' checks, storage through GraphServices and logging. CreateGraph returns the new configuration or
' Nothing, and SetupGraph reports its outcome as a DialogResult.
Imports Bribelio.DortaTra.Service.Graphs
Imports DortaTra.Client.Security
Imports Security

Namespace Graphs
Public Class GraphWindowServices

#Region "Create Graph"

    ''' <summary>
    ''' A private constructor keeps the class from being instantiated, so it is used only through
    ''' its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function CreateGraph() As ConfigGraph

        ' Returns Nothing when the authority check fails and also when there is no current user or
        ' its UserID is -1.
        If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then Return Nothing

        Dim cfgUser = DortaTra.Database.Database.UserServices.CurrentUser
        If cfgUser Is Nothing OrElse cfgUser.UserID = -1 Then
            Return Nothing
        End If

        Dim cfgGraph = New ConfigGraph
        Using win As New FormSetupGraph

        If Not (cfgGraph Is Nothing OrElse win Is Nothing) Then

            ' Present setup window
            win.Config = cfgGraph
            ' The new configuration is stored and logged only when the dialog closes with OK;
            ' otherwise it is discarded.
            If win.ShowDialog <> DialogResult.OK Then Return Nothing
            ' Add to the table
            If Not GraphServices.Items.Add(cfgGraph) Then Return Nothing

            ' Log
            Dim strLog As String = String.Format(
                DortaTra.Core.Strings.LogGraphAdded, GraphServices.BuildUniqueName(cfgGraph))
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, strLog, False)

            Return cfgGraph
        End If
        End Using

        Return Nothing

    End Function

#End Region

#Region "Setup Graph"

    ''' <summary>
    ''' Returns Abort for a missing graph or user, an ownership refusal, a failed clone or a failed
    ''' save, None when the authority check fails, and otherwise the dialog's result.
    ''' </summary>
    Public Shared Function SetupGraph(iGraphID As Integer) As DialogResult

        Dim cfgCurrent = GraphServices.Items(iGraphID)
        If cfgCurrent Is Nothing Then Return DialogResult.Abort

        If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then Return DialogResult.None

        Dim cfgUser = DortaTra.Database.Database.UserServices.CurrentUser
        If cfgUser Is Nothing Then Return DialogResult.Abort

        ' Disallow if user trying to modify a configuration that he or she does not own
        If cfgUser.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso
            cfgCurrent.OwnerID <> cfgUser.UserID Then
            ' Users ranked below Admin may edit only graphs whose OwnerID matches their UserID,
            ' while admins may edit any graph.
            DortaTra.WinForms.MessageBox.Show(DortaTra.Core.Strings.ErrorGraphCantModifyConfigYouDontOwn, DortaTra.WinForms.MessageBoxType.Critical)
            Return DialogResult.Abort
        End If

        ' The copy is taken before the dialog so that LogChanges can compare the edited
        ' configuration with its earlier values.
        Dim cfgBackup = CType(cfgCurrent.Clone, ConfigGraph)
        If cfgBackup Is Nothing Then Return DialogResult.Abort

        Using win = New FormSetupGraph
        If win Is Nothing Then Return DialogResult.Abort

        ' Present setup window
        win.Config = cfgCurrent
        Dim drResult = win.ShowDialog
        ' A dialog closed without OK returns its result without saving or logging.
        If drResult <> DialogResult.OK Then Return drResult

        ' Save
        If Not GraphServices.Update(iGraphID) Then Return DialogResult.Abort

        ' Log
        GraphServices.LogChanges(cfgCurrent, cfgBackup)

        Return drResult
        End Using

    End Function

#End Region

End Class
End Namespace
