' Provides the WinForms dialog flows for creating and editing data table configurations, each
' gated by the current user's authority. CreateDataTable requires a signed-in user, lets the setup
' form fill a new config, then adds it to DataTableServices.Items and logs the addition.
' SetupDataTable looks a config up by ID, allows only admins or its owner to edit it, and keeps a
' clone so changes can be logged against the original after DataTableServices.Update succeeds.
Imports System.Windows.Forms

Imports Bribelio.DortaTra.Service.DataTables

Imports DortaTra.Database
Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.WinForms

Imports Security

Namespace DataTables
    Public Class DataTableWindowServices
        ''' <summary>
        ''' The private constructor prevents instances, so callers use only the shared members.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

#Region " DataTables "

        Public Shared Function CreateDataTable() As ConfigDataTable
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then
                Return Nothing
            End If

            Dim oUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            ' A missing user or a UserID of -1 returns Nothing before any form is shown.
            If oUser Is Nothing Then
                Return Nothing
            ElseIf oUser.UserID = -1 Then
                Return Nothing
            End If

            Dim oConfig As New ConfigDataTable
            Using DataTableForm As New FormSetupDataTable
            If oConfig Is Nothing OrElse DataTableForm Is Nothing Then
                Return Nothing
            End If

            DataTableForm.Config = oConfig
            ' The form edits oConfig in place, and a cancelled dialog returns before the config is
            ' added anywhere.
            If DataTableForm.ShowDialog <> DialogResult.OK Then
                Return Nothing
            End If
            End Using

            ' If Add fails, Nothing is returned and no log entry is written.
            If Not DataTableServices.Items.Add(oConfig) Then
                Return Nothing
            End If

            Dim sMsg As String = String.Format(Strings.LogDataTableAdded, DataTableServices.BuildUniqueName(oConfig))
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, sMsg, False)

            Return oConfig
        End Function

        ''' <summary>
        ''' Returns Abort for a missing config, missing user, refused ownership or failed update,
        ''' and None when the authority check fails. Otherwise it returns the dialog's own result.
        ''' </summary>
        Public Shared Function SetupDataTable(iDataTableID As Integer) As DialogResult
            Dim oConfig As ConfigDataTable = DataTableServices.Items(iDataTableID)
            If oConfig Is Nothing Then
                Return DialogResult.Abort
            End If

            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then
                Return DialogResult.None
            End If

            Dim oUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            If oUser Is Nothing Then
                Return DialogResult.Abort
            End If

            ' A negative CompareTo means the user ranks below Admin, so such users may edit only
            ' configs whose OwnerID matches their UserID.
            If oUser.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso oConfig.OwnerID <> oUser.UserID Then
                WinForms.MessageBox.Show(Strings.ErrorDataTableCantModifyConfigYouDontOwn, MessageBoxType.Information)
                Return DialogResult.Abort
            End If

            ' The clone must be taken before the dialog, because the form changes oConfig directly
            ' and LogChanges compares the edited config against this copy.
            Dim oConfigOrig As ConfigDataTable = oConfig.Clone
            If oConfigOrig Is Nothing Then
                Return DialogResult.Abort
            End If

            Using oDataTableForm As New FormSetupDataTable
            If oDataTableForm Is Nothing Then
                Return DialogResult.Abort
            End If

            oDataTableForm.Config = oConfig
            Dim eResult As DialogResult = oDataTableForm.ShowDialog
            If eResult <> DialogResult.OK Then
                Return eResult
            End If

            If Not DataTableServices.Update(iDataTableID) Then
                Return DialogResult.Abort
            End If

            DataTableServices.LogChanges(oConfig, oConfigOrig)

            Return eResult
            End Using
        End Function

#End Region

    End Class
End Namespace
