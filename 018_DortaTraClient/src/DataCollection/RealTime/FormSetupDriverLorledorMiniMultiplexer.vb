Imports DortaTra.Client.Statuses
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Statuses
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Statuses
Imports DortaTra.WinForms

Namespace DataCollection.RealTime
Public Class FormSetupDriverLorledorMiniMultiplexer
    Implements IFormSetupDriver

    Private m_cfgDriver As ConfigDriver = Nothing
    Private m_cfgContact As ConfigInstrumentContact = Nothing

#Region " Event Handlers "

    ''' <summary>
    ''' Runs before the dialog is shown. With no driver or no parameters the dialog reports Abort
    ''' and leaves every field at its designer default.
    ''' </summary>
    Private Sub FormSetupDriverLorledorMiniMultiplexer_Load(ByVal sender As Object, _
                                                       ByVal e As System.EventArgs) _
                                               Handles MyBase.Load

        If m_cfgDriver Is Nothing OrElse _
           m_cfgDriver.Parameters Is Nothing Then
            DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If

        Dim sParamValue As String
        Dim iParamValue As Integer


        sParamValue = m_cfgDriver.Parameters.Param("sample_time")
        ' A missing or unparsable "sample_time" falls back to 60 seconds.
        If sParamValue.Length <= 0 Then
            sParamValue = "60"
        End If
        Try
            iParamValue = Integer.Parse(sParamValue)
        Catch ex As Exception
            iParamValue = 60
        End Try
        ' The picker shows only a time of day, so the interval in seconds is added to midnight of
        ' an arbitrary date. For example, 90 is shown as 00:01:30.
        dtpSampleTime.Value = New DateTime(2000, 1, 1).Add(New TimeSpan(0, 0, iParamValue))


        ' Init the channels
        For iChannel As Integer = 1 To 4
            InitChannelField(iChannel)
        Next

        ' initialize the underlying data for the relay fields
        For iRelay As Integer = 1 To 4
            ' Relay keys are two-digit, one-based, for example "relay_01_status". The raw status
            ' key is held in the textbox Tag, and the Text shows only its name.
            sParamValue = String.Format("relay_{0:00}_status", iRelay)
            sParamValue = m_cfgDriver.Parameters.Param(sParamValue)
            GetRelayTextBox(iRelay).Tag = sParamValue
            UpdateRelayField(iRelay)
        Next iRelay

    End Sub


    Private Sub btnChannel1Setup_Click(ByVal sender As Object, _
                                       ByVal e As System.EventArgs) _
                               Handles btnChannel1Setup.Click

        SetupChannel(1)

    End Sub


    Private Sub btnChannel2Setup_Click(ByVal sender As Object, _
                                       ByVal e As System.EventArgs) _
                               Handles btnChannel2Setup.Click

        SetupChannel(2)

    End Sub


    Private Sub btnChannel3Setup_Click(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) _
                               Handles btnChannel3Setup.Click

        SetupChannel(3)

    End Sub


    Private Sub btnChannel4Setup_Click(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) _
                               Handles btnChannel4.Click

        SetupChannel(4)

    End Sub


    Private Sub btnRelay1Setup_Click(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) _
                             Handles btnRelay1Setup.Click

        SetupRelay(1)

    End Sub


    Private Sub btnRelay2Setup_Click(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) _
                             Handles btnRelay2Setup.Click

        SetupRelay(2)

    End Sub


    Private Sub btnRelay3Setup_Click(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) _
                             Handles btnRelay3Setup.Click

        SetupRelay(3)

    End Sub


    Private Sub btnRelay4Setup_Click(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) _
                             Handles btnRelay4Setup.Click
        SetupRelay(4)

    End Sub


    Private Sub btnRelay1Clear_Click(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) _
                             Handles btnRelay1Clear.Click

        DisableRelay(1)

    End Sub


    Private Sub btnRelay2Clear_Click(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) _
                             Handles btnRelay2Clear.Click

        DisableRelay(2)

    End Sub


    Private Sub btnRelay3Clear_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) _
                             Handles btnRelay3Clear.Click

        DisableRelay(3)

    End Sub


    Private Sub btnRelay4Clear_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) _
                             Handles btnRelay4Clear.Click

        DisableRelay(4)

    End Sub


    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' None keeps the dialog open when validation fails (btnOK carries no DialogResult: Mono
        ' would close on it). It becomes OK only after every value is saved.
        DialogResult = Windows.Forms.DialogResult.None

        If m_cfgDriver IsNot Nothing AndAlso m_cfgDriver.Parameters IsNot Nothing Then


            ' Moving focus off the picker commits any edit still in progress before Value is read.
            btnOK.Focus()

            Dim txtControl As TextBox
            Dim sMsg As String
            ' Converts the picked time of day to seconds. For example, 01:30:00 gives 1800*3 =
            ' 5400.
            Dim iSum As Integer = dtpSampleTime.Value.Second
            iSum += dtpSampleTime.Value.Minute * 60
            iSum += dtpSampleTime.Value.Hour * 3600

            ' Accepts from 30 seconds up to 86399, which is 23:59:59, the largest time of day the
            ' picker can hold.
            If iSum < 30 OrElse iSum > 86399 Then
                sMsg = DortaTra.Core.Strings.ErrorRTDriverBadSampleTime
                sMsg = String.Format(sMsg, New TimeSpan(0, 0, 30).ToString, New TimeSpan(0, 0, 86399).ToString)
                DortaTra.WinForms.MessageBox.Show(sMsg, MessageBoxType.Warning)
                dtpSampleTime.Focus()
                Exit Sub
            Else
                m_cfgDriver.Parameters.Param("sample_time") = iSum.ToString
            End If


            ' Update analogs and save relay params
            For iIndex As Integer = 1 To 4
                txtControl = GetChannelTextBox(iIndex)
                If txtControl IsNot Nothing AndAlso txtControl.Tag IsNot Nothing Then
                    ' Each Tag holds a copy stripped down to that channel's keys, so merging all
                    ' four copies cannot overwrite another channel's values.
                    CopyChannelParams(CType(txtControl.Tag, ConfigDriver).Parameters)
                End If

                txtControl = GetRelayTextBox(iIndex)
                If txtControl IsNot Nothing Then
                    sMsg = String.Format("relay_{0:00}_status", iIndex)
                    ' An empty Tag is saved as an empty value, which leaves the relay unassigned.
                    m_cfgDriver.Parameters.Param(sMsg) = txtControl.Tag.ToString
                End If
            Next iIndex

            DialogResult = Windows.Forms.DialogResult.OK

        End If

    End Sub

