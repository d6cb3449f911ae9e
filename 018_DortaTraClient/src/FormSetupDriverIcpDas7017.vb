' A dialog that edits a driver configuration with a sample time and eight analog channels. On load
' it shows sample_time in a time picker and gives each channel text box, through its Tag, a clone
' of the driver config cut down to that channel's "analog_NN" keys, then shows a summary of that
' channel. The setup and clear buttons change only these clones. The caller's config is written
' only by OK, which checks the sample time, stores it and merges each clone back. Config must be
' set before the form loads, or Load ends it with Abort.
Imports DortaTra.Client.DataCollection.RealTime
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.Drivers

''' <summary>
''' Use this form to configure an ICP Das 7017 instrument
''' </summary>
Public Class FormSetupDriverIcpDas7017

    Implements IFormSetupDriver

    ''' <summary>
    ''' The caller's driver config. Load reads it and only btnOK_Click writes to it, through
    ''' sample_time and CopyChannelParams.
    ''' </summary>
    Private m_cfgDriver As ConfigDriver = Nothing
    Private m_cfgContact As ConfigInstrumentContact = Nothing

    Public Property Config() As ConfigDriver Implements IFormSetupDriver.Config
        Get
            Return m_cfgDriver
        End Get
        Set(value As ConfigDriver)
            m_cfgDriver = value
        End Set
    End Property

    Public Property InstrumentContact() As ConfigInstrumentContact Implements IFormSetupDriver.InstrumentContact
        Get
            Return m_cfgContact
        End Get
        Set(value As ConfigInstrumentContact)
            m_cfgContact = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the instance itself, so code holding only the interface can show this dialog.
    ''' </summary>
    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormSetupDriver.Form
        Get
            Return Me
        End Get
    End Property

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Event Handlers"

    ''' <summary>
    ''' Each setup button passes its fixed channel number, 1 to 8, to SetupChannel.
    ''' </summary>
    Private Sub btnChannel1Setup_Click(sender As System.Object, e As System.EventArgs) Handles btnChannel1Setup.Click
        SetupChannel(1)
    End Sub

    Private Sub btnChannel2Setup_Click(sender As System.Object, e As System.EventArgs) Handles btnChannel2Setup.Click
        SetupChannel(2)
    End Sub

    Private Sub btnChannel3Setup_Click(sender As System.Object, e As System.EventArgs) Handles btnChannel3Setup.Click
        SetupChannel(3)
    End Sub

    Private Sub btnChannel4Setup_Click(sender As System.Object, e As System.EventArgs) Handles btnChannel4Setup.Click
        SetupChannel(4)
    End Sub

    Private Sub btnChannel5Setup_Click(sender As System.Object, e As System.EventArgs) Handles btnChannel5Setup.Click
        SetupChannel(5)
    End Sub

    Private Sub btnChannel6Setup_Click(sender As System.Object, e As System.EventArgs) Handles btnChannel6Setup.Click
        SetupChannel(6)
    End Sub

    Private Sub btnChannel7Setup_Click(sender As System.Object, e As System.EventArgs) Handles btnChannel7Setup.Click
        SetupChannel(7)
    End Sub

    Private Sub btnChannel8Setup_Click(sender As System.Object, e As System.EventArgs) Handles btnChannel8Setup.Click
        SetupChannel(8)
    End Sub

    ''' <summary>
    ''' Each clear button removes its channel's analog keys from that channel's clone only. The
    ''' caller's config loses them at OK, when CopyChannelParams finds them missing from the clone.
    ''' </summary>
    Private Sub btnClearChannel1_Click(sender As System.Object, e As System.EventArgs) Handles btnClearChannel1.Click
        DeleteAnalogChannelProperties(1)
    End Sub

    Private Sub btnClearChannel2_Click(sender As System.Object, e As System.EventArgs) Handles btnClearChannel2.Click
        DeleteAnalogChannelProperties(2)
    End Sub

    Private Sub btnClearChannel3_Click(sender As System.Object, e As System.EventArgs) Handles btnClearChannel3.Click
        DeleteAnalogChannelProperties(3)
    End Sub

    Private Sub btnClearChannel4_Click(sender As System.Object, e As System.EventArgs) Handles btnClearChannel4.Click
        DeleteAnalogChannelProperties(4)
    End Sub

    Private Sub btnClearChannel5_Click(sender As System.Object, e As System.EventArgs) Handles btnClearChannel5.Click
        DeleteAnalogChannelProperties(5)
    End Sub

    Private Sub btnClearChannel6_Click(sender As System.Object, e As System.EventArgs) Handles btnClearChannel6.Click
        DeleteAnalogChannelProperties(6)
    End Sub

    Private Sub btnClearChannel7_Click(sender As System.Object, e As System.EventArgs) Handles btnClearChannel7.Click
        DeleteAnalogChannelProperties(7)
    End Sub

    Private Sub btnClearChannel8_Click(sender As System.Object, e As System.EventArgs) Handles btnClearChannel8.Click
        DeleteAnalogChannelProperties(8)
    End Sub

    ''' <summary>
    ''' The dialog closes with OK only after the sample time passes its check and every channel has
    ''' been merged.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click

        Dim iSampleTime As Integer
        Dim txtChannel As TextBox

        ' None keeps the dialog open on any early return below (btnOK carries no DialogResult:
        ' Mono would close on it).
        DialogResult = DialogResult.None

        ' With no config there is nothing to write, so the dialog stays open and nothing changes.
        If m_cfgDriver Is Nothing OrElse m_cfgDriver.Parameters Is Nothing Then
            Return
        End If

        btnOK.Focus()

        ' Only the time of day is used. For example, 00:01:30 gives 30 + 1*60 + 0*3600 = 90
        ' seconds.
        iSampleTime = dtpSampleTime.Value.Second
        iSampleTime += (dtpSampleTime.Value.Minute * 60)
        iSampleTime += (dtpSampleTime.Value.Hour * 3600)

        ' The range is 10 to 86399 seconds, and 86399 is the last second a time of day can show.
        ' The message states both bounds as TimeSpan text, 00:00:10 and 23:59:59.
        If (iSampleTime < 10) OrElse (iSampleTime > 86399) Then
            DortaTra.WinForms.MessageBox.Show(String.Format(Strings.ErrorRTDriverBadSampleTime, New TimeSpan(0, 0, 10).ToString, New TimeSpan(0, 0, 86399).ToString), DortaTra.WinForms.MessageBoxType.Error)
            dtpSampleTime.Focus()
            Return
        End If

        m_cfgDriver.Parameters.Param("sample_time") = iSampleTime.ToString

        ' A channel whose text box has no Tag (InitChannelField returned early) is skipped, so its
        ' keys in the driver stay as they were.
        For iChannel = 1 To 8

            txtChannel = GetChannelTextBox(iChannel)
            If txtChannel IsNot Nothing AndAlso txtChannel.Tag IsNot Nothing Then
                CopyChannelParams(DirectCast(txtChannel.Tag, ConfigDriver).Parameters, iChannel)
            End If

        Next

        DialogResult = DialogResult.OK

    End Sub

