' A WinForms dialog that edits four driver parameters (sample time, hold time, portable enable and
' one-second data update), which are kept as strings in a ConfigDriver's parameter collection. The
' caller must set Config and InstrumentContact before showing the form, because Load aborts when
' either is missing. Load turns the stored strings into two time pickers and two check boxes,
' using defaults for empty or unparsable text. OK converts the pickers back to seconds, checks the
' ranges and the instrument-count limits through RealTimeServices, and writes the parameters only
' when every check passes.
Imports Instrumentation
Imports DortaTra.Core
Imports DortaTra.Database.Instrumentation.Drivers
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.WinForms

Namespace DataCollection.RealTime
Public Class FormSetupDriverLorledorApc
    Implements IFormSetupDriver

    ''' <summary>
    ''' Read in Load and written only by a successful OK click; it is assigned through the Config
    ''' property.
    ''' </summary>
    Private m_cfgDriver As ConfigDriver = Nothing
    ''' <summary>
    ''' Used only as the argument to the instrument-count limit checks in btnOK_Click.
    ''' </summary>
    Private m_cfgContact As ConfigInstrumentContact = Nothing

    '
    '   CONSTRUCTOR/DESTRUCTOR

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub


    '   EVENTS

    Private Sub FormSetupDriverLorledorApc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Setting DialogResult during Load of a modal dialog closes it, so the form never appears
        ' without both objects.
        If m_cfgDriver Is Nothing OrElse m_cfgContact Is Nothing Then
            Me.DialogResult = DialogResult.Abort
            Exit Sub
        End If

        '
        '   SAMPLE TIME

        '   min: 10 sec
        '   max: 86399 sec (one day less one sec)
        '   default: 60 sec

        Dim s = m_cfgDriver.Parameters.Param("sample_time")
        ' Empty text falls back to the default of 60, and non-numeric text reaches the Catch,
        ' which also gives 60.
        If s.Length <= 0 Then s = CInt(60).ToString()

        Dim i As Integer
        Try
            i = Integer.Parse(s)
        Catch
            i = 60
        End Try
        ' The picker shows seconds as a time of day on a fixed date, so 90 becomes 00:01:30;
        ' btnOK_Click reads back only the hour, minute and second fields.
        Me.dtpSampleTime.Value = New Date(2000, 1, 1).Add(New TimeSpan(0, 0, i))

        '
        '   HOLD TIME

        '   min: 0 sec
        '   max: 86399 sec (one day less one sec)
        '   default: 0 sec

        s = m_cfgDriver.Parameters.Param("hold_time")
        If s.Length <= 0 Then s = CInt(0).ToString()

        Try
            i = Integer.Parse(s)
        Catch
            i = 0
        End Try
        Me.dtpHoldTime.Value = New Date(2000, 1, 1).Add(New TimeSpan(0, 0, i))

        '
        '   PORTABLE ENABLE
        '   ONE SEC DATA UPDATE

        s = m_cfgDriver.Parameters.Param("portable_enable")
        If s.Length <= 0 Then s = CByte(0).ToString()

        Try
            ' Byte.Parse rejects negative text or text above 255, which then counts as unchecked;
            ' any nonzero byte counts as checked.
            i = Byte.Parse(s)
        Catch
            i = 0
        End Try
        Me.chkPortableEnableAPC.Checked = (i <> 0)

        s = m_cfgDriver.Parameters.Param("one_sec_data_update")
        If s.Length <= 0 Then s = CByte(0).ToString()

        Try
            i = Byte.Parse(s)
        Catch
            i = 0
        End Try
        Me.chkOneSecDataUpdate.Checked = (i <> 0)
    End Sub


    Private Sub chkOneSecDataUpdate_Checked(sender As Object, e As EventArgs) _
        Handles chkOneSecDataUpdate.CheckedChanged

        ' The disabled picker still holds a value, and btnOK_Click still validates that value
        ' against the 10 to 86399 second range.
        Me.dtpSampleTime.Enabled = Not Me.chkOneSecDataUpdate.Checked
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Any early Exit Sub below leaves the result at None, so the dialog stays open; only the
        ' last line sets OK.
        Me.DialogResult = DialogResult.None

        If m_cfgDriver Is Nothing OrElse m_cfgContact Is Nothing Then Exit Sub

        Me.btnOK.Focus()

        ' Only the time-of-day parts are summed, so 01:02:03 gives 3 + 2*60 + 1*3600 = 3723
        ' seconds, and the largest possible value is 86399.
        Dim iSampleTimeSec = Me.dtpSampleTime.Value.Second

        iSampleTimeSec += Me.dtpSampleTime.Value.Minute * 60
        iSampleTimeSec += Me.dtpSampleTime.Value.Hour * 3600

        Dim iHoldTimeSec = Me.dtpHoldTime.Value.Second

        iHoldTimeSec += Me.dtpHoldTime.Value.Minute * 60
        iHoldTimeSec += Me.dtpHoldTime.Value.Hour * 3600

        '
        '   validate sample time

        If iSampleTimeSec < 10 OrElse iSampleTimeSec > 86399 Then
            MessageBox.Show(String.Format(Strings.ErrorRTDriverBadSampleTime, New TimeSpan(0, 0, 10).ToString(),
                                          New TimeSpan(0, 0, 86399).ToString()), MessageBoxType.ERROR)
            ' Clearing the box re-enables the sample time picker through
            ' chkOneSecDataUpdate_Checked, so the focus call that follows can land on an editable
            ' control.
            If Me.chkOneSecDataUpdate.Checked Then
                Me.chkOneSecDataUpdate.Checked = False
            End If

            Me.dtpSampleTime.Focus()
            Exit Sub
        End If

        '
        '   validate hold time

        If iHoldTimeSec < 0 OrElse iHoldTimeSec > 86399 Then
            MessageBox.Show(String.Format(Strings.ErrorRTDriverBadHoldTime, New TimeSpan(0, 0, 0).ToString(),
                                          New TimeSpan(0, 0, 86399).ToString()), MessageBoxType.ERROR)
            Me.dtpHoldTime.Focus()
            Exit Sub
        End If

        '
        '   validate against NI limit - one sec data update

        If Me.chkOneSecDataUpdate.Checked AndAlso Not RealTimeServices.IsNumInstrumentsWithinLimit(m_cfgContact, DriverRt.SampleTimeTypeToCheck.OneSecDataUpdate) Then
            ' This runs when one-second mode is on and the contact is over its one-second
            ' instrument limit; the box is cleared so the user falls back to a normal sample time.
            MessageBox.Show(String.Format(Strings.ErrorRTDriverMaxInstrumentOneSecDataUpdate, 1), MessageBoxType.ERROR)
            Me.chkOneSecDataUpdate.Checked = False
            Me.chkOneSecDataUpdate.Focus()
            Exit Sub
        End If

        '
        '   validate against NI limit - non one sec data update

        If Me.chkOneSecDataUpdate.Checked = False AndAlso
           iSampleTimeSec < 30 AndAlso
           Not RealTimeServices.IsNumInstrumentsWithinLimit(m_cfgContact, DriverRt.SampleTimeTypeToCheck.Sub30SecSampleTime) Then

            ' This applies only outside one-second mode and below 30 seconds, so a 20 second
            ' sample time is checked and a 30 second one is not.
            MessageBox.Show(String.Format(Strings.ErrorRTDriverMaxInstrumentSub30Sec, 10, 30), MessageBoxType.ERROR)

            Me.dtpSampleTime.Focus()
            Exit Sub
        End If

        ' The parameters are written only after every check passes, so a rejected OK leaves the
        ' ConfigDriver unchanged.
        m_cfgDriver.Parameters.Param("sample_time") = iSampleTimeSec.ToString()
        m_cfgDriver.Parameters.Param("hold_time") = iHoldTimeSec.ToString()
        ' Flags are stored as "1" or "0", which Load reads back with its nonzero test.
        m_cfgDriver.Parameters.Param("portable_enable") = CStr(IIf(Me.chkPortableEnableAPC.Checked, "1", "0"))
        m_cfgDriver.Parameters.Param("one_sec_data_update") = CStr(IIf(Me.chkOneSecDataUpdate.Checked, "1", "0"))

        Me.DialogResult = DialogResult.OK
    End Sub

    '
    '   PROPERTIES

    Public Property Config As ConfigDriver Implements IFormSetupDriver.Config
        Get
            Return m_cfgDriver
        End Get
        Set(value As ConfigDriver)
            m_cfgDriver = value
        End Set
    End Property

    Public Property InstrumentContact As ConfigInstrumentContact Implements IFormSetupDriver.InstrumentContact
        Get
            Return m_cfgContact
        End Get
        Set(value As ConfigInstrumentContact)
            m_cfgContact = value
        End Set
    End Property

    ''' <summary>
    ''' Callers that hold only the IFormSetupDriver interface use this to show the dialog itself.
    ''' </summary>
    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormSetupDriver.Form
        Get
            Return Me
        End Get
    End Property
End Class
End Namespace
