' Fills two parallel image lists, 16 x 16 and 32 x 32, from the same six user-authority icons, and
' picks an index for a configured user. AddIcon adds each source icon to both lists at once, so
' one ImageIndex value is valid in either list. GetImageIndexFrom maps a user's authority and
' enabled flag onto those indices.
Imports DortaTra.Core
Imports Security

Namespace ImageLists
    ''' <summary>
    ''' Creates a new 16 x 16 and 32 x 32 image list for users with authority level icons.
    ''' </summary>
    Public Class Users
        Public Shared ReadOnly ImageList_16x16 As New ImageList
        Public Shared ReadOnly ImageList_32x32 As New ImageList

        Private Sub New()
            ' Do not allow this class to be constructed.
        End Sub

        ''' <summary>
        ''' The six calls run in the order the ImageIndex constants number them, 0 to 5. Any failure
        ''' is logged and leaves both lists holding only the icons added before it.
        ''' </summary>
        Shared Sub New()
            Try
                ImageList_16x16.ColorDepth = ColorDepth.Depth32Bit
                ImageList_32x32.ColorDepth = ColorDepth.Depth32Bit
                ImageList_16x16.ImageSize = New Size(16, 16)
                ImageList_32x32.ImageSize = New Size(32, 32)

                AddIcon(Icons.UserAuthorityAdmin)
                AddIcon(Icons.UserAuthorityAdminDisabled)
                AddIcon(Icons.UserAuthorityPowerUser)
                AddIcon(Icons.UserAuthorityPowerUserDisabled)
                AddIcon(Icons.UserAuthorityUser)
                AddIcon(Icons.UserAuthorityUserDisabled)
            Catch e As Exception
                Logging.DiagnosticServices.Log(e)
            End Try
        End Sub

        Private Shared Sub AddIcon(ByVal iconSource As Icon)
            ' Each size is taken from the source icon separately, choosing the closest image it
            ' contains, rather than scaling one shared copy.
            ImageList_16x16.Images.Add(New Icon(iconSource, 16, 16))
            ImageList_32x32.Images.Add(New Icon(iconSource, 32, 32))
        End Sub

        Public Class ImageIndex
            Public Const Admin As Integer = 0
            Public Const AdminDisabled As Integer = 1
            Public Const PowerUser As Integer = 2
            Public Const PowerUserDisabled As Integer = 3
            Public Const User As Integer = 4
            Public Const UserDisabled As Integer = 5

            Private Sub New()
                ' Do not allow this class to be constructed.
            End Sub
        End Class

        ''' <summary>
        ''' Throws ArgumentNullException for Nothing; otherwise returns an index valid in both
        ''' lists. Example: a disabled power user gives PowerUserDisabled, 3.
        ''' </summary>
        Public Shared Function GetImageIndexFrom(ByVal configUser As ConfigUser) As Integer
            Dim iImageIndex As Integer
            Dim authority As UserAuthority

            If configUser Is Nothing Then
                Throw New ArgumentNullException(NameOf(configUser))
            End If

            authority = configUser.Authority
            ' God has no icon of its own and shares the admin pair.
            If authority.Equals(UserAuthorities.God) OrElse authority.Equals(UserAuthorities.Admin) Then
                If configUser.Enabled Then
                    iImageIndex = ImageIndex.Admin
                Else
                    iImageIndex = ImageIndex.AdminDisabled
                End If
            ElseIf authority.Equals(UserAuthorities.PowerUser) Then
                If configUser.Enabled Then
                    iImageIndex = ImageIndex.PowerUser
                Else
                    iImageIndex = ImageIndex.PowerUserDisabled
                End If
            ElseIf authority.Equals(UserAuthorities.User) Then
                If configUser.Enabled Then
                    iImageIndex = ImageIndex.User
                Else
                    iImageIndex = ImageIndex.UserDisabled
                End If
            Else
                ' Any other authority gets the enabled user icon, whatever Enabled says.
                iImageIndex = ImageIndex.User
            End If

            Return iImageIndex
        End Function
    End Class
End Namespace
