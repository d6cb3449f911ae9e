' Edits the long and short names of one location configuration that the caller hands in through
' Config before showing the form. Load aborts when no configuration was set; otherwise it fills
' both text boxes. The short-name box filters keystrokes as they are typed. OK checks both names
' again, asks the current user to authenticate, and only then writes them back into that same
' object. The caller reads the outcome from DialogResult: OK after a change, Cancel when nothing
' changed, Abort without a configuration.
Option Explicit On
Option Strict On

Imports lnqs = DortaTra.DataStructures
Imports lndb = DortaTra.Database


Namespace Locations

Public Class FormSetupLocation

   Private m_cfgLoc As lnqs.Locations.ConfigLocation

   Public Property Config() As lnqs.Locations.ConfigLocation
      Get
         Return m_cfgLoc
      End Get
      Set(ByVal Value As lnqs.Locations.ConfigLocation)
         m_cfgLoc = Value
      End Set
   End Property

   Private Sub FormSetupLocation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      If m_cfgLoc Is Nothing Then
         Me.DialogResult = Windows.Forms.DialogResult.Abort
         Return
      End If

      ' The long-name limit comes from the configuration object, while the short-name limit is
      ' fixed at 8 characters.
      txtLongName.MaxLength = (If(Config Is Nothing, 40, Config.MaxLocationNameLongLength))
      txtLongName.Text = m_cfgLoc.NameLong
      txtShortName.MaxLength = 8
      txtShortName.Text = m_cfgLoc.NameShort
   End Sub

   Private Sub txtShortName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtShortName.KeyPress
      ' Control keys such as backspace pass through untouched so editing keeps working.
      If e Is Nothing OrElse Char.IsControl(e.KeyChar) = True Then
         Return
      End If

      ' A typed space or tab replaces the current selection with an underscore instead of being
      ' inserted.
      If Char.IsWhiteSpace(e.KeyChar) = True Then
         txtShortName.SelectedText = "_"
         e.Handled = True
         Return
      End If

      ' Any other single character is accepted only if its uppercase form passes the same
      ' short-name check that OK applies to the whole name.
      If lndb.Locations.LocationServices.IsNameShortValid(e.KeyChar.ToString.ToUpper) = False Then
         e.Handled = True
         Return
      End If
   End Sub

   Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
      Dim strShortName As String
      Dim strLongName As String
      Dim bRet As Boolean

      ' None keeps the dialog open on any failed check or failed authentication (btnOK carries no
      ' DialogResult: Mono would close on it).
      Me.DialogResult = Windows.Forms.DialogResult.None

      ' Without a configuration nothing is checked and DialogResult stays None.
      If Not m_cfgLoc Is Nothing Then
         'check if the long location name is valid
         txtLongName.Text = txtLongName.Text.Trim
         strLongName = txtLongName.Text
         If strLongName.Length <= 0 Then
            WinForms.MessageBox.Show(Core.Strings.ErrorLocationLongNameEmpty, WinForms.MessageBoxType.Error)
            txtLongName.Focus()
            Return
         End If
         If (lndb.Locations.LocationServices.IsNameLongUnique(strLongName, m_cfgLoc.ID) = False) Then
            WinForms.MessageBox.Show(Core.Strings.ErrorLocationLongNameNotUnique, WinForms.MessageBoxType.Error)
            txtLongName.Focus()
            Return
         End If

         'check if the short location name is valid
         txtShortName.Text = txtShortName.Text.Trim
         strShortName = txtShortName.Text
         If strShortName.Length <= 0 Then
            WinForms.MessageBox.Show(Core.Strings.ErrorLocationShortNameEmpty, WinForms.MessageBoxType.Error)
            txtShortName.Focus()
            Return
         End If
         If lndb.Locations.LocationServices.IsNameShortValid(strShortName) = False Then
            WinForms.MessageBox.Show(Core.Strings.ErrorLocationShortNameBadCharacters, WinForms.MessageBoxType.Error)
            txtShortName.Focus()
            Return
         End If
         If (lndb.Locations.LocationServices.IsNameShortUnique(strShortName, m_cfgLoc.ID) = False) Then
            WinForms.MessageBox.Show(Core.Strings.ErrorLocationShortNameNotUnique, WinForms.MessageBoxType.Error)
            txtShortName.Focus()
            Return
         End If

         'the names seems ok, lets see if they have been change
         'compare with the original values
         If m_cfgLoc.NameLong.Equals(strLongName) AndAlso _
            m_cfgLoc.NameShort.Equals(strShortName) Then
            ' Equals compares case-sensitively, so a change of letter case alone still counts as
            ' an edit.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Return
         End If

         ' This runs only after every check passes and a change exists. A failed authentication
         ' leaves DialogResult at None, so the form stays open with the edits intact.
         bRet = DortaTra.Client.Security.SecurityWindowServices.AuthenticateCurrentUser
         If bRet = False Then
            'user is not authorized
            'cancel the change
            Return
         End If

         ' The new names are written into the caller's own configuration object.
         m_cfgLoc.NameLong = strLongName
         m_cfgLoc.NameShort = strShortName
         Me.DialogResult = Windows.Forms.DialogResult.OK
      End If
   End Sub

End Class
End Namespace
