' A dialog that edits one Ethernet connection configuration: protocol, enabled flag, IP address
' and port. The caller assigns Config before showing the form; Load fills the controls from it,
' and changing the protocol swaps Config for a new object of the matching class. OK validates the
' address and checks that no other connection in ConnectionServices.EthernetConnections uses the
' same address and port. It then asks the current user to authenticate, and only after that writes
' the values back and returns OK.
Imports System.Net
Imports DortaTra.Database
Imports DortaTra.DataStructures.Instrumentation.IO
Imports DortaTra.Database.Instrumentation
Imports DortaTra.Database.Instrumentation.IO
Imports DortaTra.WinForms

Namespace Configuration
Public Class FormSetupConnEthernet

    '------------------------------------------------------------------------
    Private Sub FormSetupConnEthernet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without a configuration there is nothing to edit, so the dialog ends at once with Abort.
        If m_cfgConn Is Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If

        chkEnable.Checked = m_cfgConn.Enabled

        cmbProtocol.BeginUpdate()
        cmbProtocol.Items.Clear()

        cmbProtocol.Items.Add(New DortaTra.WinForms.ComboBoxItem(DortaTra.Core.Strings.ProtocolModbus, ConnectionType.ModbusEthernet))
        cmbProtocol.Items.Add(New DortaTra.WinForms.ComboBoxItem(DortaTra.Core.Strings.ProtocolDCON, ConnectionType.DconEthernet))
        cmbProtocol.Items.Add(New DortaTra.WinForms.ComboBoxItem(DortaTra.Core.Strings.ProtocolWebsocket, ConnectionType.Websocket))

        cmbProtocol.EndUpdate()

        ' Setting SelectedIndex here raises cmbProtocol_SelectedIndexChanged, which runs while the
        ' form is loading. Any type other than ModbusEthernet or DconEthernet selects the
        ' Websocket entry.
        If m_cfgConn.ConnectionType = ConnectionType.ModbusEthernet Then
            cmbProtocol.SelectedIndex = 0
        ElseIf m_cfgConn.ConnectionType = ConnectionType.DconEthernet Then
            cmbProtocol.SelectedIndex = 1
        Else
            cmbProtocol.SelectedIndex = 2
        End If

        ' The protocol can only be chosen while the connection is new. After it is saved, its
        ' config class is fixed.
        If m_cfgConn.IsNew = False Then
            cmbProtocol.Enabled = False
        End If

        ' A new connection leaves the address field blank, so OK rejects it until an address is
        ' typed in.
        If m_cfgConn.IsNew = False Then

            'Populate Fields
            txtIPAddress.SetAddressBytes(m_cfgConn.IPAddress.GetAddressBytes())
        End If

        udPort.Maximum = 65535
        udPort.Minimum = 1
        ' The 1 to 65535 range means Convert.ToUInt16 in btnOK_Click cannot overflow.
        udPort.Value = m_cfgConn.Port

    End Sub

    '------------------------------------------------------------------------
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim ipAddr As System.Net.IPAddress = Nothing
        Dim port As UInt16
        Dim list As ConfigConnEthernet


        ' None keeps the dialog open on every early Exit Sub below; only a fully accepted edit
        ' sets OK.
        Me.DialogResult = Windows.Forms.DialogResult.None

        If m_cfgConn IsNot Nothing Then

            Try
                ' A blank field or text that does not parse both leave ipAddr as Nothing and lead
                ' to the same error message.
                If txtIPAddress.Blank = False Then
                    ipAddr = System.Net.IPAddress.Parse(txtIPAddress.Text)
                End If
            Catch
                ipAddr = Nothing
            End Try

            If ipAddr Is Nothing Then

                MessageBox.Show(DortaTra.Core.Strings.ErrorConnectionBadIPAddress, MessageBoxType.Exclamation)
                txtIPAddress.Focus()
                Exit Sub
            End If

            port = Convert.ToUInt16(udPort.Value)

            If ipAddr.Equals(System.Net.IPAddress.Any) OrElse ipAddr.Equals(System.Net.IPAddress.Broadcast) Then

                MessageBox.Show(DortaTra.Core.Strings.ErrorConnectionIPAddressNotAllowed, MessageBoxType.Exclamation)
                txtIPAddress.Focus()
                Exit Sub
            End If

            For Each list In ConnectionServices.EthernetConnections

                If list IsNot Nothing Then

                    If list.IPAddress.Equals(ipAddr) Then

                        If list.Port.Equals(port) Then
                            If list Is m_cfgConn = False Then
                                MessageBox.Show(DortaTra.Core.Strings.ErrorConnectionIPAddressNotUnique, MessageBoxType.Exclamation)
                                txtIPAddress.Focus()
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next

            ' Authentication comes after all validation. If it is declined, the dialog stays open
            ' and the configuration is left unchanged.
            If Security.SecurityWindowServices.AuthenticateCurrentUser() = False Then
                Exit Sub
            End If

            m_cfgConn.Enabled = chkEnable.Checked
            m_cfgConn.IPAddress = ipAddr
            m_cfgConn.Port = port
            Me.DialogResult = Windows.Forms.DialogResult.OK

        End If

    End Sub

    '------------------------------------------------------------------------
    Dim m_cfgConn As ConfigConnEthernet = Nothing
    ''' <summary>
    ''' After a protocol change this returns a different object from the one assigned, so callers
    ''' must read it back after the dialog closes.
    ''' </summary>
    Public Property Config() As ConfigConnEthernet
        Get
            Return m_cfgConn
        End Get

        Set(value As ConfigConnEthernet)
            m_cfgConn = value
        End Set
    End Property

    '------------------------------------------------------------------------
    Private Sub cmbProtocol_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbProtocol.SelectedIndexChanged
        Dim oldCfg As ConfigConnEthernet
        Dim newType As ConnectionType

        oldCfg = m_cfgConn
        newType = DirectCast(CType(cmbProtocol.SelectedItem, ComboBoxItem).Data, ConnectionType)

        If newType <> m_cfgConn.ConnectionType Then

            If newType = ConnectionType.DconEthernet Then
                m_cfgConn = New ConfigConnEthernetDcon()
            ElseIf newType = ConnectionType.Websocket Then
                m_cfgConn = New ConfigConnWebsocket()
            Else
                m_cfgConn = New ConfigConnEthernetModbus()
            End If
        End If

        ' The port shown switches to the new object's own Port value, before the shared fields are
        ' copied across.
        udPort.Value = m_cfgConn.Port

        ' Address, ID, enabled flag and the IsNew/WasModified state carry over from the previous
        ' object, so the edit continues under the new protocol.
        m_cfgConn.IPAddress = oldCfg.IPAddress
        m_cfgConn.ConnectionID = oldCfg.ConnectionID
        m_cfgConn.Enabled = oldCfg.Enabled
        m_cfgConn.IsNew = oldCfg.IsNew
        m_cfgConn.WasModified = oldCfg.WasModified


    End Sub
End Class
End Namespace
