' Shows and edits the application settings: the display unit for each measured data type,
' summation volume and method, particle density, the built-in web server, signature printing,
' startup and window behaviour, and which count datasets are shown. On load each units combo box
' is filled and tagged with its data type, then ReadProperties copies the stored values into the
' controls while m_bIsReading is set, so the change handlers those assignments raise return
' without saving. A user edit reaches one of the SaveProperty methods, most of them queued through
' BeginInvoke so the save runs after the control's own event has finished. Each save compares the
' control with the stored value, asks the current user to authenticate, puts the control back on
' refusal, and otherwise stores the value and writes a Modify log entry. Run-on-startup is applied
' by a separate admin console process and read back from the machine Run registry key.
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Properties
Imports DortaTra.DataStructures
Imports DortaTra.WinForms
Imports DortaTra.Client.Security
Imports DortaTra.Client.Viewing
Imports DataSets = DortaTra.DataStructures.DataSets
Imports DortaTra.WebServer
Imports DortaTra.Database.Extensions

Namespace Properties

    ''' <summary>
    ''' Implements IFormView so a ViewController can host the form; the view only opens for users
    ''' with Admin authority, as QueryCanShowView enforces.
    ''' </summary>
    Public Class FormViewProperties
        Inherits System.Windows.Forms.Form
        Implements IFormView

        ' Control Events
        Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

#Region " Private Fields and Enumerations "

        ' Format
        Private ReadOnly DoubleFormat As String = "0.0##########"

        ' Controllers and sub-form
        Private WithEvents m_ctlView As New ViewController(Me)
        ''' <summary>
        ''' Panel handed to the host through the TaskPanel property.
        ''' </summary>
        Private WithEvents m_frmTaskPanel As New FormPanelProperties

        ' Reading Flags
        Private m_bIsReading As Boolean = False

        ' Registry Run Key For Startup
        Const RegistryKeyAutoRun As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
        ''' <summary>
        ''' Name of the value under the machine-wide Run key whose presence ReadProperties takes to
        ''' mean the client starts with Windows; this form only reads it, and changes go through the
        ''' admin console process started in chkRunOnStartup_CheckedChanged.
        ''' </summary>
        Const RegistryValueRunOnStartup As String = "DortaTra"

#End Region