#End Region

    ''' <summary>
    ''' Opens the channel dialog on this channel's clone and refreshes the summary only when that
    ''' dialog returns OK. The dialog is disposed by hand because a form shown with ShowDialog is
    ''' not disposed when it closes.
    ''' </summary>
    Private Sub SetupChannel(ByVal iChannel As Integer)

        Dim txtChannel As TextBox
        Dim cfgChannel As ConfigDriver
        Dim frmChannel As FormSetupDriverIcpDas7017Channel

        txtChannel = GetChannelTextBox(iChannel)
        ' A missing or foreign Tag means InitChannelField did not set a clone, so there is nothing
        ' to edit.
        If txtChannel Is Nothing OrElse txtChannel.Tag Is Nothing Then Return
        If Not TypeOf txtChannel.Tag Is DortaTra.DataStructures.Instrumentation.Drivers.ConfigDriver Then Return

        cfgChannel = DirectCast(txtChannel.Tag, ConfigDriver)
        frmChannel = New FormSetupDriverIcpDas7017Channel

        If frmChannel IsNot Nothing Then
            frmChannel.Config = cfgChannel
            frmChannel.Channel = iChannel
            If frmChannel.ShowDialog = DialogResult.OK Then
                UpdateChannelField(iChannel)
            End If
            frmChannel.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Maps channel numbers 1 to 8 to their text boxes. Any other number gives Nothing, and every
    ''' caller returns on that.
    ''' </summary>
    Private Function GetChannelTextBox(ByVal iChannel As Integer) As TextBox
        Select Case iChannel
            Case 1
                Return txtChannel1
            Case 2
                Return txtChannel2
            Case 3
                Return txtChannel3
            Case 4
                Return txtChannel4
            Case 5
                Return txtChannel5
            Case 6
                Return txtChannel6
            Case 7
                Return txtChannel7
            Case 8
                Return txtChannel8
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the channel's read-only summary from its clone. Keys are zero-padded, so channel 3
    ''' reads "analog_03_device", "analog_03_data_type" and so on.
    ''' </summary>
    Private Sub UpdateChannelField(ByVal iChannel As Integer)

        Dim txtChannel As TextBox
        Dim cfgChannel As ConfigDriver
        Dim sDeviceTypeName, sParam, sDataType, sDataMin, sDataMax As String

        txtChannel = GetChannelTextBox(iChannel)
        If txtChannel Is Nothing OrElse txtChannel.Tag Is Nothing Then Return
        If Not TypeOf txtChannel.Tag Is ConfigDriver Then Return

        cfgChannel = DirectCast(txtChannel.Tag, ConfigDriver)

        'format analog channel name
        sDeviceTypeName = String.Format("analog_{0:00}_device", iChannel)
        ' The variable first holds the key name and then that key's value.
        sDeviceTypeName = cfgChannel.Parameters.Param(sDeviceTypeName)

        sParam = String.Format("analog_{0:00}_data_type", iChannel)
        sDataType = cfgChannel.Parameters.Param(sParam)

        sParam = String.Format("analog_{0:00}_data_min", iChannel)
        ' Min and max are parsed as numbers and shown with three decimals, so "2.5" becomes
        ' "2.500".
        sDataMin = ExpressConvert.StringToFloat(cfgChannel.Parameters.Param(sParam), True).ToString("0.000")
        sParam = String.Format("analog_{0:00}_data_max", iChannel)
        sDataMax = ExpressConvert.StringToFloat(cfgChannel.Parameters.Param(sParam), True).ToString("0.000")

        ' An empty device value shows the "none" text whatever the other keys hold, so a cleared
        ' channel reads as none. Otherwise the result looks like "type Min(4)=0.000
        ' Max(20)=100.000".
        If sDeviceTypeName = String.Empty Then
            txtChannel.Text = Strings.DriverAnalogDeviceTypeNone
        Else
            txtChannel.Text = sDataType & " Min(4)=" & sDataMin & " Max(20)=" & sDataMax
        End If

    End Sub

    ''' <summary>
    ''' Removes the same seven keys that CopyChannelParams checks at OK. The two lists must stay in
    ''' step, or a key cleared here would survive in the caller's config.
    ''' </summary>
    Private Sub DeleteAnalogChannelProperties(ByVal iChannel As Integer)

        Dim txtChannel As TextBox
        Dim cfgChannel As ConfigDriver

        txtChannel = GetChannelTextBox(iChannel)
        If txtChannel Is Nothing OrElse txtChannel.Tag Is Nothing Then Return
        If Not TypeOf txtChannel.Tag Is ConfigDriver Then Return

        cfgChannel = DirectCast(txtChannel.Tag, ConfigDriver)
        cfgChannel.Parameters.Remove(String.Format("analog_{0:00}_device", iChannel))
        cfgChannel.Parameters.Remove(String.Format("analog_{0:00}_data_type", iChannel))
        cfgChannel.Parameters.Remove(String.Format("analog_{0:00}_data_min", iChannel))
        cfgChannel.Parameters.Remove(String.Format("analog_{0:00}_data_max", iChannel))
        cfgChannel.Parameters.Remove(String.Format("analog_{0:00}_data_units", iChannel))
        cfgChannel.Parameters.Remove(String.Format("analog_{0:00}_record_at_instrument_location", iChannel))
        cfgChannel.Parameters.Remove(String.Format("analog_{0:00}_location", iChannel))
        UpdateChannelField(iChannel)

    End Sub

    ''' <summary>
    ''' Gives the channel text box a private copy of the driver config that holds only this
    ''' channel's keys, so edits can be dropped by cancelling the form.
    ''' </summary>
    Private Sub InitChannelField(ByVal iChannel As Integer)

        Dim sKeysToRemove As New Stack
        Dim txtControl As TextBox
        Dim cfgClone As ConfigDriver
        Dim cfgParam As ConfigDriverParam
        Dim sAnalogKey As String

        If m_cfgDriver Is Nothing OrElse sKeysToRemove Is Nothing OrElse m_cfgDriver.Parameters Is Nothing Then Return

        txtControl = GetChannelTextBox(iChannel)
        If txtControl Is Nothing Then Return

        cfgClone = DirectCast(m_cfgDriver.Clone, ConfigDriver)
        If cfgClone Is Nothing OrElse cfgClone.Parameters Is Nothing Then Return

        sAnalogKey = String.Format("analog_{0:00}", iChannel)

        ' Keys are collected first and removed in a second pass, so the collection is not changed
        ' while For Each walks over it.
        For Each cfgParam In cfgClone.Parameters
            If cfgParam IsNot Nothing Then
                ' Keeps any key that contains the channel prefix anywhere. Every other key,
                ' including sample_time, is dropped from the clone.
                If cfgParam.Key.IndexOf(sAnalogKey) < 0 Then
                    sKeysToRemove.Push(cfgParam.Key)
                End If
            End If
        Next

        For Each sAnalogKey In sKeysToRemove
            cfgClone.Parameters.Remove(sAnalogKey)
        Next

        cfgClone.RemovedParameters.Clear()

        ' From here on, every setup, clear and OK step for this channel works on this object.
        txtControl.Tag = cfgClone

        UpdateChannelField(iChannel)

    End Sub

    Private Sub FormSetupDriverIcpDas7017_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        Dim sSampleTime As String
        Dim iSampleTime As Integer

        If (m_cfgDriver Is Nothing) OrElse (m_cfgDriver.Parameters Is Nothing) Then
            ' Setting Abort closes a modal dialog with that result, and no channel fields are set
            ' up.
            DialogResult = DialogResult.Abort
            Return
        End If

        sSampleTime = m_cfgDriver.Parameters.Param("sample_time")

        ' An empty or unparsable sample_time falls back to 60 seconds.
        If sSampleTime.Length <= 0 Then sSampleTime = 60.ToString
        Try
            iSampleTime = Integer.Parse(sSampleTime)
        Catch
            iSampleTime = 60
        End Try

        ' The seconds are shown as a time of day on a fixed date, so 90 shows as 00:01:30. A value
        ' of 86400 or more rolls into the next day and only the remainder shows. For example,
        ' 90000 shows as 01:00:00 and is saved as 3600 if OK is pressed.
        dtpSampleTime.Value = New Date(2000, 1, 1).Add(New TimeSpan(0, 0, iSampleTime))

        For iChannel = 1 To 8
            InitChannelField(iChannel)
        Next

    End Sub

    ''' <summary>
    ''' Merges one channel's clone into the caller's config: it updates or adds every key in the
    ''' clone, then deletes the channel's analog keys that the clone no longer has.
    ''' </summary>
    Private Sub CopyChannelParams(colParams As ConfigDriverParamCollection, ByVal iChannel As Integer)

        Dim cfgClone, cfgParam As ConfigDriverParam

        If (m_cfgDriver Is Nothing) OrElse (colParams Is Nothing) OrElse (m_cfgDriver.Parameters Is Nothing) Then Return

        For Each cfgParam In colParams
            If cfgParam Is Nothing Then Continue For

            ' An existing key only gets its value changed. A key the driver lacks is added as a
            ' clone marked IsNew, so the channel's object is never shared with the driver.
            If m_cfgDriver.Parameters.Contains(cfgParam.Key) Then
                m_cfgDriver.Parameters.Param(cfgParam.Key) = cfgParam.Value
            Else
                cfgClone = DirectCast(cfgParam.Clone, ConfigDriverParam)
                If cfgClone Is Nothing Then Continue For
                cfgClone.IsNew = True
                m_cfgDriver.Parameters.Add(cfgClone)
            End If
        Next

        ' These seven keys must match the ones in DeleteAnalogChannelProperties. This second pass
        ' is the only way a cleared channel's keys leave the caller's config.
        Dim sAnalogParams() As String = {
            String.Format("analog_{0:00}_device", iChannel),
            String.Format("analog_{0:00}_data_type", iChannel),
            String.Format("analog_{0:00}_data_min", iChannel),
            String.Format("analog_{0:00}_data_max", iChannel),
            String.Format("analog_{0:00}_data_units", iChannel),
            String.Format("analog_{0:00}_record_at_instrument_location", iChannel),
            String.Format("analog_{0:00}_location", iChannel)}

        For Each sAnalogParam As String In sAnalogParams
            If Not colParams.Contains(sAnalogParam) And
               m_cfgDriver.Parameters.Contains(sAnalogParam) Then
                m_cfgDriver.Parameters.Remove(sAnalogParam)
            End If
        Next

    End Sub

End Class
