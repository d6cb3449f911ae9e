' Dialog that collects a new password twice and accepts it only if it passes every check: a
' configured minimum length, the character rule, a matching confirmation, and a difference from
' the previous password. Callers set the info text and the previous encrypted password before
' showing it, then read the encrypted result after OK. Each failed check shows a warning, clears
' both boxes and keeps the dialog open.
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.WinForms

Namespace Security
Public Class FormSetupPassword
    ''' <summary>
    ''' Previous password in encrypted form, compared with the output of EncryptPassword.
    ''' </summary>
    Private m_sLastPassword As String
    Private m_sNewPassword As String

    Private Sub FormSetupPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reset so GetEnteredPassword returns empty unless OK later succeeds.
        m_sNewPassword = String.Empty

        Me.txtPassword.Text = String.Empty
        Me.txtConfirm.Text = String.Empty

        Me.txtPassword.MaxLength = 32
        Me.txtConfirm.MaxLength = 32
    End Sub

    ''' <summary>
    ''' DialogResult stays None on every early return, so the dialog stays open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles btnOK.Click

        ' Assume failure.
        Me.DialogResult = Windows.Forms.DialogResult.None

        Dim sPassword = Me.txtPassword.Text

        ' Ensure password is long enough.
        Dim nMinimumSize = DortaTra.Database.Properties.PropertyManager.Get("login_minimum_password_length", 6)
        ' With the default of 6, a five-character entry is rejected.
        If (sPassword.Length < nMinimumSize) Then
            MessageBox.Show(String.Format(Strings.ErrorPasswordTooSmall, nMinimumSize), MessageBoxType.Warning)
            ClearFields()
            Return
        End If

        ' Ensure password doesn't have bad characters.
        If Not DortaTra.Database.Database.UserServices.IsLoginPasswordValid(sPassword) Then
            MessageBox.Show(Strings.ErrorPasswordHasBadCharacters, MessageBoxType.Warning)
            ClearFields()
            Return
        End If

        ' Ensure password is confirmed.
        If Not (sPassword.Equals(Me.txtConfirm.Text)) Then
            MessageBox.Show(Strings.ErrorPasswordsDontMatch, MessageBoxType.Warning)
            ClearFields()
            Return
        End If

        ' Encrypted before the comparison because m_sLastPassword holds the encrypted form.
        sPassword = DortaTra.Database.Database.UserServices.EncryptPassword(sPassword)

        ' Ensure password not matching previous one.
        If sPassword.Equals(m_sLastPassword) Then
            MessageBox.Show(Strings.ErrorPasswordMustChange, MessageBoxType.Warning)
            ClearFields()
            Return
        End If

        ' Reached only after all four checks pass.
        m_sNewPassword = sPassword
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub ClearFields()
        Me.txtPassword.Text = String.Empty
        Me.txtConfirm.Text = String.Empty
        Me.txtPassword.Focus()
    End Sub

    Public Sub SetMainText(ByVal sText As String)
        Me.lblInfo.Text = sText
    End Sub

    Public Sub SetLastPassword(ByVal sLastPassword As String)
        If (sLastPassword Is Nothing) Then
            m_sLastPassword = String.Empty
        Else
            m_sLastPassword = sLastPassword
        End If
    End Sub

    ''' <summary>
    ''' Returns the encrypted password, or empty if none was accepted.
    ''' </summary>
    Public Function GetEnteredPassword() As String
        Return m_sNewPassword
    End Function
End Class
End Namespace