#Region " Form Events "

        ''' <summary>
        ''' Order matters: the combos must be filled and tagged before ReadProperties, which reads
        ''' each combo's DataType from Tag and selects an item by unit type ID; with empty lists no
        ''' stored selection could be shown.
        ''' </summary>
        Private Sub FormViewProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            ' Initialize controls
            InitUnitsCombo(cmbUnitsAirborneNormCounts, DortaTra.DataStructures.DataSets.DataType.CreateAirborneNormalizedParticleCountType(1.0), True)
            InitUnitsCombo(cmbUnitsLiquidNormCounts, DortaTra.DataStructures.DataSets.DataType.CreateLiquidNormalizedParticleCountType(1.0), True)
            InitUnitsCombo(cmbUnitsSampVolume, DortaTra.DataStructures.DataSets.DataTypes.SampleVolume, True)
            InitUnitsCombo(cmbUnitsSampTime, DortaTra.DataStructures.DataSets.DataTypes.SampleTime, True)
            InitUnitsCombo(cmbUnitsTemperature, DortaTra.DataStructures.DataSets.DataTypes.Temperature, True)
            ' Air velocity is the only combo listed with short unit names (bShowLongName False).
            InitUnitsCombo(cmbUnitsAirVelocity, DortaTra.DataStructures.DataSets.DataTypes.AirVelocity, False)
            InitUnitsCombo(cmbUnitsDiffPressure, DortaTra.DataStructures.DataSets.DataTypes.DiffPressure, True)
            InitUnitsCombo(cmbUnitsConductivitySensor, DortaTra.DataStructures.DataSets.DataTypes.Conductivity, True)
            ' Summation volume units reuse the sample volume data type, but the chosen unit is
            ' kept under its own integer key rather than as that type's default; see
            ' ReadUnitsProperty and SavePropertyUnits.
            InitUnitsCombo(cmbUnitsSummationVolume, DortaTra.DataStructures.DataSets.DataTypes.SampleVolume, True)
            InitUnitsCombo(cmbUnitsIAQMassConcentration, DortaTra.DataStructures.DataSets.DataType.CreateIAQMassConcentrationType(1.0), True)

            ' Window startup state
            cmbWindowStartupState.BeginUpdate()
            ' The items are the WindowState objects themselves, so ReadProperties and
            ' SavePropertyWindowState can locate one with Items.IndexOf.
            cmbWindowStartupState.Items.Clear()
            For Each state As DortaTra.Database.WindowState In DortaTra.Database.WindowState.Collection
                cmbWindowStartupState.Items.Add(state)
            Next
            cmbWindowStartupState.EndUpdate()

            ' Stored property for values
            ReadProperties()

        End Sub

        Private Sub cmbUnitsAirborneNormCounts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsAirborneNormCounts.SelectedIndexChanged

            ' Each unit handler only queues SavePropertyUnits; the new unit type ID is stored
            ' under the key given here, while the value it is compared with comes from
            ' UnitServices.GetDefault for the combo's tagged data type.
            OnSavePropertyUnits("units_concentration", cmbUnitsAirborneNormCounts, Strings.LogPropertyUnitsNormalizedAirborneCountsChanged) 'Update Log

        End Sub

        Private Sub cmbUnitsLiquidNormCounts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsLiquidNormCounts.SelectedIndexChanged

            OnSavePropertyUnits("units_liquid_normalized_counts", cmbUnitsLiquidNormCounts, Strings.LogPropertyUnitsNormalizedLiquidCountsChanged) 'Update Log

        End Sub

        Private Sub cmbUnitsSampVolume_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsSampVolume.SelectedIndexChanged

            OnSavePropertyUnits("units_sample_volume", cmbUnitsSampVolume, Strings.LogPropertyUnitsSampleVolumeChanged) 'Update Log

        End Sub

        Private Sub cmbUnitsSampTime_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsSampTime.SelectedIndexChanged

            OnSavePropertyUnits("units_sample_time", cmbUnitsSampTime, Strings.LogPropertyUnitsSampleTimeChanged) 'Update Log

        End Sub

        Private Sub cmbUnitsTemperature_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsTemperature.SelectedIndexChanged

            OnSavePropertyUnits("units_temperature", cmbUnitsTemperature, Strings.LogPropertyUnitsTemperatureChanged) 'Update Log

        End Sub

        Private Sub cmbUnitsAirVelocity_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsAirVelocity.SelectedIndexChanged

            OnSavePropertyUnits("units_air_velocity", cmbUnitsAirVelocity, Strings.LogPropertyUnitsAirVelocityChanged) 'Update Log

        End Sub

        Private Sub cmbUnitsDiffPressure_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsDiffPressure.SelectedIndexChanged

            OnSavePropertyUnits("units_diff_pressure", cmbUnitsDiffPressure, Strings.LogPropertyUnitsDiffPressureChanged) 'Update Log

        End Sub

        Private Sub cmbUnitsConductivitySensor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsConductivitySensor.SelectedIndexChanged

            OnSavePropertyUnits("units_conductivity_sensor", cmbUnitsConductivitySensor, Strings.LogPropertyUnitsConductivitySensorChanged) 'Update Log

        End Sub

        Private Sub cmbUnitsIAQMassConcentration_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsIAQMassConcentration.SelectedIndexChanged

            OnSavePropertyUnits("units_iaq_mass_concentration", cmbUnitsIAQMassConcentration, Strings.LogPropertyUnitsIAQMassConcentrationChanged) 'Update Log

        End Sub

        Private Sub cmbUnitsSummationVolume_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnitsSummationVolume.SelectedIndexChanged

            ' The summation unit key is the one that SavePropertyUnits and ReadUnitsProperty treat
            ' as a raw integer unit type ID, so this string must match theirs exactly.
            OnSavePropertyUnits("summation_volume_unit", cmbUnitsSummationVolume, Strings.LogPropertySummationVolumeUnitChanged) 'Update Log

        End Sub

        Private Sub txtBoxParticleDensity_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtboxParticleDensity.LostFocus

            Dim strParticleDensity As String
            Dim particleDensity As Double = 0
            ' The range is inclusive: 0.1 and 1000 are accepted, while 0.09, 1000.5 or text that
            ' does not parse such as "abc" fail. Only a value that passes is queued for saving.
            If Double.TryParse(DirectCast(sender, TextBox).Text, particleDensity) AndAlso particleDensity >= 0.1 And particleDensity <= 1000 Then
                ' Valid value
                OnSavePropertyText("particle_density", txtboxParticleDensity, Strings.LogPropertyConstantParticleDensityChanged) 'Update Log
                Return
            End If

            ' Invalid value
            System.Windows.Forms.MessageBox.Show("Invalid particle density value. Please enter a valid value.")
            ' On invalid input the stored density, or 2.5 if none is stored, goes back into the
            ' box; nothing is saved or logged.
            strParticleDensity = PropertyManager.Get("particle_density", 2.5).ToString
            txtboxParticleDensity.Text = strParticleDensity

        End Sub

        Private Sub txtBoxSummationVolume_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtboxSumVolume.LostFocus

            ' Summation volume has no range check here; SavePropertyText only rejects text that
            ' will not parse as a Double.
            OnSavePropertyText("summation_volume", txtboxSumVolume, Strings.LogPropertySummationVolumeChanged) 'Update Log

        End Sub

        Private Sub chkWebServerEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkWebServerEnabled.CheckedChanged

            SavePropertyBool("web_server_enabled", chkWebServerEnabled, Strings.LogPropertyWebServerEnabledChanged) 'Update Log
            ' RestartServer runs after SavePropertyBool returns on every change event, whether the
            ' value was stored, already matched, or was reverted after failed authentication.
            DortaTraWebServer.RestartServer()
        End Sub

        Private Sub txtboxWebServerPort_LostFocus(sender As Object, e As EventArgs) Handles txtboxWebServerPort.Leave

            ' Saved directly rather than through BeginInvoke; the Integer fallback 5000 selects
            ' SavePropertyText's integer path, so text such as "80a" puts the stored port back in
            ' the box.
            SavePropertyText(Of Integer)("web_server_port", txtboxWebServerPort, Strings.LogPropertyWebServerPortChanged, 5000) 'Update Log
            DortaTraWebServer.RestartServer()
        End Sub

        Private Sub radioButtonSummationMethod_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioBtnSumRolling.CheckedChanged

            ' Only the rolling button is watched and its Checked state alone is stored, so Block
            ' is kept as Rolling unchecked.
            OnSavePropertyRadioButton("summation_method_rolling", radioBtnSumRolling, Strings.LogPropertySummationMethodRolling) 'Update Log

        End Sub

        Private Sub chkSignEnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSignEnable.CheckedChanged

            ' Runs before the save so the print-name option follows the signature-line box even
            ' when the change comes from ReadProperties or from a revert, both of which
            ' SavePropertyBool ignores.
            chkSignPrintName.Enabled = chkSignEnable.Checked
            SavePropertyBool("signature_show_line", chkSignEnable, Strings.LogPropertySignatureEnableChanged) 'Update Log

        End Sub

        Private Sub chkCumulativeCounts_CheckedChanged(sender As Object, e As EventArgs) Handles chkCumulativeCounts.CheckedChanged

            ' Each dataset checkbox maps to one boolean key; ReadProperties shows all of them as
            ' True when nothing is stored.
            SavePropertyBool("dataset_cumulative_counts_enable", chkCumulativeCounts, Strings.LogPropertyCumulativeCountsEnableChanged) 'Update Log

        End Sub

        Private Sub chkNormalizedCounts_CheckedChanged(sender As Object, e As EventArgs) Handles chkNormalizedCounts.CheckedChanged

            SavePropertyBool("dataset_normalized_counts_enable", chkNormalizedCounts, Strings.LogPropertyNormalizedCountsEnableChanged) 'Update Log

        End Sub

        Private Sub chkDifferentialCounts_CheckedChanged(sender As Object, e As EventArgs) Handles chkDifferentialCounts.CheckedChanged

            SavePropertyBool("dataset_differential_counts_enable", chkDifferentialCounts, Strings.LogPropertyDifferentialCountsEnableChanged) 'Update Log

        End Sub

        Private Sub chkSummationCounts_CheckedChanged(sender As Object, e As EventArgs) Handles chkSummationCounts.CheckedChanged
            SavePropertyBool("dataset_summation_counts_enable", chkSummationCounts, Strings.LogPropertySummationCountsEnableChanged)
        End Sub

        Private Sub chkIAQMassConcentration_CheckedChanged(sender As Object, e As EventArgs) Handles chkIAQMassConcentration.CheckedChanged

            SavePropertyBool("dataset_IAQ_counts_enable", chkIAQMassConcentration, Strings.LogPropertyIAQMassConcentrationEnableChanged) 'Update Log

        End Sub

        Private Sub chkSignPrintName_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSignPrintName.CheckedChanged

            SavePropertyBool("signature_show_name", chkSignPrintName, Strings.LogPropertySignaturePrintUserNameChanged)  'Update Log

        End Sub

        Private Sub chkRunOnStartup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRunOnStartup.CheckedChanged

            Dim proc As Process = Nothing
            Dim sReason As String
            Dim bSuccess As Boolean = False

            ' Check state
            If m_bIsReading Then Return

            ' Authenticate user
            If Not SecurityWindowServices.AuthenticateCurrentUser() Then

                ' Reset value and exit
                m_bIsReading = True
                ' Flipping the box back raises CheckedChanged again; with the flag set, that
                ' nested call returns at the top instead of asking to authenticate again.
                chkRunOnStartup.Checked = Not chkRunOnStartup.Checked
                m_bIsReading = False
                Return

            End If

            Try
                ' The setting is applied by DortaTra.AdminConsole.exe from the application folder,
                ' run with a hidden window and given /AutoRunClientEnabled=true or false to match
                ' the box.
                proc = Process.Start(New ProcessStartInfo With {.FileName = IO.Path.Combine(Application.StartupPath, "DortaTra.AdminConsole.exe"), _
                                                                .Arguments = "/AutoRunClientEnabled=" & (Eval.IIf(chkRunOnStartup.Checked, "true", "false")), _
                                                                .WindowStyle = ProcessWindowStyle.Hidden})
                ' Waits at most 10 seconds; if the console is still running, reading ExitCode
                ' throws, and the Catch treats that as failure so the box is reset.
                proc.WaitForExit(10000)
                ' Only exit code 0 counts as success.
                bSuccess = (proc.ExitCode = 0)

            Catch
                ' Any exception while starting or waiting, such as a missing executable, ends here
                ' as failure.
                bSuccess = False

            Finally
                ' Disposes the Process object on every path; disposing does not stop the console
                ' process.
                If proc IsNot Nothing Then proc.Dispose()

            End Try

            ' Check for success
            '    - Save error to the log if needed
            If Not bSuccess Then

                ' Set reason message
                sReason = Strings.ErrorPropertyNeedHigherWindowsPermissionToModify

                ' Display the error message and exit
                MessageBox.Show(sReason, WinForms.MessageBoxType.Exclamation)

                ' Reset value and exit
                m_bIsReading = True
                ' The error message is shown before the box is flipped back, again under the flag
                ' so the nested CheckedChanged returns at once.
                chkRunOnStartup.Checked = Not chkRunOnStartup.Checked
                m_bIsReading = False
                Return

            End If

            ' Log change
            sReason = Strings.LogPropertyRunAppOnWindowsStartupChanged
            ' The log argument is 1 when enabled and -1 when disabled, the same convention as
            ' SavePropertyBool.
            sReason = String.Format(sReason, Eval.IIf(chkRunOnStartup.Checked, 1, -1))
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sReason, False)

        End Sub

        Private Sub chkHideWhenMinimized_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHideWhenMinimized.CheckedChanged

            SavePropertyBool("window_hide_when_minimized", chkHideWhenMinimized, Strings.LogPropertyWindowHideWhenMinimizedChanged)  'Update Log

        End Sub

        Private Sub chkPromptOnExit_CheckedChanged(sender As Object, e As EventArgs) Handles chkPromptOnExit.CheckedChanged

            SavePropertyBool("prompt_user_on_exit", chkPromptOnExit, Strings.LogPropertyPromptUserOnExitChanged)  'Update Log

        End Sub

        Private Sub cmbWindowStartupState_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbWindowStartupState.SelectedIndexChanged

            ' Queued like the unit combos so the save runs after this event;
            ' SaveComboBoxPropertyHandler is reused because SavePropertyWindowState takes the same
            ' three parameters.
            cmbWindowStartupState.BeginInvoke(New SaveComboBoxPropertyHandler(AddressOf SavePropertyWindowState), New Object() {"window_startup_state", cmbWindowStartupState, Strings.LogPropertyWindowStartupStateChanged}) 'Update Log

        End Sub

        ''' <summary>
        ''' Once the view is shown, UpdateCommand is raised for New, Setup, Delete, Save As, Print
        ''' and Print Preview, each with False, for the host to apply to its commands.
        ''' </summary>
        Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView

            ' New
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.New, False))

            ' Setup
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, False))

            ' Delete
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, False))

            ' Save As
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, False))

            ' Print
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, False))

            ' Print Preview
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, False))

        End Sub

        Private Sub m_ctlView_QueryCanShowView(ByVal sender As Object, ByVal e As EventArgsViewLinkCanShow) Handles m_ctlView.QueryCanShowView

            ' Check security
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.Admin) AndAlso e IsNot Nothing Then
                ' Users without Admin authority get CanShow set to False; a Nothing argument is
                ' left alone.
                e.CanShow = False
            End If

        End Sub

#End Region

#Region " IFormView implementation "

        Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
            Get
                ' The controller is created with this form when the field initialises, so it
                ' exists before Load runs.
                Return m_ctlView
            End Get
        End Property

        Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormView.Form
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
            Get
                Return m_frmTaskPanel
            End Get
        End Property

#End Region

#Region " Read / Write Properties and Initialize"

        ''' <summary>
        ''' Fills ctrl with the units UnitServices lists for typeData, each as a ComboBoxItem
        ''' showing the long or short unit name and carrying the unit type ID as its data. If no
        ''' collection comes back the list stays empty and later reads select nothing.
        ''' </summary>
        Private Sub InitUnitsCombo(ByVal ctrl As ComboBox, ByVal typeData As DortaTra.DataStructures.DataSets.DataType, ByVal bShowLongName As Boolean)

            Dim units As DortaTra.DataStructures.DataSets.UnitCollection
            Dim u As DortaTra.DataStructures.DataSets.Units
            Dim name As String

            If ctrl Is Nothing Then Return
            ' Tag is set before the units are loaded, even when none are found, so the later
            ' DirectCast of Tag in ReadUnitsProperty and SavePropertyUnits always finds the
            ' DataType.
            ctrl.Tag = typeData

            ' Initialize control
            ctrl.BeginUpdate()
            ctrl.Items.Clear()

            ' Load units
            units = DortaTra.Database.DataSets.UnitServices.DataTypeUnits(typeData)

            If units IsNot Nothing Then
                For Each unit As Object In units
                    u = DirectCast(unit, DortaTra.DataStructures.DataSets.Units)
                    name = If(bShowLongName, u.NameLong, u.NameShort)
                    ctrl.Items.Add(New ComboBoxItem(name, u.TypeID))
                Next
            End If

            ' End initialize control
            ctrl.EndUpdate()

        End Sub

        ''' <summary>
        ''' Copies every stored setting into its control and must run after InitUnitsCombo and the
        ''' window-state list are filled. m_bIsReading stays True throughout so the CheckedChanged
        ''' handlers these assignments raise return early without authenticating or saving.
        ''' </summary>
        Private Sub ReadProperties()

            ' Begin read flag
            m_bIsReading = True

            ' Units
            ReadUnitsProperty(cmbUnitsAirborneNormCounts)
            ' Setting SelectedIndex queues a SavePropertyUnits call through BeginInvoke; it runs
            ' after this method has cleared m_bIsReading, so what keeps it from saving is that the
            ' selected unit equals the stored one.
            ReadUnitsProperty(cmbUnitsLiquidNormCounts)
            ReadUnitsProperty(cmbUnitsSampVolume)
            ReadUnitsProperty(cmbUnitsSampTime)
            ReadUnitsProperty(cmbUnitsTemperature)
            ReadUnitsProperty(cmbUnitsAirVelocity)
            ReadUnitsProperty(cmbUnitsDiffPressure)
            ReadUnitsProperty(cmbUnitsConductivitySensor)
            ReadUnitsProperty(cmbUnitsIAQMassConcentration)
            ' Only the summation volume combo is read through a property key; the others select
            ' their data type's default unit.
            ReadUnitsProperty(cmbUnitsSummationVolume, "summation_volume_unit", DortaTra.DataStructures.DataSets.UnitTypeID.Liters)

            ' Display most recent saved summation volume
            Dim summationVolume As String = PropertyManager.Get("summation_volume", 1.0).ToString(DoubleFormat)
            ' DoubleFormat always shows at least one decimal, so a stored 1 appears as "1.0";
            ' SavePropertyText formats the stored value the same way, so an unedited box compares
            ' equal and is not saved.
            txtboxSumVolume.Text = summationVolume

            Dim summationRolling As Boolean = PropertyManager.Get("summation_method_rolling", True)
            radioBtnSumRolling.Checked = summationRolling
            ' Both buttons are set explicitly from the one boolean, which falls back to rolling.
            radioBtnSumBlock.Checked = Not summationRolling

            ' Display particle density
            Dim particleDensity As String = PropertyManager.Get("particle_density", 2.5).ToString(DoubleFormat)
            txtboxParticleDensity.Text = particleDensity

            ' Web Server
            chkWebServerEnabled.Checked = PropertyManager.Get("web_server_enabled", True)
            ' The port is shown with plain ToString, the same form SavePropertyText's Integer path
            ' compares against.
            txtboxWebServerPort.Text = PropertyManager.Get("web_server_port", 5000).ToString

            ' Signature
            chkSignEnable.Checked = PropertyManager.Get("signature_show_line", True)
            chkSignPrintName.Checked = PropertyManager.Get("signature_show_name", False)

            ' Startup
            chkRunOnStartup.Checked = False
            ' The box starts unchecked and is checked only if the Run key opens and holds the
            ' value; a registry error is sent to diagnostics and leaves it unchecked.
            Try
                Dim keyRun As Microsoft.Win32.RegistryKey
                keyRun = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegistryKeyAutoRun)

                If keyRun IsNot Nothing AndAlso (keyRun.GetValue(RegistryValueRunOnStartup) IsNot Nothing) Then chkRunOnStartup.Checked = True

            Catch ex As Exception
                Logging.DiagnosticServices.Log(ex)

            End Try

            chkHideWhenMinimized.Checked = PropertyManager.Get("window_hide_when_minimized", False)
            chkPromptOnExit.Checked = PropertyManager.Get("prompt_user_on_exit", True)

            Dim windowStartupState As DortaTra.Database.WindowState = DortaTra.Database.WindowState.Normal
            ' The startup state is kept as an invariant string with Normal as fallback; if it does
            ' not parse or is not among the listed states, the combo selection is left as it was.
            Dim startupState As String = PropertyManager.Get("window_startup_state", windowStartupState.ToInvariantString())


            If DortaTra.Database.WindowState.TryParseInvariant(startupState, windowStartupState) Then
                Dim index As Integer = cmbWindowStartupState.Items.IndexOf(windowStartupState)

                If index >= 0 Then cmbWindowStartupState.SelectedIndex = index
            End If

            ' Dataset show types
            chkCumulativeCounts.Checked = PropertyManager.Get("dataset_cumulative_counts_enable", True)
            chkNormalizedCounts.Checked = PropertyManager.Get("dataset_normalized_counts_enable", True)
            chkDifferentialCounts.Checked = PropertyManager.Get("dataset_differential_counts_enable", True)
            chkSummationCounts.Checked = PropertyManager.Get("dataset_summation_counts_enable", True)
            chkIAQMassConcentration.Checked = PropertyManager.Get("dataset_IAQ_counts_enable", True)

            ' End read flag
            m_bIsReading = False

        End Sub

        ''' <summary>
        ''' Selects the combo item for the unit currently in force: for the summation volume key,
        ''' the integer stored under that key; for any other combo, UnitServices.GetDefault for its
        ''' tagged data type. A unit not found in the list leaves the selection unchanged.
        ''' </summary>
        Private Sub ReadUnitsProperty(ByVal ctrl As ComboBox, Optional ByVal propertyKey As String = "", Optional ByVal defaultUnit As DortaTra.DataStructures.DataSets.UnitTypeID = 0)

            Dim typeData As DortaTra.DataStructures.DataSets.DataType
            Dim defUnit As DortaTra.DataStructures.DataSets.Units
            Dim idx As Integer

            ' Validate control exists
            If ctrl Is Nothing Then Return

            ' Get control's data type
            typeData = DirectCast(ctrl.Tag, DortaTra.DataStructures.DataSets.DataType)

            ' Get unit
            If propertyKey.Equals("summation_volume_unit") Then
                ' Summation volume unit is stored as an integer unit type ID with MetersCubed when none is
                ' stored; SavePropertyUnits uses the same fallback, so the two must change
                ' together.
                Dim unitvalue As Integer = DortaTra.DataStructures.DataSets.UnitTypeID.MetersCubed
                unitvalue = PropertyManager.Get(propertyKey, unitvalue)
                defUnit = New DortaTra.DataStructures.DataSets.Units(DortaTra.Database.DataSets.UnitServices.TypeIDToTypeString(CType(unitvalue, DortaTra.DataStructures.DataSets.UnitTypeID)))
            Else
                ' Get default unit
                defUnit = DortaTra.Database.DataSets.UnitServices.GetDefault(typeData)

            End If


            ' The lookup is by unit type ID, the value InitUnitsCombo put in each ComboBoxItem.
            idx = ComboBoxItem.FindItem(defUnit.TypeID, ctrl)

            ' Find default unit in control
            If idx >= 0 Then
                ctrl.SelectedIndex = idx
            End If

        End Sub

        ''' <summary>
        ''' Shared save path for checkboxes, called directly from CheckedChanged. It skips while
        ''' reading, skips when the stored value already equals the box, then authenticates, stores
        ''' and logs with 1 for True and -1 for False. Passing the new value as Get's fallback means
        ''' a key with nothing stored reads back equal when Get returns that fallback, so nothing is
        ''' saved or logged.
        ''' </summary>
        Private Sub SavePropertyBool(ByVal sPropKey As String, ByVal ctrl As CheckBox, ByVal sLogFormatMessage As String)

            Dim bNewValue As Boolean
            Dim sReason As String

            ' Check Fields
            If ctrl Is Nothing OrElse sPropKey Is Nothing OrElse sLogFormatMessage Is Nothing OrElse sPropKey.Length <= 0 OrElse sLogFormatMessage.Length <= 0 Then Return

            ' Check if reading property
            If m_bIsReading Then Return

            ' Force checkbox to boolean
            bNewValue = ctrl.Checked

            ' Check for new value
            If PropertyManager.Get(sPropKey, bNewValue) = bNewValue Then Return

            ' Authenticate user
            If Not SecurityWindowServices.AuthenticateCurrentUser() Then

                ' Reset value and exit
                m_bIsReading = True
                ' Reverting raises CheckedChanged again; with the flag set, that nested call
                ' returns at once.
                ctrl.Checked = Not ctrl.Checked
                m_bIsReading = False
                Return

            End If

            ' Set the new value
            If Not PropertyManager.Set(sPropKey, bNewValue) Then Return

            ' Log
            sReason = String.Format(sLogFormatMessage, Eval.IIf(bNewValue, 1, -1))
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sReason, False)

        End Sub

        ''' <summary>
        ''' Defers SavePropertyUnits with BeginInvoke so it runs on the UI thread after the
        ''' SelectedIndexChanged handler returns; the argument array must match
        ''' SaveComboBoxPropertyHandler in count and order, or the queued call throws when it runs.
        ''' </summary>
        Private Sub OnSavePropertyUnits(ByVal sPropKey As String, ByVal ctrl As ComboBox, ByVal sLogFormatMessage As String)
            If ctrl Is Nothing Then Return
            ctrl.BeginInvoke(New SaveComboBoxPropertyHandler(AddressOf SavePropertyUnits), New Object() {sPropKey, ctrl, sLogFormatMessage})
        End Sub

        ''' <summary>
        ''' Maps each text box key to its Double fallback, 2.5 for particle density and 1.0 for
        ''' summation volume, and queues SavePropertyText(Of Double); any other key throws, so a new
        ''' text setting needs its own case here.
        ''' </summary>
        Private Sub OnSavePropertyText(ByVal sPropKey As String, ByVal ctrl As System.Windows.Forms.TextBox, ByVal sLogFormatMessage As String)

            ' Validate control
            If ctrl Is Nothing Then Return

            ' Save property
            Select Case sPropKey
                Case "particle_density"
                    ctrl.BeginInvoke(New SaveTextBoxPropertyHandler(Of Double)(AddressOf SavePropertyText(Of Double)), New Object() {sPropKey, ctrl, sLogFormatMessage, 2.5})
                Case "summation_volume"
                    ctrl.BeginInvoke(New SaveTextBoxPropertyHandler(Of Double)(AddressOf SavePropertyText(Of Double)), New Object() {sPropKey, ctrl, sLogFormatMessage, 1.0})
                Case Else
                    Throw New Exception("Error: Control " & ctrl.Name & " doesn't have a valid code path to save the value.")
            End Select

        End Sub

        Private Sub OnSavePropertyRadioButton(ByVal sPropKey As String, ByVal ctrl As RadioButton, ByVal sLogFormatMessage As String)
            If ctrl Is Nothing Then Return
            ' Queued the same way as the unit combos, with the array matching
            ' SaveRadioButtonPropertyHandler.
            ctrl.BeginInvoke(New SaveRadioButtonPropertyHandler(AddressOf SavePropertyRadioButton), New Object() {sPropKey, ctrl, sLogFormatMessage})
        End Sub

        ''' <summary>
        ''' Compares the selected unit with the one in force; if they differ and the user
        ''' authenticates, it stores the selected unit type ID as an integer under sPropKey and logs
        ''' the old then the new short unit name. On refusal the combo is moved back to the current
        ''' unit.
        ''' </summary>
        Private Sub SavePropertyUnits(ByVal sPropKey As String, ByVal ctrl As ComboBox, ByVal sLogFormatMessage As String)

            Dim selUnit As ComboBoxItem
            Dim selTypeID As DortaTra.DataStructures.DataSets.UnitTypeID
            Dim newUnit As DortaTra.DataStructures.DataSets.Units
            Dim curUnit As DortaTra.DataStructures.DataSets.Units
            Dim sReason As String

            ' Check fields
            If sPropKey Is Nothing OrElse ctrl Is Nothing OrElse sLogFormatMessage Is Nothing OrElse sPropKey.Length <= 0 OrElse sLogFormatMessage.Length <= 0 Then Return

            ' Is reading property
            If m_bIsReading Then Return

            ' Selected unit
            If ctrl.SelectedItem Is Nothing Then Return
            selUnit = DirectCast(ctrl.SelectedItem, ComboBoxItem)

            ' Validate selected unit
            If selUnit Is Nothing Then Exit Sub
            ' The item data is the UnitTypeID that InitUnitsCombo stored.
            selTypeID = DirectCast(selUnit.Data, DortaTra.DataStructures.DataSets.UnitTypeID)

            ' Get selected unit
            newUnit = New DortaTra.DataStructures.DataSets.Units(DortaTra.Database.DataSets.UnitServices.TypeIDToTypeString(selTypeID))

            ' Get current unit
            Dim sumVolumeUnit As Integer

            ' Follows the same branch as ReadUnitsProperty, so the unit read back on the next load
            ' is the one compared here.
            If sPropKey.Equals("summation_volume_unit") Then
                sumVolumeUnit = DortaTra.DataStructures.DataSets.UnitTypeID.MetersCubed
                sumVolumeUnit = PropertyManager.Get(sPropKey, sumVolumeUnit)
                curUnit = New DortaTra.DataStructures.DataSets.Units(DortaTra.Database.DataSets.UnitServices.TypeIDToTypeString(CType(sumVolumeUnit, DortaTra.DataStructures.DataSets.UnitTypeID)))
            Else
                curUnit = DortaTra.Database.DataSets.UnitServices.GetDefault(DirectCast(ctrl.Tag, DortaTra.DataStructures.DataSets.DataType))
            End If

            ' Check for new value
            If Not newUnit.Equals(curUnit) Then

                ' Authenticate user
                If Not SecurityWindowServices.AuthenticateCurrentUser() Then

                    ' Set value and exit
                    m_bIsReading = True
                    ' The change this reset raises queues another save; it runs after the flag is
                    ' cleared but finds the selection equal to the stored unit and ends without
                    ' saving.
                    ctrl.SelectedIndex = ComboBoxItem.FindItem(curUnit.TypeID, ctrl)
                    m_bIsReading = False
                    Return

                End If

                ' Set the new value
                If Not PropertyManager.Set(sPropKey, CInt(selTypeID)) Then Return

                ' Log
                sReason = String.Format(sLogFormatMessage, curUnit.NameShort, newUnit.NameShort)
                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sReason, False)
            End If

        End Sub

        ''' <summary>
        ''' Reads the new state from cmbWindowStartupState and the old one from its stored invariant
        ''' string, with Normal as fallback. If they differ and the user authenticates, it stores
        ''' the new state's invariant string and logs both states through ToString.
        ''' </summary>
        Private Sub SavePropertyWindowState(ByVal sPropKey As String, ByVal ctrl As ComboBox, ByVal sLogResKey As String)

            Dim newValue As DortaTra.Database.WindowState
            Dim oldValue As DortaTra.Database.WindowState
            Dim strCurrentValue As String

            ' Check fields
            If sPropKey Is Nothing OrElse ctrl Is Nothing OrElse sLogResKey Is Nothing OrElse sPropKey.Length <= 0 OrElse sLogResKey.Length <= 0 Then Return

            ' Is reading property
            If m_bIsReading Then Return

            ' Validate selected unit
            If ctrl.SelectedItem Is Nothing Then Exit Sub

            ' Selected value
            newValue = DirectCast(cmbWindowStartupState.SelectedItem, DortaTra.Database.WindowState)

            ' Current value
            oldValue = DortaTra.Database.WindowState.Normal
            strCurrentValue = PropertyManager.Get(sPropKey, oldValue.ToInvariantString())
            DortaTra.Database.WindowState.TryParseInvariant(strCurrentValue, oldValue)

            ' Check for new value
            If Not newValue.Equals(oldValue) Then

                ' Authenticate user
                If Not SecurityWindowServices.AuthenticateCurrentUser() Then

                    ' Set value and exit
                    m_bIsReading = True
                    ' Items.IndexOf finds the stored state by equality among the WindowState items
                    ' loaded in FormViewProperties_Load.
                    ctrl.SelectedIndex = ctrl.Items.IndexOf(oldValue)
                    m_bIsReading = False
                    Return

                End If

                ' Set the new value
                If Not PropertyManager.Set(sPropKey, newValue.ToInvariantString()) Then Return

                ' Log
                strCurrentValue = String.Format(sLogResKey, oldValue.ToString(), newValue.ToString())
                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, strCurrentValue, False)
            End If

        End Sub

        ''' <summary>
        ''' Generic over the fallback's type, but only Integer and Double are handled and any other
        ''' type throws. The box text is compared with the stored value rendered as text, using
        ''' DoubleFormat for Double: with 1 stored, shown as "1.0", typing "3" differs, parses to
        ''' 3.0, is saved and logs "1.0" then "3". Text that does not parse, such as "x", puts the
        ''' old text back without asking for authentication.
        ''' </summary>
        Private Sub SavePropertyText(Of T)(ByVal sPropKey As String, ByVal ctrl As System.Windows.Forms.TextBox, ByVal sLogFormatMessage As String, ByVal defaultValue As T)
            Dim newVal As String
            Dim oldVal As String
            Dim newVal_ As Double
            Dim newIntegerValue As Integer
            Dim defVal As Object = defaultValue
            Dim bIsValid As Boolean = True
            Dim sReason As String

            ' Check Fields
            If sPropKey Is Nothing OrElse ctrl Is Nothing OrElse ctrl.Text Is Nothing OrElse sLogFormatMessage Is Nothing OrElse sPropKey.Length <= 0 OrElse sLogFormatMessage.Length <= 0 Then Return

            ' Check if reading property
            If m_bIsReading Then Return

            ' Get current value
            newVal = ctrl.Text

            ' Get old value
            If TypeOf (defaultValue) Is Integer Then
                oldVal = PropertyManager.Get(sPropKey, CType(defVal, Integer)).ToString()
                ' Compare format
                If Not Integer.TryParse(newVal, newIntegerValue) Then
                    bIsValid = False
                End If
            ElseIf TypeOf (defaultValue) Is Double Then
                oldVal = PropertyManager.Get(sPropKey, CType(defVal, Double)).ToString(DoubleFormat)
                ' Compare format
                If Not Double.TryParse(newVal, newVal_) Then
                    bIsValid = False
                End If
            Else
                Throw New Exception("Error: Control " & ctrl.Name & " doesn't have a valid code path to save the value.")
            End If
            If Not newVal.Equals(oldVal) Then

                ' Authenticate user
                If Not bIsValid OrElse Not SecurityWindowServices.AuthenticateCurrentUser() Then

                    ' Set value and exit
                    m_bIsReading = True
                    ' Puts back the stored value's text, formatted as in the comparison above.
                    ctrl.Text = oldVal
                    m_bIsReading = False
                    Return

                End If

                ' The parsed number is stored, not the typed text, so a typed "3" in a Double box
                ' is shown as "3.0" on the next read.
                If TypeOf (defaultValue) Is Integer Then
                    ' Set the new value
                    If Not PropertyManager.Set(sPropKey, newIntegerValue) Then Return
                ElseIf TypeOf (defaultValue) Is Double Then
                    ' Set the new value
                    If Not PropertyManager.Set(sPropKey, newVal_) Then Return
                End If

                ' Log
                sReason = String.Format(sLogFormatMessage, oldVal, newVal)
                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sReason, False)
            End If

        End Sub

        ''' <summary>
        ''' Stores the button's Checked state as the string "1" or "0". The old value is read as a
        ''' string with fallback "1", so any stored text other than "1" counts as False; the log
        ''' gets "True" or "False" from Boolean.ToString.
        ''' </summary>
        Private Sub SavePropertyRadioButton(ByVal sPropKey As String, ByVal ctrl As RadioButton, ByVal sLogFormatMessage As String)

            Dim newVal As Boolean
            Dim oldVal As Boolean
            Dim sReason As String

            If sPropKey Is Nothing OrElse ctrl Is Nothing OrElse sLogFormatMessage Is Nothing OrElse sPropKey.Length <= 0 OrElse sLogFormatMessage.Length <= 0 Then Return
            If m_bIsReading Then Return
            If ctrl.Text Is Nothing Then Return

            newVal = ctrl.Checked
            oldVal = Eval.IIf(PropertyManager.Get(sPropKey, "1").Equals("1"), True, False)
            If Not newVal.Equals(oldVal) Then

                ' Authenticate user
                If Not SecurityWindowServices.AuthenticateCurrentUser() Then

                    ' Set value and exit
                    m_bIsReading = True
                    ctrl.Checked = oldVal
                    m_bIsReading = False
                    Return

                End If

                ' Update property
                If Not PropertyManager.Set(sPropKey, Eval.IIf(newVal, "1", "0")) Then Return

                ' Log
                sReason = String.Format(sLogFormatMessage, oldVal.ToString(), newVal.ToString())
                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sReason, False)

            End If

        End Sub


        ''' <summary>
        ''' Delegates for the BeginInvoke calls; each matches the parameters of the save method it
        ''' wraps, and the object arrays queued with them must agree in count, order and type.
        ''' </summary>
        Private Delegate Sub SaveComboBoxPropertyHandler(ByVal sPropKey As String, ByVal ctrl As ComboBox, ByVal sLogResKey As String)
        Private Delegate Sub SaveRadioButtonPropertyHandler(ByVal sPropKey As String, ByVal ctrl As RadioButton, ByVal sLogResKey As String)
        ''' <summary>
        ''' Generic so that the fallback value reaches SavePropertyText(Of T) with its own type,
        ''' which picks the Integer or Double path.
        ''' </summary>
        Private Delegate Sub SaveTextBoxPropertyHandler(Of T)(ByVal sPropKey As String, ByVal ctrl As System.Windows.Forms.TextBox, ByVal sLogResKey As String, ByVal defaultValue As T)

#End Region

    End Class

End Namespace
