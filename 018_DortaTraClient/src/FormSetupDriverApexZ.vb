Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.Core
Imports DortaTra.WinForms
Imports DortaTra.Client.DataCollection.RealTime

''' <summary>
''' Edits the sample and hold times, stored as whole seconds in the driver's "sample_time" and
''' "hold_time" parameters.
''' </summary>
Public Class FormSetupDriverApexZ
    Implements IFormSetupDriver

#Region "Constructors"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Private data"

    Private m_cfgDriver As ConfigDriver = Nothing
    Private m_cfgContact As ConfigInstrumentContact = Nothing

#End Region

#Region "Public properties"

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

    Public ReadOnly Property Form As Form Implements IFormSetupDriver.Form
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Event handlers"

    Private Sub FormSetupDriverApexZ_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Without a driver config or its parameters the dialog closes with Abort and nothing is
        ' loaded.
        If m_cfgDriver Is Nothing OrElse m_cfgDriver.Parameters Is Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If

        Dim defaultSampleTime As Integer = 60
        Dim defaultHoldTime As Integer = 0

        'SAMPLE TIME
        Dim sample_time As String = m_cfgDriver.Parameters.Param("sample_time")
        ' An empty parameter falls back to the default, and unparsable text falls back to it in
        ' the Catch below.
        If sample_time.Length <= 0 Then sample_time = defaultSampleTime.ToString

        Dim sampleTime As Integer
        Try
            sampleTime = Integer.Parse(sample_time)
        Catch
            sampleTime = defaultSampleTime
        End Try

        ' The picker shows only HH:mm:ss of a fixed base date, so a stored value of 90 seconds
        ' shows as 00:01:30, and 86400 or more wraps past midnight.
        dtpSampleTime.Value = New Date(2000, 1, 1).Add(New TimeSpan(0, 0, sampleTime))

        'HOLD TIME
        Dim hold_time As String = m_cfgDriver.Parameters.Param("hold_time")
        If hold_time.Length <= 0 Then hold_time = defaultHoldTime.ToString

        Dim holdTime As Integer
        Try
            holdTime = Integer.Parse(hold_time)
        Catch
            holdTime = defaultHoldTime
        End Try

        dtpHoldTime.Value = New Date(2000, 1, 1).Add(New TimeSpan(0, 0, holdTime))

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' None keeps the dialog open on a rejected value (btnOK carries no DialogResult: Mono would
        ' close on it); OK is set only after both values are saved.
        Me.DialogResult = Windows.Forms.DialogResult.None
        If m_cfgDriver Is Nothing OrElse m_cfgDriver.Parameters Is Nothing Then Exit Sub

        btnOK.Focus()


        'BEGIN SAMPLE TIME CODE

        Const MIN_SAMPLE_TIME As Integer = 6  'seconds
        Const MAX_SAMPLE_TIME As Integer = 86399  '23 hours:59 minutes:59 seconds

        ' The picker's time of day becomes whole seconds, e.g. 01:02:03 gives 3 + 120 + 3600 =
        ' 3723.
        Dim sampleTime As Integer = dtpSampleTime.Value.Second       'add the seconds first because they are the easiest
        sampleTime += ((dtpSampleTime.Value.Minute * 60))            'now add the minutes
        sampleTime += ((dtpSampleTime.Value.Hour * 60) * 60)         'now add the hours

        ' Sample time must be at least 6 seconds, so 00:00:05 is rejected and focus returns to the
        ' picker.
        If sampleTime < MIN_SAMPLE_TIME OrElse sampleTime > MAX_SAMPLE_TIME Then
            MessageBox.Show(String.Format(Strings.ErrorRTDriverBadSampleTime, New TimeSpan(0, 0, MIN_SAMPLE_TIME).ToString, New TimeSpan(0, 0, MAX_SAMPLE_TIME).ToString), MessageBoxType.Exclamation)
            dtpSampleTime.Focus()
            Exit Sub
        End If


        'BEGIN HOLD TIME CODE

        Const MIN_HOLD_TIME As Integer = 0  'seconds
        Const MAX_HOLD_TIME As Integer = 86399  '23 hours:59 minutes:59 seconds

        Dim holdTime As Integer = dtpHoldTime.Value.Second       'add the seconds first because they are the easiest
        holdTime += ((dtpHoldTime.Value.Minute * 60))            'now add the minutes
        holdTime += ((dtpHoldTime.Value.Hour * 60) * 60)         'now add the hours

        If holdTime < MIN_HOLD_TIME OrElse holdTime > MAX_HOLD_TIME Then
            MessageBox.Show(String.Format(Strings.ErrorRTDriverBadHoldTime, New TimeSpan(0, 0, MIN_HOLD_TIME).ToString, New TimeSpan(0, 0, MAX_HOLD_TIME).ToString), MessageBoxType.Exclamation)
            dtpHoldTime.Focus()
            Exit Sub
        End If

        'set the sampleTime
        m_cfgDriver.Parameters.Param("sample_time") = sampleTime.ToString()

        'set the HoldTime
        m_cfgDriver.Parameters.Param("hold_time") = holdTime.ToString()


        'close the window
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

#End Region

End Class
