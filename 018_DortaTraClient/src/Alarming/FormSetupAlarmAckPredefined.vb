Imports DortaTra.Core
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.WinForms

Namespace Alarming

''' <summary>
''' Edits the text of one predefined acknowledgement message. On OK the message of Config is
''' changed in place; ConfigCollection holds the messages it must differ from.
''' </summary>
Public Class FormSetupAlarmAckPredefined

#Region "Data Members"
    Private m_cfgAck As ConfigAlarmAckPredefined = Nothing
    Private m_colAcks As ConfigAlarmAckPredefinedCollection = Nothing
#End Region

#Region "Event Handlers"
    Private Sub FormSetupAlarmAckPredefined_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If m_cfgAck Is Nothing Then
            Me.DialogResult = DialogResult.Abort
            Return
        End If

        txtMessage.MaxLength = ConfigAlarmAckPredefined.MaxMessageLength
        txtMessage.Text = m_cfgAck.Message
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' None keeps the dialog open on a failed check (btnOK carries no DialogResult: Mono would close on it).
        DialogResult = DialogResult.None

        If m_cfgAck Is Nothing Then Return

        Dim strMessage As String = txtMessage.Text.Trim
        If strMessage.Length < ConfigAlarmAckPredefined.MinMessageLength Then
            txtMessage.Focus()
            MessageBox.Show(Strings.ErrorLogPostMessageEmpty, MessageBoxType.Error)
            Return
        End If

        ' Messages compare case-insensitively; finding this message itself is allowed.
        If m_colAcks IsNot Nothing Then
            Dim cfgOther As ConfigAlarmAckPredefined = m_colAcks.GetByMessage(strMessage)
            If cfgOther IsNot Nothing AndAlso Not cfgOther.Equals(m_cfgAck) Then
                txtMessage.Focus()
                MessageBox.Show(Strings.ErrorPredefinedAlarmAckMessageNotUnique, MessageBoxType.Error)
                Return
            End If
        End If

        m_cfgAck.Message = strMessage
        DialogResult = DialogResult.OK
    End Sub
#End Region

#Region "Properties"
    Public Property Config() As ConfigAlarmAckPredefined
        Get
            Return m_cfgAck
        End Get
        Set(ByVal Value As ConfigAlarmAckPredefined)
            m_cfgAck = Value
        End Set
    End Property

    Public Property ConfigCollection() As ConfigAlarmAckPredefinedCollection
        Get
            Return m_colAcks
        End Get
        Set(ByVal Value As ConfigAlarmAckPredefinedCollection)
            m_colAcks = Value
        End Set
    End Property
#End Region

End Class

End Namespace
