' Shows a dialog for editing one analog channel (1 to 4) of a driver configuration, whose settings
' are string parameters keyed "analog_NN_...". The caller sets Config and Channel before showing
' the form. Load checks both, fills the device, data type and unit lists, and loads the current
' values into the controls. The selection handlers show or hide panels and rebuild the unit list
' as choices change. btnOK_Click validates the custom-device fields and writes every value back
' through Config.Parameters, then closes the dialog with OK.
Imports System.Globalization

Imports Bribelio.Core
Imports DortaTra.Client.Locations
Imports DortaTra.Core
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Locations
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Locations
Imports DortaTra.WinForms

Namespace DataCollection.RealTime
Public Class FormSetupDriverLorledorMiniMultiplexerChannel

    ''' <summary>
    ''' Driver configuration whose Parameters are read in Load and written in btnOK_Click; if it is
    ''' Nothing or has no Parameters, Load aborts.
    ''' </summary>
    Private m_cfgDriver As ConfigDriver = Nothing
    ''' <summary>
    ''' One-based channel number, formatted as two digits into every parameter key: channel 3 gives
    ''' "analog_03_device".
    ''' </summary>
    Private m_iChannel As Integer = 1

    Private Sub FormSetupDriverLorledorMiniMultiplexerChannel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A missing configuration or a channel outside 1 to 4 sets DialogResult to Abort and
        ' returns before any control is filled, so a modal caller gets Abort back.
        If m_cfgDriver Is Nothing OrElse m_cfgDriver.Parameters Is Nothing OrElse _
                m_iChannel < 1 OrElse m_iChannel > 4 Then

            DialogResult = Windows.Forms.DialogResult.Abort
            Return
        End If

        ' The designer caption is used as a format string, so its {0} placeholder receives the
        ' channel number.
        Text = String.Format(Me.Text, m_iChannel.ToString)

        'Initialize Device list
        '-----------------------
        cmbDevice.Sorted = True
        Dim sSerialNumber As String
        Dim customcomboitem As ComboBoxItem
        ' Sorted is on while the devices are added so they come out alphabetical; each item's data
        ' is the device type string, which the handlers later cast with DirectCast to String.
        For Each device As Global.Instrumentation.Devices.AnalogSensorInfo In Global.Instrumentation.Devices.AnalogSensors.Collection
            If device IsNot Nothing Then
                customcomboitem = New ComboBoxItem(device.ToString, device.Type)
                cmbDevice.Items.Add(customcomboitem)
            End If
        Next
        ' Sorting is turned off before the two special entries are inserted, so they stay at
        ' positions 0 and 1 above the sorted devices.
        cmbDevice.Sorted = False

        'Add Special -None- and -Custom- options to start of list.
        sSerialNumber = Global.Instrumentation.Drivers.Lorledor.DriverRtLorledorMiniMultiplexer.ParamAnalogDeviceNameNone
        ' The special entries carry "-None-" and "-Custom-" as data, and both
        ' cmbDevice_SelectedIndexChanged and btnOK_Click compare against these exact strings.
        customcomboitem = New ComboBoxItem(sSerialNumber, "-None-")
        cmbDevice.Items.Insert(0, customcomboitem)

        sSerialNumber = Global.Instrumentation.Drivers.Lorledor.DriverRtLorledorMiniMultiplexer.ParamAnalogDeviceNameCustom
        customcomboitem = New ComboBoxItem(sSerialNumber, "-Custom-")
        cmbDevice.Items.Insert(1, customcomboitem)

        'Set selected Sensor
        '-------------------
        Dim sKey As String = String.Format("analog_{0:00}_device", m_iChannel)
        Dim sVal As String = m_cfgDriver.Parameters.Param(sKey)
        ' If the saved device is not found, for example when it is empty or unknown, index 0
        ' selects -None-.
        Dim iIndex As Integer = ComboBoxItem.FindItem(sVal, cmbDevice)
        If iIndex < 0 Then iIndex = 0
        cmbDevice.SelectedIndex = iIndex

        'Validations:
        '------------
        cmbDevice_SelectedIndexChanged(Nothing, EventArgs.Empty)

        'Initialize DataType list
        '------------------------
        For Each obj As Object In DataTypes.Collection
            Dim datatype As DataType = CType(obj, DataType)
            ' Only selectable types are listed, and None, SampleTime, SampleVolume and
            ' ManifoldPosition are left out even when selectable.
            If datatype.IsSelectable AndAlso _
                    Not datatype.Equals(DataTypes.None) AndAlso _
                    Not datatype.Equals(DataTypes.SampleTime) AndAlso _
                    Not datatype.Equals(DataTypes.SampleVolume) AndAlso _
                    Not datatype.Equals(DataTypes.ManifoldPosition) Then
                Dim combitem As New ComboBoxItem(datatype.Name, datatype)
                cmbDataType.Items.Add(combitem)
            End If
        Next

        'Set selected DataType
        '---------------------
        Dim sDataType As String
        sKey = String.Format("analog_{0:00}_data_type", m_iChannel)
        sDataType = m_cfgDriver.Parameters.Param(sKey)
        Dim datatypeSearch As New DataType(sDataType)
        ' If the saved type is not in the list, its raw text goes into the editable combo, where
        ' btnOK_Click treats it as a typed-in type because SelectedIndex stays -1.
        iIndex = DortaTra.WinForms.ComboBoxItem.FindItem(datatypeSearch, cmbDataType)
        If iIndex >= 0 Then
            cmbDataType.SelectedIndex = iIndex
        Else
            cmbDataType.Text = sDataType
        End If
        cmbDataType.MaxLength = 64

        ' Rebuilds cmbDataUnits for the chosen type; this has to run before the saved units are
        ' looked up below, because the handler clears that list.
        cmbDataType_SelectedIndexChanged(Nothing, EventArgs.Empty)

        ' The analog input unit list holds only milliamps, so index 0 is always that entry.
        cmbAnalogUnits.Items.Add(UnitTypes.Milliamps.NameLong)
        cmbAnalogUnits.SelectedIndex = 0

        'DataMin
        '-------------------------
        sKey = String.Format("analog_{0:00}_data_min", m_iChannel)
        sDataType = m_cfgDriver.Parameters.Param(sKey)
        ' The stored value is shown with three decimals, so "4" appears as "4.000", using the
        ' current culture's decimal separator.
        txtDataMin.Text = ExpressConvert.StringToFloat(sDataType, True).ToString("0.000")
        txtDataMin.MaxLength = 15

        'DataMax
        '-------------------------
        sKey = String.Format("analog_{0:00}_data_max", m_iChannel)
        sDataType = m_cfgDriver.Parameters.Param(sKey)
        txtDataMax.Text = ExpressConvert.StringToFloat(sDataType, True).ToString("0.000")
        txtDataMax.MaxLength = 15

        'DataUnits
        '---------
        sKey = String.Format("analog_{0:00}_data_units", m_iChannel)
        sDataType = m_cfgDriver.Parameters.Param(sKey)
        Dim units As New Units(sDataType)
        ' Searches the unit list that cmbDataType_SelectedIndexChanged just built; units not found
        ' there are shown as free text.
        iIndex = ComboBoxItem.FindItem(units, cmbDataUnits)
        If iIndex >= 0 Then
            cmbDataUnits.SelectedIndex = iIndex
        Else
            cmbDataUnits.Text = sDataType
        End If
        cmbDataUnits.MaxLength = 64

        'Location
        '--------
        sKey = "analog_{0:00}_record_at_instrument_location"
        sKey = String.Format(sKey, m_iChannel)
        Dim sValue = m_cfgDriver.Parameters.Param(String.Format(sKey, m_iChannel))
        ' An empty value or "0" selects a custom location, and any other value selects recording
        ' at the instrument location; btnOK_Click writes "1" or "0" back.
        radLocationCustom.Checked = (sValue.Length <= 0 OrElse sValue.Equals("0"))
        radLocationInstrument.Checked = Not radLocationCustom.Checked
        ' Syncs the enabled state of the location controls with the radio buttons just set.
        radLocationCustom_CheckedChanged(Nothing, EventArgs.Empty)

        sKey = String.Format("analog_{0:00}_location", m_iChannel)
        ' Location 1 is the fallback when the stored id is empty or not a number; the parse
        ' exception is swallowed.
        Dim iLocation As Integer = 1
        Try
            iLocation = Integer.Parse(m_cfgDriver.Parameters.Param(sKey))
        Catch
        End Try
        Dim location As ConfigLocation = LocationServices.Items(iLocation)
        If location IsNot Nothing Then
            txtLocation.Text = location.NameLong
        End If
        ' Tag holds the location id as an Integer even when no location matches it;
        ' btnLocationSelect_Click and btnOK_Click both read it back.
        txtLocation.Tag = iLocation
    End Sub

    ''' <summary>
    ''' Empty device data counts as -None-. The device info panel appears only for -Custom-, and the
    ''' location panel is hidden only for -None-. The client height is then reset to end at the
    ''' bottom of pnlButtons, so the form size follows the visible panels.
    ''' </summary>
    Private Sub cmbDevice_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDevice.SelectedIndexChanged
        If cmbDevice.SelectedIndex >= 0 Then
            Dim cbitem As ComboBoxItem = CType(cmbDevice.SelectedItem, ComboBoxItem)
            If cbitem.Data IsNot Nothing Then
                Dim sDeviceName As String = DirectCast(cbitem.Data, String)
                If sDeviceName.Length <= 0 Then
                    sDeviceName = "-None-"
                End If
                pnlDeviceInfo.Visible = sDeviceName.Equals("-Custom-")
                pnlLocation.Visible = Not sDeviceName.Equals("-None-")

                Me.ClientSize = New Size(ClientSize.Width, pnlButtons.Top + pnlButtons.Height)

                grpDeviceInfo.Enabled = sDeviceName.Equals("-Custom-")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each type change clears the unit list and its text. A typed-in type (SelectedIndex -1)
    ''' leaves the list empty, so the units must be typed as well.
    ''' </summary>
    Private Sub cmbDataType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDataType.SelectedIndexChanged
        cmbDataUnits.Items.Clear()
        cmbDataUnits.Text = String.Empty

        If cmbDataType.SelectedIndex >= 0 Then
            Dim combitem As ComboBoxItem = CType(cmbDataType.SelectedItem, ComboBoxItem)
            If combitem.Data IsNot Nothing Then
                Dim datatype = CType(combitem.Data, DataType)
                For Each obj In UnitServices.DataTypeUnits(datatype)
                    Dim units As Units = CType(obj, Units)
                    Dim units_combitem As New ComboBoxItem(units.NameLong, units)
                    cmbDataUnits.Items.Add(units_combitem)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The location text and picker button are usable only when the custom location is chosen.
    ''' </summary>
    Private Sub radLocationCustom_CheckedChanged(sender As Object, e As EventArgs) Handles radLocationCustom.CheckedChanged
        txtLocation.Enabled = radLocationCustom.Checked
        btnLocationSelect.Enabled = radLocationCustom.Checked
    End Sub

    Private Sub btnLocationSelect_Click(sender As Object, e As EventArgs) Handles btnLocationSelect.Click
        Using dialog As New FormSelectLocation()
        If dialog IsNot Nothing Then
            ' The DirectCast relies on Load having stored an Integer in Tag; Tag and the text
            ' change only when the chosen id matches a known location.
            dialog.LocationID = DirectCast(txtLocation.Tag, Integer)
            If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim location As ConfigLocation = LocationServices.Items(dialog.LocationID)
                If location IsNot Nothing Then
                    txtLocation.Text = location.NameLong
                    txtLocation.Tag = dialog.LocationID
                End If
            End If
        End If
        End Using
    End Sub


    ''' <summary>
    ''' Only a -Custom- device has its data type, range and units validated and written; the device
    ''' name and location are saved for every device. Each failed check shows a message, focuses the
    ''' field and returns with DialogResult None, so the dialog stays open.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim datatype As DataType = DataTypes.None
        Dim units As Units = UnitTypes.None

        Dim sKey As String, sVal As String
        Dim combitem As ComboBoxItem
        Dim dMin, dMax As Double

        ' None keeps the dialog open whenever a check below fails and returns early (btnOK carries
        ' no DialogResult: Mono would close on it).
        DialogResult = Windows.Forms.DialogResult.None

        If m_cfgDriver IsNot Nothing AndAlso m_cfgDriver.Parameters IsNot Nothing Then

            'Get Device name
            '----------------
            Dim sDeviceName As String = "-None-"
            If cmbDevice.SelectedIndex >= 0 Then
                combitem = CType(cmbDevice.SelectedItem, ComboBoxItem)
                If combitem.Data IsNot Nothing Then
                    sDeviceName = DirectCast(combitem.Data, String)
                End If
            End If
            ' For any other device, the data type, min, max and units parameters are left
            ' unchanged.
            Dim lbIsCustom As Boolean = sDeviceName.Equals("-Custom-")

            If lbIsCustom Then

                'Set DataType
                '-------------
                datatype = DataTypes.None
                If cmbDataType.SelectedIndex < 0 Then
                    cmbDataType.Text = cmbDataType.Text.Trim
                    ' A typed-in data type may be at most 8 characters after trimming, so
                    ' "Pressure1" (9) is rejected.
                    If cmbDataType.Text.Length > 8 Then
                        Dim sError As String = Strings.ErrorRTDriverMiniMuxDataTypeCanOnlyBeXCharactersLong
                        sError = String.Format(sError, 8.ToString)
                        MessageBox.Show(sError, MessageBoxType.Error)
                        cmbDataType.Focus()
                        Return
                    Else
                        datatype = New DataType(cmbDataType.Text)
                    End If
                Else
                    combitem = CType(cmbDataType.SelectedItem, ComboBoxItem)
                    If combitem.Data IsNot Nothing Then
                        datatype = CType(combitem.Data, DataType)
                    End If
                End If
                ' Catches any path that left the data type unset, such as a selected item without
                ' data.
                If datatype.Equals(DataTypes.None) Then
                    sVal = Strings.ErrorRTDriverMiniMuxMustSelectDataType
                    MessageBox.Show(sVal, MessageBoxType.Error)
                    cmbDataType.Focus()
                    Return
                End If

                'Set DataMin and DataMax
                '-----------------------
                txtDataMin.Text = txtDataMin.Text.Trim
                txtDataMax.Text = txtDataMax.Text.Trim
                ' Both bounds are parsed in the current culture and must be non-empty numbers; min
                ' 4 with max 4 then fails the check below, because min must be strictly less than
                ' max.
                If txtDataMin.Text.Length <= 0 OrElse Not Double.TryParse(txtDataMin.Text, NumberStyles.Number, Nothing, dMin) Then
                    sVal = Strings.ErrorRTDriverMiniMuxDataMinMustBeANumber
                    MessageBox.Show(sVal, MessageBoxType.Error)
                    txtDataMin.Focus()
                    Return
                End If
                If txtDataMax.Text.Length <= 0 OrElse Not Double.TryParse(txtDataMax.Text, NumberStyles.Number, Nothing, dMax) Then
                    sVal = Strings.ErrorRTDriverMiniMuxDataMaxMustBeANumber
                    MessageBox.Show(sVal, MessageBoxType.Error)
                    txtDataMax.Focus()
                    Return
                End If
                If dMin >= dMax Then
                    sVal = Strings.ErrorRTDriverMiniMuxDataMinMustBeLessThanMax
                    MessageBox.Show(sVal, MessageBoxType.Error)
                    txtDataMin.Focus()
                    Return
                End If

                'Units
                '-----
                units = UnitTypes.None
                ' Typed-in units follow the same 8-character rule, but unlike the data type, units
                ' left as None are not rejected.
                If cmbDataUnits.SelectedIndex < 0 Then
                    cmbDataUnits.Text = cmbDataUnits.Text.Trim
                    If cmbDataUnits.Text.Length > 8 Then
                        sVal = Strings.ErrorRTDriverMiniMuxDataUnitsCanOnlyBeXCharactersLong
                        sVal = String.Format(sVal, 8.ToString)
                        MessageBox.Show(sVal, MessageBoxType.Error)
                        cmbDataUnits.Focus()
                        Return
                    Else
                        units = New Units(cmbDataUnits.Text)
                    End If
                Else
                    combitem = CType(cmbDataUnits.SelectedItem, ComboBoxItem)
                    If combitem.Data IsNot Nothing Then
                        units = CType(combitem.Data, Units)
                    End If
                End If
            End If

            'Set Device
            '----------
            sKey = String.Format("analog_{0:00}_device", m_iChannel)
            ' Written for every choice; when nothing usable is selected, the default "-None-" is
            ' stored.
            m_cfgDriver.Parameters.Param(sKey) = sDeviceName

            If lbIsCustom Then
                'Set DataType
                '------------
                sKey = String.Format("analog_{0:00}_data_type", m_iChannel)
                m_cfgDriver.Parameters.Param(sKey) = datatype.TypeString

                'Set DataMin
                '-----------
                sKey = String.Format("analog_{0:00}_data_min", m_iChannel)
                ' Bounds are stored through FloatToUsaNumericString with the "0.000" format,
                ' independent of how Load displayed them.
                m_cfgDriver.Parameters.Param(sKey) = ExpressConvert.FloatToUsaNumericString(dMin, "0.000")

                'Set DataMax
                '-----------
                sKey = String.Format("analog_{0:00}_data_max", m_iChannel)
                m_cfgDriver.Parameters.Param(sKey) = ExpressConvert.FloatToUsaNumericString(dMax, "0.000")

                'Set units
                '---------
                sKey = String.Format("analog_{0:00}_data_units", m_iChannel)
                m_cfgDriver.Parameters.Param(sKey) = units.TypeString

            End If

            'Location
            '--------
            sKey = "analog_{0:00}_record_at_instrument_location"
            sKey = String.Format(sKey, m_iChannel)
            ' "1" means record at the instrument location, which matches the test Load applies
            ' when reading this key.
            m_cfgDriver.Parameters.Param(sKey) = Eval.IIf(radLocationInstrument.Checked, "1", "0")

            ' Load always leaves an Integer in Tag, so the location id is written unless Tag has
            ' been changed elsewhere.
            If TypeOf txtLocation.Tag Is Integer Then
                sKey = String.Format("analog_{0:00}_location", m_iChannel)
                m_cfgDriver.Parameters.Param(sKey) = DirectCast(txtLocation.Tag, Integer).ToString
            End If

            ' OK is set only after all parameters are written, which closes the dialog.
            DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    ''' <summary>
    ''' Must be set before the form is shown, since Load reads it and aborts on Nothing.
    ''' </summary>
    Public Property Config As ConfigDriver
        Get
            Return m_cfgDriver
        End Get
        Set(value As ConfigDriver)
            m_cfgDriver = value
        End Set
    End Property

    ''' <summary>
    ''' Must be 1 to 4 when the form loads; it selects which "analog_NN_" keys are read and written.
    ''' </summary>
    Public Property Channel As Integer
        Get
            Return m_iChannel
        End Get
        Set(value As Integer)
            m_iChannel = value
        End Set
    End Property

End Class
End Namespace
