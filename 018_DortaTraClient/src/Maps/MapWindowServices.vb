' Runs the dialog-driven workflows for adding a map configuration and editing an existing one.
' Each public method first checks the current user's authority and login state. It then shows
' FormSetupMap over a ConfigMap. Only after the dialog returns OK does it commit the result to
' MapServices and write a log entry. CreateMap reports failure by returning Nothing, while
' SetupMap reports it through a DialogResult so callers can tell a cancelled dialog from a refused
' or failed edit.
Imports Bribelio.DortaTra.Service.Maps
Imports DortaTra.Core
Imports DortaTra.WpfForms.Maps
Imports DortaTra.Database

Namespace Maps

Public Class MapWindowServices

    ''' <summary>
    ''' Private constructor; every member is Shared, so the class is not instantiated from outside.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Returns the newly added config, or Nothing if authority is lacking, no valid user is logged
    ''' in, the dialog is not confirmed with OK, or MapServices.Items.Add refuses the new item.
    ''' </summary>
    Public Shared Function CreateMap() As ConfigMap

        '-------------------------------------------------------------------------------------
        '   Authorization
        '-------------------------------------------------------------------------------------

        If Not Security.SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.User) Then
            Return Nothing
        End If

        '-------------------------------------------------------------------------------------
        '   Logged In?
        '-------------------------------------------------------------------------------------

        Dim currentUser As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser

        ' A user whose UserID equals InvalidUserID counts as not logged in, the same as a missing
        ' user.
        If currentUser Is Nothing OrElse currentUser.UserID = Global.Security.ConfigUser.InvalidUserID Then
            Return Nothing
        End If

        '-------------------------------------------------------------------------------------
        '   Create A New Config
        '-------------------------------------------------------------------------------------

        Dim itsConfig As New ConfigMap
        Using itsForm As New FormSetupMap()

        If itsConfig Is Nothing OrElse itsForm Is Nothing Then
            Return Nothing
        End If

        '-------------------------------------------------------------------------------------
        '   Setup
        '-------------------------------------------------------------------------------------

        itsForm.Config = itsConfig

        ' The form works on itsConfig through its Config property; any result other than OK drops
        ' the config before it reaches the collection.
        If itsForm.ShowDialog() <> DialogResult.OK Then
            '       User cancelled
            Return Nothing
        End If
        End Using

        '-------------------------------------------------------------------------------------
        '   Add To Our Collection
        '-------------------------------------------------------------------------------------

        If Not MapServices.Items.Add(itsConfig) Then Return Nothing

        '-------------------------------------------------------------------------------------
        '   Log It
        '-------------------------------------------------------------------------------------

        DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, String.Format(Strings.LogMapAdded, MapServices.BuildUniqueName(itsConfig)), False)

        '-------------------------------------------------------------------------------------
        '   Return
        '-------------------------------------------------------------------------------------

        Return itsConfig
    End Function

    ''' <summary>
    ''' Returns Abort when the ID is unknown, no user is logged in, a non-admin targets another
    ''' owner's map, or the update fails. Returns None when authority validation fails. Otherwise it
    ''' returns the dialog's own result, so a cancel is passed back unchanged.
    ''' </summary>
    Public Shared Function SetupMap(ByVal iMapID As Integer) As DialogResult

        '-------------------------------------------------------------------------------------
        '   Get The Config
        '-------------------------------------------------------------------------------------

        Dim itsConfig As ConfigMap = MapServices.Items.Item(iMapID)
        ' The lookup runs before the authority check, so an unknown ID yields Abort without
        ' consulting security.
        If itsConfig Is Nothing Then Return DialogResult.Abort

        '-------------------------------------------------------------------------------------
        '   Authorization
        '-------------------------------------------------------------------------------------

        If Not Security.SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.User) Then
            Return DialogResult.None
        End If

        '-------------------------------------------------------------------------------------
        '   Logged In?
        '-------------------------------------------------------------------------------------

        Dim currentUser As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser

        If currentUser Is Nothing Then Return DialogResult.Abort

        '-------------------------------------------------------------------------------------
        '   Access Check
        '-------------------------------------------------------------------------------------

        If currentUser.Authority.CompareTo(Global.Security.UserAuthorities.Admin) < 0 AndAlso itsConfig.OwnerID <> currentUser.UserID Then
            ' Users whose authority compares below Admin may only edit maps whose OwnerID matches
            ' their UserID; Admin or higher may edit any map.
            WinForms.MessageBox.Show(Strings.ErrorMapCantModifyConfigYouDontOwn, WinForms.MessageBoxType.Error)
            Return DialogResult.Abort
        End If

        '-------------------------------------------------------------------------------------
        '   Core Logic
        '-------------------------------------------------------------------------------------

        Dim itsConfigToModify As ConfigMap = itsConfig.Clone
        ' The clone is taken before the dialog runs, so it holds the pre-edit state that
        ' LogChanges later receives alongside the edited original.
        If itsConfigToModify Is Nothing Then Return DialogResult.Abort

        Using itsForm As New FormSetupMap()
        If itsForm Is Nothing Then Return DialogResult.Abort

        ' The form gets the original config rather than the clone, so changes confirmed in the
        ' dialog are on the stored item that MapServices.Update is then called for by ID.
        itsForm.Config = itsConfig

        Dim itsResult As DialogResult = itsForm.ShowDialog
        If itsResult <> DialogResult.OK Then Return itsResult

        ' Changes are logged only after a successful update; a failed update returns Abort with
        ' nothing logged.
        If Not MapServices.Update(iMapID) Then Return DialogResult.Abort

        '-------------------------------------------------------------------------------------
        '   Log Changes
        '-------------------------------------------------------------------------------------

        MapServices.LogChanges(itsConfig, itsConfigToModify)

        Return itsResult
        End Using
    End Function

End Class

End Namespace
