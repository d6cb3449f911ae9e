' Edits the settings of one real-time sampling driver: sample volume and unit, number of cycles
' and hold time between cycles. The caller sets Config and InstrumentContact before showing the
' form. Load fills the controls from the driver's parameters. Every edit reruns UpdateSampleTime,
' which validates the inputs and shows the per-cycle and total sample times. OK runs the same
' check again and writes the values back into the parameters.
Imports DortaTra.DataStructures
Imports DortaTra.Database
Imports DortaTra.DataStructures.Instrumentation.Drivers

Namespace DataCollection.RealTime
Public Class FormSetupDriverLorledorActiveCountSampler
    Implements IFormSetupDriver

    ''' <summary>
    ''' Driver whose Parameters are read on load and overwritten on OK; Load aborts the dialog when
    ''' it is Nothing.
    ''' </summary>
    Dim m_cfgDriver As ConfigDriver = Nothing ' configuration we want to setup
    Dim m_cfgContact As ConfigInstrumentContact = Nothing

    ''' <summary>
    ''' True while Load fills the controls. Setting their text raises the change handlers, and
    ''' UpdateSampleTime returns at once during that time instead of validating a half-filled form.
    ''' </summary>
    Dim m_initialization As Boolean = False

    Private Sub FormSetupDriverLorledorActiveCount_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If m_cfgDriver Is Nothing Then
            Me.DialogResult = DialogResult.Abort
            Return
        End If


        m_initialization = True

        Dim sampleVolumeStr As String
        Dim sampleVolume As Single

        ' if m_cfgDriver is OK - all parameters should exist

        sampleVolumeStr = m_cfgDriver.Parameters.Param("sample_volume")
        ' An empty parameter falls back to a volume of 1, and text that fails to parse also gives
        ' 1. The other parameters below follow the same default-then-parse pattern.
        If Not (sampleVolumeStr.Length > 0) Then
            sampleVolumeStr = (1.0F).ToString()
        End If
        Try
            sampleVolume = Single.Parse(sampleVolumeStr)
        Catch e1 As Exception
            sampleVolume = 1.0F
        End Try

        txtSampleVolume.Text = sampleVolume.ToString()


        Dim holdTimeInSeconds As Integer = 0
        Dim holdTimeStr As String = m_cfgDriver.Parameters.Param("hold_time")
        If Not (holdTimeStr.Length > 0) Then
            holdTimeStr = (0).ToString()
        End If
        Try
            holdTimeInSeconds = Integer.Parse(holdTimeStr)
        Catch e1 As Exception
            holdTimeInSeconds = 0
        End Try

        ' Hold time is stored as whole seconds and shown as a time of day on a fixed date. For
        ' example, 3723 becomes 01:02:03.
        dtpHoldTime.Value = New DateTime(2000, 1, 1).Add(New TimeSpan(0, 0, holdTimeInSeconds))


        Dim numberOfCycles As Integer = 1
        Dim numberOfCyclesStr As String = m_cfgDriver.Parameters.Param("number_of_cycles")
        If Not (numberOfCyclesStr.Length > 0) Then
            numberOfCyclesStr = (1).ToString()
        End If
        Try
            numberOfCycles = Integer.Parse(numberOfCyclesStr)
        Catch e1 As Exception
            numberOfCycles = 1
        End Try

        txtNumberOfCycles.Text = numberOfCycles.ToString()

        ' Loading unit
        Dim Strunit As String = m_cfgDriver.Parameters.Param("sample_volume_unit")
        ' The unit is stored as a combo index. An empty value, or one equal to the key name
        ' itself, selects the first entry.
        If Strunit = "sample_volume_unit" Or Strunit = "" Then
            cmbBoxSampleVolumeUnits.SelectedIndex = 0
        Else
            cmbBoxSampleVolumeUnits.SelectedIndex = Integer.Parse(Strunit)
        End If

        m_initialization = False


        ' Runs after the flag is cleared so the handlers really validate and update the labels.
        ' The handler is called directly so its enabling and resetting happen even if the Checked
        ' value did not change.
        If numberOfCycles > 1 Then
            radioBtnMultipleSamples.Checked = True
            radioBtnSingleSample.Checked = False
            radioBtnMultipleSamples_CheckedChanged(Me, Nothing)
            UpdateSampleTime()
        Else
            radioBtnSingleSample.Checked = True
            radioBtnMultipleSamples.Checked = False
            radioBtnSingleSample_CheckedChanged(Me, Nothing)
        End If

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Keeps the form open unless every check below passes.
        Me.DialogResult = DialogResult.None
        If m_cfgDriver IsNot Nothing AndAlso m_cfgContact IsNot Nothing Then
            ' Options cannot change while the contact is connected and sampling, so the dialog
            ' stays open with an error.
            If m_cfgContact.RACConnected AndAlso m_cfgContact.Sampling Then
                WinForms.MessageBox.Show(Core.Strings.ErrorRTDriverRACCannotChangeOptions, WinForms.MessageBoxType.Error)
                Return
            End If

            ' Takes focus away from whichever input was being edited before the values are read.
            btnOK.Focus()

            If UpdateSampleTime() Then
                ' Integer.Parse is reached only after UpdateSampleTime returned True, which
                ' requires this text to have passed TryParse.
                Dim numberOfCycles As Integer = Integer.Parse(txtNumberOfCycles.Text)
                Dim sampleVolume As Single = 1.0F
                If Not Single.TryParse(txtSampleVolume.Text, sampleVolume) Then
                    sampleVolume = 1.0F
                End If
                Dim sampleVolumeUnit As String = cmbBoxSampleVolumeUnits.Text
                Dim sampleVolumeUnitInt As Integer = cmbBoxSampleVolumeUnits.SelectedIndex ' get the unit
                ' Factor from UnitServices.Convert for one unit of MetersCubed into FeetCubed.
                ' Liters are first divided by 1000 so they use the same factor.
                Dim conversionValue = DortaTra.Database.DataSets.UnitServices _
                                      .Convert(1.0, DataStructures.DataSets.UnitTypes.MetersCubed, DataStructures.DataSets.UnitTypes.FeetCubed)
                Dim sampleTime As Double

                'convert sample Volume unit into cubic feet
                If sampleVolumeUnit = "cubic meters" Then
                    ' Per-cycle seconds are volume times factor times 60, divided by cycles, then
                    ' passed through Math.RoundUp. For example, 2 liters in 1 cycle gives 0.12
                    ' times the factor.
                    sampleTime = Math.RoundUp(sampleVolume * conversionValue * 60 / numberOfCycles)
                ElseIf sampleVolumeUnit = "liters" Then
                    sampleTime = Math.RoundUp(sampleVolume / 1000.0F * conversionValue * 60 / numberOfCycles)
                End If

                ' Builds the total seconds from the picker's hour, minute and second. For example,
                ' 01:02:03 gives 3 + 120 + 3600 = 3723.
                Dim holdTime As Integer = New Date().AddHours(dtpHoldTime.Value.Hour).AddMinutes(dtpHoldTime.Value.Minute).AddSeconds(dtpHoldTime.Value.Second).Second
                holdTime += dtpHoldTime.Value.Minute * 60
                holdTime += dtpHoldTime.Value.Hour * 3600

                ' Sample time is saved as whole seconds per cycle, next to the inputs it was
                ' derived from.
                m_cfgDriver.Parameters.Param("sample_time") = CInt(sampleTime).ToString()
                m_cfgDriver.Parameters.Param("hold_time") = holdTime.ToString()
                m_cfgDriver.Parameters.Param("number_of_cycles") = numberOfCycles.ToString()
                m_cfgDriver.Parameters.Param("sample_volume") = sampleVolume.ToString()
                ' The unit index is written only when the selected text is one of the two named
                ' units.
                If sampleVolumeUnit = "cubic meters" Then
                    m_cfgDriver.Parameters.Param("sample_volume_unit") = sampleVolumeUnitInt.ToString()
                ElseIf sampleVolumeUnit = "liters" Then
                    m_cfgDriver.Parameters.Param("sample_volume_unit") = sampleVolumeUnitInt.ToString()
                End If


                Me.DialogResult = DialogResult.OK
            End If
        End If
    End Sub

    ''' <summary>
    ''' Must be set before the form loads, otherwise Load sets DialogResult.Abort.
    ''' </summary>
    Public Property Config As DataStructures.Instrumentation.Drivers.ConfigDriver Implements _
        IFormSetupDriver.Config
        Get
            Return m_cfgDriver
        End Get
        Set(value As DataStructures.Instrumentation.Drivers.ConfigDriver)
            m_cfgDriver = value
        End Set
    End Property

    ''' <summary>
    ''' When this is Nothing, OK does nothing and the dialog stays open.
    ''' </summary>
    Public Property InstrumentContact As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact _
        Implements IFormSetupDriver.InstrumentContact
        Get
            Return m_cfgContact
        End Get
        Set(value As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact)
            m_cfgContact = value
        End Set
    End Property

    Public ReadOnly Property Form As Form Implements IFormSetupDriver.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Single-sample mode forces one cycle and a zero hold time, and the sub-sample time does not
    ''' apply.
    ''' </summary>
    Private Sub radioBtnSingleSample_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnSingleSample.CheckedChanged

        txtNumberOfCycles.Enabled = False
        txtNumberOfCycles.Text = "1"
        dtpHoldTime.Enabled = False
        dtpHoldTime.Value = New Date(2000, 1, 1)
        UpdateSampleTime()
        lblSubSampleTime.Text = Core.Strings.NotApplicableAbbreviation


    End Sub

    ''' <summary>
    ''' Multiple-sample mode unlocks cycles and hold time and recomputes both time labels.
    ''' </summary>
    Private Sub radioBtnMultipleSamples_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnMultipleSamples.CheckedChanged

        txtNumberOfCycles.Enabled = True
        dtpHoldTime.Enabled = True
        UpdateSampleTime()
    End Sub

    ''' <summary>
    ''' Validates hold time (0 to 86399 s), cycles (1 to 40) and the derived per-cycle time (1 to
    ''' 86399 s), then updates the labels. It returns False on the first failure, usually after a
    ''' message, a reset value and a focus change.
    ''' </summary>
    Private Function UpdateSampleTime() As Boolean


        If m_initialization = True Then
            Return True
        End If

        Dim holdTime As Integer = dtpHoldTime.Value.Hour * 3600 + dtpHoldTime.Value.Minute * 60 + dtpHoldTime.Value.Second
        If holdTime < 0 OrElse holdTime > 86399 Then
            WinForms.MessageBox.Show(String.Format(Core.Strings.ErrorRTDriverBadHoldTime, New TimeSpan(0, 0, 0).ToString(), New TimeSpan(0, 0, 86399).ToString()), WinForms.MessageBoxType.Error)
            dtpHoldTime.Focus()
            Return False
        End If

        Dim numberOfCycles As Integer = 1
        ' Text that is not a number fails without a message.
        If Not Integer.TryParse(txtNumberOfCycles.Text, numberOfCycles) Then
            numberOfCycles = 1
            Return False
        End If
        If numberOfCycles < 1 OrElse numberOfCycles > 40 Then
            WinForms.MessageBox.Show(String.Format(Core.Strings.ErrorRTDriverBadNumberOfCycles, (1).ToString(), (40).ToString()),
                                           WinForms.MessageBoxType.Error)
            ' Setting the text raises TextChanged, which runs this check again with the reset
            ' value.
            txtNumberOfCycles.Text = (1).ToString()
            txtNumberOfCycles.Focus()
            Return False
        End If

        Dim sampleVolume As Single = 1.0F
        ' Volume text that does not parse is treated as 1, as in Load and OK.
        If Not Single.TryParse(txtSampleVolume.Text, sampleVolume) Then
            sampleVolume = 1.0F
        End If

        Dim conversionValue = DortaTra.Database.DataSets.UnitServices _
                              .Convert(1.0, DataStructures.DataSets.UnitTypes.MetersCubed, DataStructures.DataSets.UnitTypes.FeetCubed)


        Dim sampleTime As Double = 0

        If cmbBoxSampleVolumeUnits.SelectedItem.Equals("cubic meters") Then
            sampleTime = Math.RoundUp(sampleVolume * conversionValue * 60 / numberOfCycles)
        ElseIf cmbBoxSampleVolumeUnits.SelectedItem.Equals("liters") Then
            sampleTime = Math.RoundUp(sampleVolume / 1000.0F * conversionValue * 60 / numberOfCycles)
        End If

        'check if sampleTime does not exceed one day

        If sampleTime < 1 OrElse sampleTime > 86399 Then
            WinForms.MessageBox.Show(String.Format(Core.Strings.ErrorRTDriverBadSampleTime, New TimeSpan(0, 0, 1).ToString(), New TimeSpan(0, 0, 86399).ToString()), WinForms.MessageBoxType.Error)
            If cmbBoxSampleVolumeUnits.SelectedItem.Equals("cubic meters") Then
                ' Both resets describe the same volume, 1 cubic meter or 1000 liters. Like the
                ' cycles reset, they rerun this check.
                txtSampleVolume.Text = "1"
            ElseIf cmbBoxSampleVolumeUnits.SelectedItem.Equals("liters") Then
                txtSampleVolume.Text = "1000"
            End If
            txtSampleVolume.Focus()
            Return False
        End If


        ' In single-sample mode the sub-sample label keeps the value set by its handler.
        If radioBtnMultipleSamples.Checked Then
            Dim sampleTimeSpan As TimeSpan = New TimeSpan(0, 0, CInt(sampleTime))
            lblSubSampleTime.Text = sampleTimeSpan.ToString()
        End If

        ' Total time is the cycles times the per-cycle time plus one hold between each pair of
        ' cycles. For example, 120 s over 3 cycles with a 60 s hold gives 360 + 120 = 480 s, shown
        ' as 00:08:00.
        Dim totalSampleTimeInSeconds As Integer = CInt(sampleTime * numberOfCycles + (numberOfCycles - 1) * holdTime)

        Dim totalSampleTimeSpan As TimeSpan = New TimeSpan(0, 0, totalSampleTimeInSeconds)

        lblTotalSampleTime.Text = totalSampleTimeSpan.ToString()


        Return True


    End Function

    ''' <summary>
    ''' This handler and the three below rerun the validation on every edit, so the labels follow
    ''' the inputs.
    ''' </summary>
    Private Sub cmbBoxSampleVolumeUnits_SelectedIndexChanged_1(sender As Object, e As EventArgs) Handles cmbBoxSampleVolumeUnits.SelectedIndexChanged

        UpdateSampleTime()

    End Sub

    Private Sub txtSampleVolume_TextChanged(sender As Object, e As EventArgs) Handles txtSampleVolume.TextChanged

        UpdateSampleTime()

    End Sub

    Private Sub txtNumberOfCycles_TextChanged(sender As Object, e As EventArgs) Handles txtNumberOfCycles.TextChanged

        UpdateSampleTime()

    End Sub

    Private Sub dtpHoldTime_ValueChanged(sender As Object, e As EventArgs) Handles dtpHoldTime.ValueChanged

        UpdateSampleTime()

    End Sub
End Class
End Namespace
