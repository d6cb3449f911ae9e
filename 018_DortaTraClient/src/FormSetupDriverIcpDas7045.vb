Imports DortaTra.Client.Statuses
Imports DortaTra.Core.Points
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.Client.DataCollection.RealTime
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.Statuses
''' <summary>
''' Settings dialog for the 16-relay output module. Each relay's status key is kept in the Tag of
''' its read-only text box. The parameters are read in Load and written back only when OK is
''' pressed.
''' </summary>
Public Class FormSetupDriverIcpDas7045
    Implements IFormSetupDriver
#Region "Member Variables"
    'Contained driver config.
    Dim m_cfgDriver As ConfigDriver = Nothing
    ''' <summary>
    ''' This class only stores the contact for IFormSetupDriver and never reads it.
    ''' </summary>
    Dim m_cfgContact As ConfigInstrumentContact = Nothing
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Standard constructor.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
#End Region

#Region " IFormSetupDriver Implementation "
    ''' <summary>
    ''' Gets or sets the contained driver config.
    ''' </summary>
    Public Property Config() As ConfigDriver Implements IFormSetupDriver.Config
        Get
            ' Config must be set before the form is shown, because the Load handler reads it and
            ' aborts when it is Nothing.
            Return (m_cfgDriver)
        End Get
        Set(ByVal value As ConfigDriver)
            m_cfgDriver = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the contained instrument contact.
    ''' </summary>
    Public Property InstrumentContact() As ConfigInstrumentContact Implements IFormSetupDriver.InstrumentContact
        Get
            ' Returns whatever the caller assigned. This form does not use it.
            Return m_cfgContact
        End Get
        Set(ByVal value As ConfigInstrumentContact)
            m_cfgContact = value
        End Set
    End Property

    ''' <summary>
    ''' Gets this form.
    ''' </summary>
    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormSetupDriver.Form
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "Event Handlers"
    Private Sub btnRelay1Setup_Click( _
        ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay1Setup.Click
        SetupRelay(1)
    End Sub ' btnRelay1Setup_Click

    Private Sub btnRelay2Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay2Setup.Click
        SetupRelay(2)
    End Sub ' btnRelay2Setup_Click

    Private Sub btnRelay3Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay3Setup.Click
        SetupRelay(3)
    End Sub ' btnRelay3Setup_Click

    Private Sub btnRelay4Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay4Setup.Click
        SetupRelay(4)
    End Sub ' btnRelay4Setup_Click

    Private Sub btnRelay5Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay5Setup.Click
        SetupRelay(5)
    End Sub ' btnRelay5Setup_Click

    Private Sub btnRelay6Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay6Setup.Click
        SetupRelay(6)
    End Sub ' btnRelay6Setup_Click

    Private Sub btnRelay7Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay7Setup.Click
        SetupRelay(7)
    End Sub ' btnRelay7Setup_Click

    ''' <summary>
    ''' Handle the relay8 setup click event.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="e">The parameters describing this event.</param>
    Private Sub btnRelay8Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay8Setup.Click
        SetupRelay(8)
    End Sub ' btnRelay8Setup_Click

    ''' <summary>
    ''' Handle the relay9 setup click event.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="e">The parameters describing this event.</param>
    Private Sub btnRelay9Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay9Setup.Click
        SetupRelay(9)
    End Sub ' btnRelay9Setup_Click

    ''' <summary>
    ''' Handle the relay10 setup click event.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="e">The parameters describing this event.</param>
    Private Sub btnRelay10Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay10Setup.Click
        SetupRelay(10)
    End Sub ' btnRelay10Setup_Click

    ''' <summary>
    ''' Handle the relay11 setup click event.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="e">The parameters describing this event.</param>
    Private Sub btnRelay11Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay11Setup.Click
        SetupRelay(11)
    End Sub ' btnRelay11Setup_Click

    ''' <summary>
    ''' Handle the relay12 setup click event.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="e">The parameters describing this event.</param>
    Private Sub btnRelay12Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay12Setup.Click
        SetupRelay(12)
    End Sub ' btnRelay12Setup_Click

    ''' <summary>
    ''' Handle the relay13 setup click event.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="e">The parameters describing this event.</param>
    Private Sub btnRelay13Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay13Setup.Click
        SetupRelay(13)
    End Sub ' btnRelay13Setup_Click

    ''' <summary>
    ''' Handle the relay14 setup click event.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="e">The parameters describing this event.</param>
    Private Sub btnRelay14Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay14Setup.Click
        SetupRelay(14)
    End Sub ' btnRelay14Setup_Click

    ''' <summary>
    ''' Handle the relay15 setup click event.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="e">The parameters describing this event.</param>
    Private Sub btnRelay15Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay15Setup.Click
        SetupRelay(15)
    End Sub ' btnRelay15Setup_Click

    ''' <summary>
    ''' Handle the relay16 setup click event.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="e">The parameters describing this event.</param>
    Private Sub btnRelay16Setup_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay16Setup.Click
        SetupRelay(16)
    End Sub ' btnRelay16Setup_Click

    Private Sub btnRelay1Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay1Clear.Click
        DisableRelay(1)
    End Sub ' btnRelay1Clear_Click

    Private Sub btnRelay2Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay2Clear.Click
        DisableRelay(2)
    End Sub ' btnRelay2Clear_Click

    Private Sub btnRelay3Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay3Clear.Click
        DisableRelay(3)
    End Sub ' btnRelay3Clear_Click

    Private Sub btnRelay4Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay4Clear.Click
        DisableRelay(4)
    End Sub ' btnRelay4Clear_Click

    Private Sub btnRelay5Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay5Clear.Click
        DisableRelay(5)
    End Sub ' btnRelay5Clear_Click

    Private Sub btnRelay6Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay6Clear.Click
        DisableRelay(6)
    End Sub ' btnRelay6Clear_Click

    Private Sub btnRelay7Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay7Clear.Click
        DisableRelay(7)
    End Sub ' btnRelay7Clear_Click

    Private Sub btnRelay8Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay8Clear.Click
        DisableRelay(8)
    End Sub ' btnRelay8Clear_Click

    Private Sub btnRelay9Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay9Clear.Click
        DisableRelay(9)
    End Sub ' btnRelay9Clear_Click

    Private Sub btnRelay10Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay10Clear.Click
        DisableRelay(10)
    End Sub ' btnRelay10Clear_Click

    Private Sub btnRelay11Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay11Clear.Click
        DisableRelay(11)
    End Sub ' btnRelay11Clear_Click

    Private Sub btnRelay12Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay12Clear.Click
        DisableRelay(12)
    End Sub ' btnRelay12Clear_Click

    Private Sub btnRelay13Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay13Clear.Click
        DisableRelay(13)
    End Sub ' btnRelay13Clear_Click

    Private Sub btnRelay14Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay14Clear.Click
        DisableRelay(14)
    End Sub ' btnRelay14Clear_Click

    Private Sub btnRelay15Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay15Clear.Click
        DisableRelay(15)
    End Sub ' btnRelay15Clear_Click

    Private Sub btnRelay16Clear_Click(ByVal sender As Object, _
        ByVal e As EventArgs) Handles btnRelay16Clear.Click
        DisableRelay(16)
    End Sub ' btnRelay16Clear_Click
#End Region

#Region "Relay Private Methods"
    ''' <summary>
    ''' Allows the user to configure the specified relay (1 thru 16).
    ''' </summary>
    Private Sub SetupRelay(ByVal iRelay As Integer)
        Dim wndSelectState As FormSelectStateStatus
        Dim gui As TextBox
        Dim key As StatusKey = Nothing

        'Get the gui field
        gui = GetRelayTextBox(iRelay)
        If Not (gui Is Nothing) Then
            'Get the current status key
            If Not (gui.Tag Is Nothing) Then
                ' The current key is only a preselection for the status dialog.
                StatusKey.TryParse(CStr(gui.Tag), key)
            End If

            'Allow the user to select a new status
            wndSelectState = New FormSelectStateStatus()
            ' Passes the relay's current status so the dialog opens with it selected. The value is
            ' Nothing when the Tag is empty.
            wndSelectState.SelectedStatusKey = key
            ' Only OK changes the relay. Cancel leaves both the Tag and the text untouched.
            If wndSelectState.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                'Update the key
                key = wndSelectState.SelectedStatusKey
                If Not (key Is Nothing) Then
                    gui.Tag = key.ToString()
                Else
                    ' OK with no selection stores an empty key, which has the same effect as the
                    ' clear button.
                    gui.Tag = String.Empty
                End If
                UpdateRelayField(iRelay)
            End If
            wndSelectState.Dispose()
        End If
    End Sub ' SetupRelay

    ''' <summary>
    ''' Deletes the specified relay (1 thru 16).
    ''' </summary>
    Private Sub DisableRelay(ByVal iRelay As Integer)
        Dim gui As TextBox

        'Get the gui that will host the status name
        gui = GetRelayTextBox(iRelay)
        If Not (gui Is Nothing) Then
            'Remove the status key
            gui.Tag = String.Empty
            ' The clear button is about to be hidden by UpdateRelayField, so focus is moved to the
            ' text box first.
            gui.Focus()

            'Update the field
            UpdateRelayField(iRelay)
        End If
    End Sub ' DisableRelay

    ''' <summary>
    ''' Gets the textbox that corresponds to the specified relay.
    ''' </summary>
    Private Function GetRelayTextBox(ByVal iRelay As Integer) As TextBox
        ' Valid relays are 1 to 16, and any other number returns Nothing. SetupRelay, DisableRelay
        ' and btnOK_Click check for that case. The Load loops do not check, so they depend on
        ' staying in range.
        If iRelay = 1 Then
            Return (txtRelay1)
        ElseIf iRelay = 2 Then
            Return (txtRelay2)
        ElseIf iRelay = 3 Then
            Return (txtRelay3)
        ElseIf iRelay = 4 Then
            Return (txtRelay4)
        ElseIf iRelay = 5 Then
            Return (txtRelay5)
        ElseIf iRelay = 6 Then
            Return (txtRelay6)
        ElseIf iRelay = 7 Then
            Return (txtRelay7)
        ElseIf iRelay = 8 Then
            Return (txtRelay8)
        ElseIf iRelay = 9 Then
            Return (txtRelay9)
        ElseIf iRelay = 10 Then
            Return (txtRelay10)
        ElseIf iRelay = 11 Then
            Return (txtRelay11)
        ElseIf iRelay = 12 Then
            Return (txtRelay12)
        ElseIf iRelay = 13 Then
            Return (txtRelay13)
        ElseIf iRelay = 14 Then
            Return (txtRelay14)
        ElseIf iRelay = 15 Then
            Return (txtRelay15)
        ElseIf iRelay = 16 Then
            Return (txtRelay16)
        Else
            Return (Nothing)
        End If
    End Function

    ''' <summary>
    ''' Channels use the same 1 to 16 numbering as the relays. Any other number returns Nothing, and
    ''' the callers dereference the result without checking.
    ''' </summary>
    Private Function GetOutputValueCheckBox(ByVal iChannel As Integer) As CheckBox
        If iChannel = 1 Then
            Return (CheckBoxSafePowerOn1)
        ElseIf iChannel = 2 Then
            Return (CheckBoxSafePowerOn2)
        ElseIf iChannel = 3 Then
            Return (CheckBoxSafePowerOn3)
        ElseIf iChannel = 4 Then
            Return (CheckBoxSafePowerOn4)
        ElseIf iChannel = 5 Then
            Return (CheckBoxSafePowerOn5)
        ElseIf iChannel = 6 Then
            Return (CheckBoxSafePowerOn6)
        ElseIf iChannel = 7 Then
            Return (CheckBoxSafePowerOn7)
        ElseIf iChannel = 8 Then
            Return (CheckBoxSafePowerOn8)
        ElseIf iChannel = 9 Then
            Return (CheckBoxSafePowerOn9)
        ElseIf iChannel = 10 Then
            Return (CheckBoxSafePowerOn10)
        ElseIf iChannel = 11 Then
            Return (CheckBoxSafePowerOn11)
        ElseIf iChannel = 12 Then
            Return (CheckBoxSafePowerOn12)
        ElseIf iChannel = 13 Then
            Return (CheckBoxSafePowerOn13)
        ElseIf iChannel = 14 Then
            Return (CheckBoxSafePowerOn14)
        ElseIf iChannel = 15 Then
            Return (CheckBoxSafePowerOn15)
        ElseIf iChannel = 16 Then
            Return (CheckBoxSafePowerOn16)
        Else
            Return (Nothing)
        End If
    End Function

    ''' <summary>
    ''' Gets the button that corresponds to the specified relay.
    ''' </summary>
    Private Function GetRelayClearButton(ByVal iRelay As Integer) As Button
        ' Uses the same 1 to 16 range as GetRelayTextBox, so whenever the text box exists the
        ' clear button also exists.
        If iRelay = 1 Then
            Return (btnRelay1Clear)
        ElseIf iRelay = 2 Then
            Return (btnRelay2Clear)
        ElseIf iRelay = 3 Then
            Return (btnRelay3Clear)
        ElseIf iRelay = 4 Then
            Return (btnRelay4Clear)
        ElseIf iRelay = 5 Then
            Return (btnRelay5Clear)
        ElseIf iRelay = 6 Then
            Return (btnRelay6Clear)
        ElseIf iRelay = 7 Then
            Return (btnRelay7Clear)
        ElseIf iRelay = 8 Then
            Return (btnRelay8Clear)
        ElseIf iRelay = 9 Then
            Return (btnRelay9Clear)
        ElseIf iRelay = 10 Then
            Return (btnRelay10Clear)
        ElseIf iRelay = 11 Then
            Return (btnRelay11Clear)
        ElseIf iRelay = 12 Then
            Return (btnRelay12Clear)
        ElseIf iRelay = 13 Then
            Return (btnRelay13Clear)
        ElseIf iRelay = 14 Then
            Return (btnRelay14Clear)
        ElseIf iRelay = 15 Then
            Return (btnRelay15Clear)
        ElseIf iRelay = 16 Then
            Return (btnRelay16Clear)
        Else
            Return (Nothing)
        End If
    End Function

    ''' <summary>
    ''' Updates the relay status name based on the tag value of the relay textbox.
    ''' </summary>
    ''' <param name="iRelay">The relay whose status name will be updated.</param>
    Private Sub UpdateRelayField(ByVal iRelay As Integer)
        Dim gui As TextBox
        Dim btnClear As Button
        Dim key As StatusKey
        Dim status As CurrentStateStatus = Nothing

        gui = GetRelayTextBox(iRelay)
        btnClear = GetRelayClearButton(iRelay)
        If Not (gui Is Nothing) Then
            'Get contained status
            If Not (gui.Tag Is Nothing) Then
                key = Nothing
                StatusKey.TryParse(CStr(gui.Tag), key)
                ' A key that matches no known state status leaves status as Nothing. The relay is
                ' then shown as unassigned.
                status = Global.DortaTra.Database.Statuses.StatusServices.AllStateStatuses(key)
            End If

            'Update vizualization
            If Not (status Is Nothing) Then
                gui.Text = status.Name
            Else
                ' An empty, unparsable or unknown key shows the "none" text.
                gui.Text = Strings.DriverAnalogDeviceTypeNone
            End If
            ' The clear button is shown only while the relay has a resolved status.
            btnClear.Visible = Not (status Is Nothing)
        End If
    End Sub ' UpdateRelayField
#End Region

    Private Sub FormSetupDriverIcpDas7045_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim sTemp As String
        Dim bWatchdog As Boolean
        Dim iRelay As Integer
        Dim iChannel As Integer

        ' Without a config there is nothing to edit. The caller gets Abort and no fields are
        ' loaded.
        If (m_cfgDriver Is Nothing) OrElse (m_cfgDriver.Parameters Is Nothing) Then
            ' Both this Abort and the OK set at the end of btnOK_Click reach the caller as the
            ' dialog result.
            DialogResult = DialogResult.Abort
            Return
        End If

        ' A missing or empty Watchdog value is treated as False. The Catch below also maps any
        ' unparsable text to False.
        sTemp = m_cfgDriver.Parameters.Param("Watchdog")
        If sTemp.Length <= 0 Then
            sTemp = False.ToString()
        End If
        Try
            bWatchdog = Boolean.Parse(sTemp)
        Catch
            bWatchdog = False
        End Try
        WatchdogBox.Checked = bWatchdog

        'Load relays
        For iRelay = 1 To 16
            ' Uses the same two-digit key format that btnOK_Click saves, for example
            ' "relay_07_status".
            sTemp = [String].Format("relay_{0:00}_status", iRelay)
            sTemp = m_cfgDriver.Parameters.Param(sTemp)
            ' The Tag carries the raw stored key. The visible text is derived from it by
            ' UpdateRelayField.
            GetRelayTextBox(iRelay).Tag = sTemp
            UpdateRelayField(iRelay)
        Next iRelay

        'Load whether or not the output was on or off
        For iChannel = 1 To 16
            ' A box is checked only when the stored text equals "True". A missing or differently
            ' spelled value leaves the output unchecked.
            GetOutputValueCheckBox(iChannel).Checked = (m_cfgDriver.Parameters.Param([String].Format("output_value_{0:00}", iChannel)) = Boolean.TrueString)
        Next iChannel
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim iRelay As Integer
        Dim gui As TextBox
        Dim sParamName As String
        Dim iSampleTime As Integer

        ' None keeps the form open if the config is missing (btnOK carries no DialogResult: Mono
        ' would close on it). OK is set only after every parameter has been written.
        DialogResult = DialogResult.None
        If (m_cfgDriver Is Nothing) OrElse (m_cfgDriver.Parameters Is Nothing) Then
            Return
        End If

        ' Moving focus to the OK button makes the previously focused control run its Leave and
        ' Validating events before any values are read.
        btnOK.Focus()

        ' The dialog has no sample time field, so the stored "sample_time" is kept; an empty or
        ' unparseable value falls back to 60 seconds, as in the 7017 dialog.
        If Not Integer.TryParse(m_cfgDriver.Parameters.Param("sample_time"), iSampleTime) Then iSampleTime = 60

        m_cfgDriver.Parameters.Param("sample_time") = iSampleTime.ToString()
        m_cfgDriver.Parameters.Param("Watchdog") = WatchdogBox.Checked.ToString()

        'Parameters: Relay status keys
        For iRelay = 1 To 16
            gui = GetRelayTextBox(iRelay)
            If Not (gui Is Nothing) Then
                ' The "{0:00}" format pads to two digits, for example relay 3 gives
                ' "relay_03_status" and relay 12 gives "relay_12_status". It must match the names
                ' read in the Load handler.
                sParamName = [String].Format("relay_{0:00}_status", iRelay)
                ' The Tag holds the status key string, or String.Empty for a relay that was
                ' cleared, so a cleared relay is saved as an empty parameter.
                m_cfgDriver.Parameters.Param(sParamName) = gui.Tag.ToString()
            End If
        Next iRelay

        'Parameters: Value of output when port is turned on
        For iRelay = 1 To 16
            ' Checked.ToString() writes "True" or "False", which is exactly what the Load handler
            ' compares against Boolean.TrueString.
            m_cfgDriver.Parameters.Param([String].Format("output_value_{0:00}", iRelay)) = GetOutputValueCheckBox(iRelay).Checked.ToString()
        Next iRelay

        DialogResult = DialogResult.OK
    End Sub

End Class
