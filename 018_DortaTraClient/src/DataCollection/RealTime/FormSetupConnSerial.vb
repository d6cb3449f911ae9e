Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.IO
Imports DortaTra.Database.Instrumentation
Imports DortaTra.Database.Instrumentation.IO
Imports DortaTra.WinForms
Imports Bribelio.Instrumentation

Namespace DataCollection.RealTime
Public Class FormSetupConnSerial

    Private m_cfgConn As ConfigConnSerial = Nothing

    Private Sub FormSetupConnSerial_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        If m_cfgConn Is Nothing Then
            ' Without a Config assigned before showing, the dialog closes at once with Abort
            ' instead of OK or Cancel.
            DialogResult = DialogResult.Abort
            Exit Sub
        End If

        chkEnable.Checked = m_cfgConn.Enabled

        ' The form can be used to add serial connections, which may be Modbus or DCON devices.
        cmbProtocol.BeginUpdate()
        cmbProtocol.Items.Clear()
        ' Item order matters: index 0 must stay Modbus and index 1 DCON to match the selection
        ' below.
        cmbProtocol.Items.Add(New ComboBoxItem(Strings.ProtocolModbus, ConnectionType.ModbusSerial))
        cmbProtocol.Items.Add(New ComboBoxItem(Strings.ProtocolDCON, ConnectionType.DconSerial))
        cmbProtocol.EndUpdate()
        ' Setting SelectedIndex raises cmbProtocol_SelectedIndexChanged, which may swap m_cfgConn
        ' for another instance.
        If m_cfgConn.ConnectionType = ConnectionType.ModbusSerial Then
            cmbProtocol.SelectedIndex = 0
        Else
            cmbProtocol.SelectedIndex = 1
        End If
        ' The protocol of an existing connection is fixed; only new connections can switch it.
        If m_cfgConn.IsNew = False Then cmbProtocol.Enabled = False

        ' Populate the combobox of available COM ports on this device.
        ' NOTE:  If we are editing an existing device, we need to include the configured port in the list
        ' even if it isn't physically available at the time of editing.  It is possible that the serial
        ' converter is unplugged at the time. 
        Dim comNumAvailable As New Bribelio.Core.Collections.SortedSet(Of Integer)
        ' The sorted set lists ports in ascending number and collapses duplicate names onto one
        ' entry.
        For Each s As String In ComPortServices.FetchAllPortNames
            Dim comNum As Integer = ComPortServices.GetPortNumberFrom(s)
            comNumAvailable.Add(comNum)
        Next
        If (m_cfgConn.IsNew = False) Then
            ' Add the current selection if it isn't already present
            If comNumAvailable.Contains(m_cfgConn.ComPort) = False Then comNumAvailable.Add(m_cfgConn.ComPort)
        End If

        cmbComPort.BeginUpdate()
        cmbComPort.Items.Clear()
        For Each num As Integer In comNumAvailable
            Dim s As String
            Dim include As Boolean = False

            ' Include it in the list if ....
            If (m_cfgConn.IsNew = False AndAlso m_cfgConn.ComPort = num) Then
                ' This is the configured COM port
                include = True
            ElseIf ConnectionServices.SerialConnections.GetByComPort(num) Is Nothing Then
                ' This COM port has no configured converter yet
                include = True
            End If

            If include Then
                ' A port number whose name cannot be built is left out of the list.
                Try
                    s = ComPortServices.GetPortNameFrom(num)
                    cmbComPort.Items.Add(New ComboBoxItem(s, num))
                Catch ex As Exception
                End Try
            End If
        Next

        If cmbComPort.Items.Count > 0 Then
            Dim i As Integer = ComboBoxItem.FindItem(m_cfgConn.ComPort, cmbComPort)
            ' If the configured port is not listed, such as a new connection, the first free port
            ' is selected.
            If i < 0 Then i = 0
            cmbComPort.SelectedIndex = i
        End If
        cmbComPort.EndUpdate()
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' None keeps the dialog open when validation or authentication fails.
        DialogResult = Windows.Forms.DialogResult.None

        If cmbComPort.SelectedItem Is Nothing Then
            MessageBox.Show(Strings.ErrorConnectionMustSelectComPort, MessageBoxType.Error)
            cmbComPort.Focus()
            Exit Sub
        End If

        Dim comNum As Integer = DirectCast(DirectCast(cmbComPort.SelectedItem, ComboBoxItem).Data, Integer)
        If SecurityWindowServices.AuthenticateCurrentUser = False Then
            Exit Sub  ' If authentication is requested but not successful, exit.
        End If

        m_cfgConn.Enabled = chkEnable.Checked
        m_cfgConn.ComPort = comNum

        ' Line settings are always 19200 baud, 8 data bits, 1 stop bit, no parity, overwriting any
        ' stored values.
        m_cfgConn.BaudRate = BaudRates.B19200
        m_cfgConn.DataBits = 8
        m_cfgConn.StopBits = 1
        m_cfgConn.Parity = Parities.None

        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Property Config As ConfigConnSerial
        Get
            Return m_cfgConn
        End Get
        Set(value As ConfigConnSerial)
            m_cfgConn = value
        End Set
    End Property

    Private Sub cmbProtocol_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbProtocol.SelectedIndexChanged
        ' The old instance is kept so shared fields survive a type switch; with an unchanged type
        ' they are copied onto themselves.
        Dim cfgOld As ConfigConnSerial = m_cfgConn
        Dim newType As ConnectionType = DirectCast(DirectCast(cmbProtocol.SelectedItem, ComboBoxItem).Data, ConnectionType)

        If newType <> m_cfgConn.ConnectionType Then
            ' Desired configuration type different than current type
            If newType = ConnectionType.DconSerial Then
                m_cfgConn = New ConfigConnSerialDcon
            Else  ' ConnectionType.ModbusSerial
                m_cfgConn = New ConfigConnSerialModbus
            End If
        End If

        ' Copy all the mutual values from the old config
        m_cfgConn.ConnectionID = cfgOld.ConnectionID
        m_cfgConn.Enabled = cfgOld.Enabled
        m_cfgConn.IsNew = cfgOld.IsNew
        m_cfgConn.WasModified = cfgOld.WasModified
    End Sub

End Class
End Namespace
