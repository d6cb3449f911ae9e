Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports DortaTra.WinForms

Namespace Instruments
''' <summary>
''' Allows modification of instrument properties
''' </summary>
Public Class FormSetupInstrument

#Region " Form Events "

    ''' <summary>
    ''' Abort closes the dialog at once when no configuration was supplied.
    ''' </summary>
    Private Sub FormSetupInstrument_Load(sender As Object, e As EventArgs) Handles Me.Load
        If m_cfgInstr Is Nothing Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            Exit Sub
        End If
        txtName.MaxLength = 64
        txtName.Text = m_cfgInstr.Name
    End Sub

#End Region ' Form Events

#Region " Button Events "

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' None keeps the dialog open when validation or authentication fails (btnOK carries no
        ' DialogResult: Mono would close on it).
        DialogResult = System.Windows.Forms.DialogResult.None
        ' Have edit?
        If m_cfgInstr Is Nothing Then
            Exit Sub
        End If
        Dim newName As String = txtName.Text.Trim()
        If newName.Length <= 0 Then
            MessageBox.Show(Strings.ErrorInstrumentMustHaveName, MessageBoxType.Error)
            txtName.Focus()
            Exit Sub
        End If
        ' An unchanged name closes as Cancel without asking for authentication; the comparison is
        ' case-sensitive, so a case-only change counts as a rename.
        If m_cfgInstr.Name.Equals(newName) Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If
        ' Failed authentication keeps the dialog open with the name unchanged.
        If Not Security.SecurityWindowServices.AuthenticateCurrentUser() Then Exit Sub
        m_cfgInstr.Name = newName
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

#End Region ' Button Events

#Region " Configuration "

    ''' <summary>
    ''' Instrument configuration being edited
    ''' </summary>
    Public Property Config() As ConfigInstrument
        Get
            Return m_cfgInstr
        End Get
        Set(ByVal value As ConfigInstrument)
            m_cfgInstr = value
        End Set
    End Property
    Private m_cfgInstr As ConfigInstrument = Nothing

#End Region ' Configuration

End Class
End Namespace
