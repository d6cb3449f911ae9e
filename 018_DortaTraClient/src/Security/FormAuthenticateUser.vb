' Asks a known user to re-enter their password and reports the outcome through DialogResult. The
' caller sets Config before showing the form, because Load reads it to fill in the user's picture
' and full name. The OK handler encrypts the typed text, compares it with the stored encrypted
' password, and allows three wrong attempts before logging an alert and returning Abort.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports DortaTra.Core
Imports DortaTra.WinForms
Imports Bribelio.WinForms
Imports Bribelio.Win32
Imports DortaTra.Database
Imports Security

Namespace Security
   ''' ----------------------------------------------------------------------------
   ''' <summary>
   ''' This class displays a authenticate user dialog.
   ''' </summary>
   ''' ----------------------------------------------------------------------------
   Public Class FormAuthenticateUser

#Region "Private Data Members"

      ''' <summary>
      ''' Stays Nothing unless Config is set, and then Load cancels the dialog.
      ''' </summary>
      Private m_cfgUser As ConfigUser = Nothing
      Private m_iRetryCount As Integer = 0

#End Region

#Region "Constructor"

      Public Sub New()
         MyBase.New()

         'This call is required by the Windows Form Designer.
         InitializeComponent()

         'Add any initialization after the InitializeComponent() call

      End Sub

#End Region

#Region "Private Event Handlers"

      Private Sub FormAuthenticateUser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
         ' With no user, or a user without a password, the form returns Cancel without asking for
         ' anything.
         If m_cfgUser Is Nothing OrElse Not m_cfgUser.PasswordEnabled Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

         Else
            Dim iIndex As Integer = DortaTra.WinForms.ImageLists.Users.GetImageIndexFrom(m_cfgUser)

            Me.picUser.Image = DortaTra.WinForms.ImageLists.Users.ImageList_32x32.Images(iIndex)
            Me.lblName.Text = m_cfgUser.NameFull

            Me.txtPassword.MaxLength = 32  ' define a max length for password
            Me.txtPassword.Focus()
         End If
      End Sub

      Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
         If Not m_cfgUser Is Nothing Then
            ' Only encrypted forms are compared, so the stored password must come from the same
            ' EncryptPassword routine.
            Dim sPasswordEncr As String = DortaTra.Database.Database.UserServices.EncryptPassword(Me.txtPassword.Text)

            If Not Me.m_cfgUser.PasswordLogin.Equals(sPasswordEncr) Then
               MessageBox.Show(Strings.ErrorLoginInvalid, MessageBoxType.Warning)
               ' Failures with the count at 0 and then 1 clear the box for another try, while the
               ' third failure finds 2 and aborts.
               If Me.m_iRetryCount < 2 Then
                  Me.m_iRetryCount += 1
                  Me.txtPassword.Text = String.Empty
                  Me.txtPassword.Focus()
                  Exit Sub

               Else
                  DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Alert, _
                     Strings.LogUserAuthenticationFailed, _
                     False)
                  Me.DialogResult = Windows.Forms.DialogResult.Abort
               End If
            Else
               Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
         End If
      End Sub

#End Region

#Region "Public Properties"

      ''' <summary>
      ''' Set this before showing the form, because Load reads it and only then fills in the
      ''' controls.
      ''' </summary>
      Public Property Config() As ConfigUser
         Get
            Return m_cfgUser
         End Get
         Set(ByVal Value As ConfigUser)
            m_cfgUser = Value
         End Set
      End Property

#End Region

   End Class

End Namespace
