' Edits the settings of one analog channel (1 to 8) held as named string parameters in a driver
' configuration. The caller sets Config and Channel before showing the form; Load checks them and
' aborts if invalid, otherwise reads each "analog_NN_…" key into the controls. Picking a data type
' rebuilds the units list, and the location radio buttons enable or disable the custom-location
' picker. OK checks the fields in a fixed order and writes every key back into the same Parameters
' object only when all checks pass.
Imports DortaTra.DataStructures.DataSets

Public Class FormSetupDriverIcpDas7017Channel
    'display data type, analog units, data min, data max and other general info. about device/driver 
    'display location at which data collected


    ' Constructors
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    '*************** Channel Config
    Public Property Config() As DataStructures.Instrumentation.Drivers.ConfigDriver
        Get
            Return m_cfgDriver
        End Get
        Set(ByVal Value As DataStructures.Instrumentation.Drivers.ConfigDriver)
            m_cfgDriver = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the form loads; if it or its Parameters is Nothing, Load aborts and OK
    ''' writes nothing.
    ''' </summary>
    Private m_cfgDriver As DataStructures.Instrumentation.Drivers.ConfigDriver = Nothing


    Public Property Channel() As Integer
        Get
            Return m_iChannel
        End Get
        Set(ByVal Value As Integer)
            m_iChannel = Value
        End Set
    End Property
    ''' <summary>
    ''' Formatted as two digits into each parameter key, e.g. channel 3 gives "analog_03_data_type";
    ''' Load rejects values outside 1 to 8.
    ''' </summary>
    Private m_iChannel As Integer = 1


    ' Form Functions
    Private Sub FormSetupDriverLorledorMiniMultiplexerChannel_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Validate 
        If (m_cfgDriver Is Nothing) OrElse (m_cfgDriver.Parameters Is Nothing) OrElse _
           (m_iChannel < 1) OrElse (m_iChannel > 8) Then
            ' Abort is reported to the caller without any parameter having been read or changed.
            Me.DialogResult = DialogResult.Abort
            Exit Sub
        End If

        ' Title
        Me.Text = String.Format(Me.Text, m_iChannel.ToString)

        ' Data Type
        For Each objDataType As Object In DataTypes.Collection
            Dim dtype As DataType = CType(objDataType, DataType)
            If (dtype.IsSelectable = True) Then
                ' Only selectable types are offered, minus None, sample time, the two sample
                ' volumes and manifold position.
                If ((dtype.Equals(DataTypes.None) = False) AndAlso (dtype.Equals(DataTypes.SampleTime) = False) AndAlso (dtype.Equals(DataTypes.SampleVolume) = False) AndAlso (dtype.Equals(DataTypes.LiquidSampleVolume) = False) AndAlso (dtype.Equals(DataTypes.ManifoldPosition) = False)) Then
                    cmbDataType.Items.Add(New WinForms.ComboBoxItem(dtype.Name, dtype))
                End If
            End If
        Next objDataType
        Dim strDataType As String = String.Format("analog_{0:00}_data_type", m_iChannel)
        strDataType = m_cfgDriver.Parameters.Param(strDataType)
        Dim iPos As Integer = WinForms.ComboBoxItem.FindItem(New DataType(strDataType), cmbDataType)
        If (iPos >= 0) Then
            cmbDataType.SelectedIndex = iPos
        Else
            ' An unknown stored type is kept as free text, leaving SelectedIndex at -1 so OK
            ' treats it as a custom type.
            cmbDataType.Text = strDataType
        End If
        cmbDataType.MaxLength = 64
        ' Called directly so the units list matches the loaded type even when nothing was
        ' selected; it must come before the units lookup below because it clears cmbDataUnits.
        cmbDataType_SelectedIndexChanged(Nothing, EventArgs.Empty)

        ' Analog Units
        cmbAnalogUnits.Items.Add(UnitTypes.Milliamps.NameLong)
        ' Milliamps is the only analog unit offered.
        cmbAnalogUnits.SelectedIndex = 0

        ' Data Min
        Dim strDataMin As String = String.Format("analog_{0:00}_data_min", m_iChannel)
        strDataMin = m_cfgDriver.Parameters.Param(strDataMin)
        ' Shown with three decimals in the current culture, e.g. a stored "4" appears as "4.000"
        ' where the decimal separator is a point.
        txtDataMin.Text = Core.ExpressConvert.StringToFloat(strDataMin, True).ToString("0.000")
        txtDataMin.MaxLength = 15

        ' Data Max
        Dim strDataMax As String = String.Format("analog_{0:00}_data_max", m_iChannel)
        strDataMax = m_cfgDriver.Parameters.Param(strDataMax)
        txtDataMax.Text = Core.ExpressConvert.StringToFloat(strDataMax, True).ToString("0.000")
        txtDataMax.MaxLength = 15

        ' Data Units
        Dim strDataUnits As String = String.Format("analog_{0:00}_data_units", m_iChannel)
        strDataUnits = m_cfgDriver.Parameters.Param(strDataUnits)
        iPos = WinForms.ComboBoxItem.FindItem(New Units(strDataUnits), cmbDataUnits)
        If (iPos >= 0) Then
            cmbDataUnits.SelectedIndex = iPos
        Else
            cmbDataUnits.Text = strDataUnits
        End If
        cmbDataUnits.MaxLength = 64

        ' Location Option
        Dim strLocationOption As String = "analog_{0:00}_record_at_instrument_location"
        strLocationOption = String.Format(strLocationOption, m_iChannel)
        strLocationOption = m_cfgDriver.Parameters.Param(String.Format(strLocationOption, m_iChannel))
        ' An empty or "0" flag means a custom location; any other value means the instrument's own
        ' location.
        radLocationCustom.Checked = (strLocationOption.Length <= 0) OrElse (strLocationOption.Equals("0"))
        radLocationInstrument.Checked = Not radLocationCustom.Checked
        ' Called directly because CheckedChanged does not fire when the radio state is already the
        ' one being set.
        radLocationCustom_CheckedChanged(Nothing, EventArgs.Empty)

        ' Display Location
        Dim strLocation As String = String.Format("analog_{0:00}_location", m_iChannel)
        ' Falls back to location 1 when the key is missing or not an integer; the empty Catch
        ' swallows the parse failure.
        Dim iLocationID As Integer = 1
        Try
            iLocationID = Integer.Parse(m_cfgDriver.Parameters.Param(strLocation))
        Catch
        End Try
        Dim cfgLocation As DataStructures.Locations.ConfigLocation = DortaTra.Database.Locations.LocationServices.Items(iLocationID)
        ' If no location has this ID the text box keeps its designer text, but Tag still holds the
        ' ID for OK to save.
        If (cfgLocation IsNot Nothing) Then txtLocation.Text = cfgLocation.NameLong
        txtLocation.Tag = iLocationID

    End Sub


    ''' <summary>
    ''' Every type change clears the units list and any typed unit, then fills it with the units the
    ''' unit service lists for that type.
    ''' </summary>
    Private Sub cmbDataType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDataType.SelectedIndexChanged
        cmbDataUnits.Items.Clear()
        cmbDataUnits.Text = String.Empty
        If (cmbDataType.SelectedIndex >= 0) Then
            Dim item As WinForms.ComboBoxItem = CType(cmbDataType.SelectedItem, WinForms.ComboBoxItem)
            ' An item without data leaves the units list empty, so only free-text units remain
            ' possible.
            If (item.Data IsNot Nothing) Then
                Dim dtype As DataType = CType(item.Data, DataType)
                For Each objUnits As Object In DortaTra.Database.DataSets.UnitServices.DataTypeUnits(dtype)
                    Dim units As Units = CType(objUnits, Units)
                    cmbDataUnits.Items.Add(New WinForms.ComboBoxItem(units.NameLong, units))
                Next objUnits
            End If
        End If
    End Sub


    Private Sub radLocationCustom_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radLocationCustom.CheckedChanged
        ' The location text and picker are editable only for a custom location.
        txtLocation.Enabled = radLocationCustom.Checked
        btnLocationSelect.Enabled = radLocationCustom.Checked
    End Sub


    Private Sub btnLocationSelect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLocationSelect.Click
        Using dlgSelect As New Locations.FormSelectLocation
        If (dlgSelect IsNot Nothing) Then
            ' Tag is an Integer after Load, so the picker opens on the current location.
            dlgSelect.LocationID = DirectCast(txtLocation.Tag, Integer)
            If (dlgSelect.ShowDialog = DialogResult.OK) Then
                Dim cfgLocation As DataStructures.Locations.ConfigLocation = DortaTra.Database.Locations.LocationServices.Items(dlgSelect.LocationID)
                ' A chosen ID with no matching location leaves both text and Tag unchanged.
                If (cfgLocation IsNot Nothing) Then
                    txtLocation.Text = cfgLocation.NameLong
                    txtLocation.Tag = dlgSelect.LocationID
                End If
            End If
        End If
        End Using
    End Sub


    ''' <summary>
    ''' Checks run in order: data type, min, max, min below max, then units; the first failure shows
    ''' a message, focuses that field and exits with nothing written.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim item As WinForms.ComboBoxItem
        Dim dtypeData As DataType = DataTypes.None
        Dim unitsData As Units = UnitTypes.None
        ' None keeps the dialog open when a check fails below (btnOK carries no DialogResult: Mono
        ' would close on it). It becomes OK only at the end, once every field has passed.
        Me.DialogResult = DialogResult.None

        ' Validate
        If (m_cfgDriver IsNot Nothing) AndAlso (m_cfgDriver.Parameters IsNot Nothing) Then

            ' Data Type
            dtypeData = DataTypes.None
            ' No selection means typed text, which is trimmed and limited to 8 characters, e.g. "
            ' CO2 " becomes "CO2".
            If (cmbDataType.SelectedIndex < 0) Then
                cmbDataType.Text = cmbDataType.Text.Trim  ' Remove leading and trailing spaces.
                If (cmbDataType.Text.Length > 8) Then
                    Dim strMessage As String = Core.Strings.ErrorRTDriverMiniMuxDataTypeCanOnlyBeXCharactersLong
                    strMessage = String.Format(strMessage, 8.ToString)
                    WinForms.MessageBox.Show(strMessage, WinForms.MessageBoxType.Error)
                    cmbDataType.Focus()
                    Exit Sub
                End If
                dtypeData = New DataType(cmbDataType.Text)
            Else
                item = CType(cmbDataType.SelectedItem, WinForms.ComboBoxItem)
                If (item.Data IsNot Nothing) Then dtypeData = CType(item.Data, DataType)
            End If
            ' Covers both a list item without data and typed text that equals None.
            If dtypeData.Equals(DataTypes.None) Then
                Dim strMessage As String = Core.Strings.ErrorRTDriverMiniMuxMustSelectDataType
                WinForms.MessageBox.Show(strMessage, WinForms.MessageBoxType.Error)
                cmbDataType.Focus()
                Exit Sub
            End If

            ' Data Min, Max
            txtDataMin.Text = txtDataMin.Text.Trim
            txtDataMax.Text = txtDataMax.Text.Trim
            Dim dblDataMin As Double
            Dim dblDataMax As Double
            ' Number style with no provider parses in the current culture, allowing sign, decimal
            ' point and thousands separators.
            If (txtDataMin.Text.Length <= 0) OrElse (Double.TryParse(txtDataMin.Text, Globalization.NumberStyles.Number, Nothing, dblDataMin) = False) Then
                Dim strMessage As String = Core.Strings.ErrorRTDriverMiniMuxDataMinMustBeANumber
                WinForms.MessageBox.Show(strMessage, WinForms.MessageBoxType.Error)
                txtDataMin.Focus()
                Exit Sub
            End If
            If (txtDataMax.Text.Length <= 0) OrElse (Double.TryParse(txtDataMax.Text, Globalization.NumberStyles.Number, Nothing, dblDataMax) = False) Then
                Dim strMessage As String = Core.Strings.ErrorRTDriverMiniMuxDataMaxMustBeANumber
                WinForms.MessageBox.Show(strMessage, WinForms.MessageBoxType.Error)
                txtDataMax.Focus()
                Exit Sub
            End If
            ' Equal values are rejected too, e.g. min 0 and max 0.
            If (dblDataMin >= dblDataMax) Then
                Dim strMessage As String = Core.Strings.ErrorRTDriverMiniMuxDataMinMustBeLessThanMax
                WinForms.MessageBox.Show(strMessage, WinForms.MessageBoxType.Error)
                txtDataMin.Focus()
                Exit Sub
            End If

            ' Data Units
            unitsData = UnitTypes.None
            ' Units follow the same free-text rule as the data type, but unlike the type they may
            ' stay None without an error.
            If (cmbDataUnits.SelectedIndex < 0) Then
                cmbDataUnits.Text = cmbDataUnits.Text.Trim  ' Remove leading and trailing spaces.
                If (cmbDataUnits.Text.Length > 8) Then
                    Dim strMessage As String = Core.Strings.ErrorRTDriverMiniMuxDataUnitsCanOnlyBeXCharactersLong
                    strMessage = String.Format(strMessage, 8.ToString)
                    WinForms.MessageBox.Show(strMessage, WinForms.MessageBoxType.Error)
                    cmbDataUnits.Focus()
                    Exit Sub
                End If
                unitsData = New Units(cmbDataUnits.Text)
            Else
                item = CType(cmbDataUnits.SelectedItem, WinForms.ComboBoxItem)
                If (item.Data IsNot Nothing) Then unitsData = CType(item.Data, Units)
            End If

            ' Update Channel Parameters
            Dim strParam As String
            strParam = String.Format("analog_{0:00}_device", m_iChannel)
            ' The device entry is set to the custom device type on every save.
            m_cfgDriver.Parameters.Param(strParam) = Core.Strings.DriverAnalogDeviceTypeCustom
            strParam = String.Format("analog_{0:00}_data_type", m_iChannel)
            m_cfgDriver.Parameters.Param(strParam) = dtypeData.TypeString
            strParam = String.Format("analog_{0:00}_data_min", m_iChannel)
            ' Min and max are stored with three decimals in the USA numeric format regardless of
            ' the user's locale, unlike the current-culture text shown on load.
            m_cfgDriver.Parameters.Param(strParam) = Core.ExpressConvert.FloatToUsaNumericString(dblDataMin, "0.000")
            strParam = String.Format("analog_{0:00}_data_max", m_iChannel)
            m_cfgDriver.Parameters.Param(strParam) = Core.ExpressConvert.FloatToUsaNumericString(dblDataMax, "0.000")
            strParam = String.Format("analog_{0:00}_data_units", m_iChannel)
            m_cfgDriver.Parameters.Param(strParam) = unitsData.TypeString

            strParam = "analog_{0:00}_record_at_instrument_location"
            strParam = String.Format(strParam, m_iChannel)
            ' "1" for instrument location and "0" for custom, matching how Load reads the flag.
            m_cfgDriver.Parameters.Param(strParam) = Core.Eval.IIf(radLocationInstrument.Checked, "1", "0")
            ' The location is written only when Tag holds an Integer.
            If (TypeOf txtLocation.Tag Is Integer) Then
                strParam = String.Format("analog_{0:00}_location", m_iChannel)
                m_cfgDriver.Parameters.Param(strParam) = DirectCast(txtLocation.Tag, Integer).ToString
            End If
            ' Reached only when Config and its Parameters exist and every check passed; otherwise
            ' the result stays None and the dialog remains open.
            Me.DialogResult = DialogResult.OK
        End If
    End Sub


End Class