#End Region


#Region " Instrumentation Properties "

    ''' <summary>
    ''' Gets/Sets the Instrument Driver Configuration parameters
    ''' </summary>
    ''' <value>A <see cref="ConfigDriver" /> object containing parameters</value>
    ''' <returns>A Config object</returns>
    Public Property Config() As ConfigDriver Implements IFormSetupDriver.Config
        Get
            Return m_cfgDriver
        End Get
        Set(ByVal value As ConfigDriver)
            m_cfgDriver = value
        End Set
    End Property


    ''' <summary>
    ''' Gets/Sets the instrument contact parameters
    ''' </summary>
    ''' <value>A <see cref="ConfigInstrumentContact" /> object containing parameters</value>
    ''' <returns>A ConfigContact object</returns>
    Public Property InstrumentContact() As ConfigInstrumentContact Implements IFormSetupDriver.InstrumentContact
        Get
            Return m_cfgContact
        End Get
        Set(ByVal value As ConfigInstrumentContact)
            m_cfgContact = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets a reference to the underlying driver setup Form
    ''' </summary>
    ''' <returns>A Form object</returns>
    Public ReadOnly Property Form() As Form Implements IFormSetupDriver.Form
        Get
            Return Me
        End Get
    End Property

#End Region

#Region " Private Methods "


   ''' <summary>
   ''' Gets the textbox control that displays the sensor for a specific channel
   ''' based on the channel number (1-4)
   ''' </summary>
   ''' <param name="iChannel">A <see cref="Integer"/> value representing the channel number</param>
   ''' <returns>A <see cref="TextBox"/> object</returns>
    Private Function GetChannelTextBox(ByVal iChannel As Integer) As TextBox

        ' Returns Nothing for numbers outside 1 to 4, and callers check for it.
        Select Case iChannel
            Case 1 : Return txtChannel1
            Case 2 : Return txtChannel2
            Case 3 : Return txtChannel3
            Case 4 : Return txtChannel4
            Case Else : Return Nothing
        End Select

    End Function


    ''' <summary>
    ''' Gets the textbox control that displays the status state for a specific relay based
    ''' on the relay number (1-4)
    ''' </summary>
    ''' <param name="iRelay">A <see cref="Integer"/> value representing the relay number</param>
    ''' <returns>A <see cref="TextBox"/> object</returns>
    Private Function GetRelayTextBox(ByVal iRelay As Integer) As TextBox

        Select Case iRelay
            Case 1 : Return txtRelay1
            Case 2 : Return txtRelay2
            Case 3 : Return txtRelay3
            Case 4 : Return txtRelay4
            Case Else : Return Nothing
        End Select

    End Function


    ''' <summary>
    ''' Gets the conrol to delete a specific relay based
    ''' on the relay number (1-4)
    ''' </summary>
    ''' <param name="iRelay">A <see cref="Integer"/> value representing the relay number</param>
    ''' <returns>A <see cref="Button"/> object</returns>
    Private Function GetRelayClearButton(ByVal iRelay As Integer) As Button

        Select Case iRelay
            Case 1 : Return btnRelay1Clear
            Case 2 : Return btnRelay2Clear
            Case 3 : Return btnRelay3Clear
            Case 4 : Return btnRelay4Clear
            Case Else : Return Nothing
        End Select

    End Function


    ''' <summary>
    ''' Initializes all the fields within a channel section of the form
    ''' </summary>
    ''' <param name="iChannel">A <see cref="Integer"/> value representing the channel number</param>
    Private Sub InitChannelField(ByVal iChannel As Integer)

        ' Unrelated keys are collected first and removed afterwards, because the parameter
        ' collection cannot be changed while it is being enumerated.
        Dim stackDelete As New Stack

        If m_cfgDriver IsNot Nothing AndAlso stackDelete IsNot Nothing AndAlso m_cfgDriver.Parameters IsNot Nothing Then

            Dim sPrefix As String
            Dim txtChannel As Windows.Forms.TextBox = GetChannelTextBox(iChannel)
            If txtChannel IsNot Nothing Then
                ' Works on a clone, so the channel dialog edits a private copy and not the driver
                ' itself.
                Dim cfgDriver As ConfigDriver = CType(m_cfgDriver.Clone, ConfigDriver)

                If cfgDriver IsNot Nothing AndAlso cfgDriver.Parameters IsNot Nothing Then

                    sPrefix = String.Format("analog_{0:00}", iChannel)

                    ' Find all the parameters in this driver instance that have no relation to our channel
                    For Each cfgdrvParam As ConfigDriverParam In cfgDriver.Parameters
                        ' IndexOf matches the prefix anywhere in the key, not only at its start.
                        ' Every key that does not contain "analog_0N" is dropped.
                        If cfgdrvParam IsNot Nothing AndAlso cfgdrvParam.Key.IndexOf(sPrefix) < 0 Then
                            stackDelete.Push(cfgdrvParam.Key)
                        End If
                    Next

                    ' Get ride of those parameters that have no bearing on our current selection.
                    For Each sKey As String In stackDelete
                        cfgDriver.Parameters.Remove(sKey)
                    Next

                    ' Resets RemovedParameters after the stripping, so the copy starts with no
                    ' pending removals.
                    cfgDriver.RemovedParameters.Clear()

                    ' The Tag now owns this per-channel copy. SetupChannel edits it and btnOK
                    ' merges it back.
                    txtChannel.Tag = cfgDriver
                    UpdateChannelField(iChannel)
                End If

            End If

        End If
    End Sub


    ''' <summary>
    ''' Displays a dialog box to setup a specific channel as a User Defined Analog sensor
    ''' based on the channel number (1-4)
    ''' </summary>
    ''' <param name="iChannel">A <see cref="Integer"/> value representing the channel number</param>
    Private Sub SetupChannel(ByVal iChannel As Integer)

        Dim txtChannel As TextBox
        Dim formChannel As FormSetupDriverLorledorMiniMultiplexerChannel

        txtChannel = GetChannelTextBox(iChannel)

        ' Does nothing when InitChannelField did not put a ConfigDriver copy in the Tag.
        If txtChannel IsNot Nothing AndAlso txtChannel.Tag IsNot Nothing AndAlso TypeOf txtChannel.Tag Is ConfigDriver Then

            Dim cfgDriver As ConfigDriver = CType(txtChannel.Tag, ConfigDriver)

            formChannel = New FormSetupDriverLorledorMiniMultiplexerChannel
            If formChannel IsNot Nothing Then

                ' The channel dialog gets the Tag copy itself, so its changes are kept even though
                ' only the display is refreshed here.
                formChannel.Config = cfgDriver
                formChannel.Channel = iChannel
                If formChannel.ShowDialog = Windows.Forms.DialogResult.OK Then
                    UpdateChannelField(iChannel)
                End If
                formChannel.Dispose()

            End If

        End If

    End Sub


    ''' <summary>
    ''' Displays a dialog box to setup a specific relay as a Status State Dependant relay
    ''' based on the channel number (1-4)
    ''' </summary>
    ''' <param name="iRelay">A <see cref="Integer"/> value representing the relay number</param>
    Private Sub SetupRelay(ByVal iRelay As Integer)

        Dim key As StatusKey = Nothing

        Dim txtRelay As TextBox = GetRelayTextBox(iRelay)

        If txtRelay IsNot Nothing Then

            If txtRelay.Tag IsNot Nothing Then
                ' If the stored key cannot be parsed, key stays Nothing and the selector opens
                ' with no preselection.
                StatusKey.TryParse(CType(txtRelay.Tag, String), key)
            End If

            Using formDevice As New FormSelectStateStatus
            formDevice.SelectedStatusKey = key

            If formDevice.ShowDialog() = Windows.Forms.DialogResult.OK Then

                key = formDevice.SelectedStatusKey
                If key IsNot Nothing Then
                    ' If the selector returns no key, the Tag becomes empty, which is the same as
                    ' clearing the relay.
                    txtRelay.Tag = key.ToString
                Else
                    txtRelay.Tag = String.Empty
                End If

                UpdateRelayField(iRelay)
            End If
            End Using

        End If

    End Sub


    ''' <summary>
    ''' Disables a specific relay
    ''' based on the relay number (1-4)
    ''' </summary>
    ''' <param name="iRelay">A <see cref="Integer"/> value representing the relay number</param>
    Private Sub DisableRelay(ByVal iRelay As Integer)

        Dim txtRelay As TextBox = GetRelayTextBox(iRelay)

        If txtRelay IsNot Nothing Then
            txtRelay.Tag = String.Empty
            ' Focus moves to the textbox because UpdateRelayField hides the clear button that was
            ' just clicked.
            txtRelay.Focus()
            UpdateRelayField(iRelay)
        End If

    End Sub


    ''' <summary>
    ''' Update the textbox control that displays the type of sensor for a specific channel
    ''' based on the channel number (1-4). This routine also sets the text of the control
    ''' </summary>
    ''' <param name="iChannel">A <see cref="Integer"/> value representing the channel number</param>
    Private Sub UpdateChannelField(ByVal iChannel As Integer)

        Dim txtChannel As TextBox = GetChannelTextBox(iChannel)
        If txtChannel IsNot Nothing AndAlso txtChannel.Tag IsNot Nothing AndAlso TypeOf txtChannel.Tag Is ConfigDriver Then

            Dim cfgDriver As ConfigDriver = CType(txtChannel.Tag, ConfigDriver)

            Dim sParamName As String = String.Format("analog_{0:00}_device", iChannel)
            Dim sParamValue As String = cfgDriver.Parameters.Param(sParamName)

            Dim analogInfo As Global.Instrumentation.Devices.AnalogSensorInfo = Global.Instrumentation.Devices.AnalogSensors.GetByType(sParamValue)
            Dim sDeviceName As String

            ' A known sensor type shows its own name. The literal "-Custom-" shows the custom
            ' label, and anything else, including an empty value, shows the "none" label.
            If analogInfo IsNot Nothing Then
                sDeviceName = analogInfo.ToString
            ElseIf sParamValue.Equals("-Custom-") Then
                sDeviceName = Global.Instrumentation.Drivers.Lorledor.DriverRtLorledorMiniMultiplexer.ParamAnalogDeviceNameCustom
            Else
                sDeviceName = Global.Instrumentation.Drivers.Lorledor.DriverRtLorledorMiniMultiplexer.ParamAnalogDeviceNameNone
            End If
            txtChannel.Text = sDeviceName

        End If

    End Sub


    ''' <summary>
    ''' Display the Status Bit name in the textbox control for a specific relay
    ''' based on the Status Bit key assigned to the Relay
    ''' </summary>
    ''' <param name="iRelay">A <see cref="Integer"/> value representing the relay number</param>
    Private Sub UpdateRelayField(ByVal iRelay As Integer)

        Dim txtRelay As TextBox = GetRelayTextBox(iRelay)
        Dim btnRelay As Button = GetRelayClearButton(iRelay)
        If txtRelay IsNot Nothing Then

            Dim state As CurrentStateStatus = Nothing
            If txtRelay.Tag IsNot Nothing Then
                Dim key As StatusKey = Nothing
                StatusKey.TryParse(CType(txtRelay.Tag, String), key)
                ' An unparsable or unknown key leaves state as Nothing.
                state = StatusServices.AllStateStatuses(key)
            End If

            If state IsNot Nothing Then
                txtRelay.Text = state.Name
            Else
                ' An unassigned relay reuses the same "none" label as an empty analog channel.
                txtRelay.Text = Global.Instrumentation.Drivers.Lorledor.DriverRtLorledorMiniMultiplexer.ParamAnalogDeviceNameNone
            End If

            ' The clear button is shown only while the relay is linked to a known state.
            btnRelay.Visible = (state IsNot Nothing)
        End If

    End Sub


    ''' <summary>
    ''' Copy the parameters from another driver into the current driver's parameters.
    ''' </summary>
    ''' <param name="colParams">A <see cref="ConfigDriverParamCollection"/> object containing parameters</param>
    Private Sub CopyChannelParams(ByVal colParams As ConfigDriverParamCollection)

        Dim cfgDriverParam As ConfigDriverParam       ' New created copy of source driver's param

        If m_cfgDriver IsNot Nothing AndAlso colParams IsNot Nothing AndAlso m_cfgDriver.Parameters IsNot Nothing Then

            For Each paramSrc As ConfigDriverParam In colParams

                If paramSrc IsNot Nothing Then
                    ' Keys the driver already has are overwritten in place. Only keys it lacks are
                    ' added.
                    If m_cfgDriver.Parameters.Contains(paramSrc.Key) Then
                        m_cfgDriver.Parameters.Param(paramSrc.Key) = paramSrc.Value
                    Else
                        ' Clone this parameter to the destination driver. Make sure it
                        ' has a new unique Id
                        cfgDriverParam = CType(paramSrc.Clone(), ConfigDriverParam)
                        If cfgDriverParam IsNot Nothing Then
                            ' Marks the added copy as new, so it is stored as a parameter of this
                            ' driver and not as the source copy's entry.
                            cfgDriverParam.IsNew = True
                            m_cfgDriver.Parameters.Add(cfgDriverParam)
                        End If
                    End If
                End If

            Next paramSrc

        End If

    End Sub


#End Region

End Class
End Namespace
