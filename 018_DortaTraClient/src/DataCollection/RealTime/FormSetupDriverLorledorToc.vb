Imports Instrumentation.Drivers.Lorledor
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.WinForms

Namespace DataCollection.RealTime
''' <summary>
''' Settings dialog for a TOC analyser: hold time and portable use, the parameters its driver
''' reads. Config and InstrumentContact must both be set before the form is shown.
''' </summary>
Public Class FormSetupDriverLorledorToc
    Implements IFormSetupDriver

    Private m_cfgDriver As ConfigDriver = Nothing
    Private m_cfgContact As ConfigInstrumentContact = Nothing

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub FormSetupDriverLorledorToc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without both objects there is nothing to edit, so the dialog closes at once with Abort.
        If m_cfgDriver Is Nothing OrElse m_cfgContact Is Nothing Then
            Me.DialogResult = DialogResult.Abort
            Exit Sub
        End If

        ' The seconds are shown as a time of day on a fixed date; unreadable text gives the default.
        Dim i As Integer
        If Not Integer.TryParse(m_cfgDriver.Parameters.Param(DriverRtLorledorToc.ParamHoldTimeKey), i) Then i = DriverRtLorledorToc.ParamHoldTimeDefault
        Me.dtpHoldTime.Value = New Date(2000, 1, 1).Add(New TimeSpan(0, 0, i))

        ' Any nonzero byte counts as portable.
        Dim b As Byte
        If Not Byte.TryParse(m_cfgDriver.Parameters.Param(DriverRtLorledorToc.ParamPortableEnableKey), b) Then b = DriverRtLorledorToc.ParamPortableEnableDefault
        Me.chkPortableEnable.Checked = (b <> 0)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' None keeps the dialog open whenever the check below fails.
        Me.DialogResult = DialogResult.None

        If m_cfgDriver Is Nothing OrElse m_cfgContact Is Nothing Then Exit Sub

        Me.btnOK.Focus()

        Dim iHoldTimeSec As Integer = CInt(Me.dtpHoldTime.Value.TimeOfDay.TotalSeconds)

        If iHoldTimeSec < DriverRtLorledorToc.ParamHoldTimeMin OrElse iHoldTimeSec > DriverRtLorledorToc.ParamHoldTimeMax Then
            MessageBox.Show(String.Format(Strings.ErrorRTDriverBadHoldTime, New TimeSpan(0, 0, DriverRtLorledorToc.ParamHoldTimeMin).ToString(),
                                          New TimeSpan(0, 0, DriverRtLorledorToc.ParamHoldTimeMax).ToString()), MessageBoxType.Error)
            Me.dtpHoldTime.Focus()
            Exit Sub
        End If

        m_cfgDriver.Parameters.Param(DriverRtLorledorToc.ParamHoldTimeKey) = iHoldTimeSec.ToString()
        m_cfgDriver.Parameters.Param(DriverRtLorledorToc.ParamPortableEnableKey) = If(Me.chkPortableEnable.Checked, "1", "0")

        Me.DialogResult = DialogResult.OK
    End Sub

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

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormSetupDriver.Form
        Get
            Return Me
        End Get
    End Property
End Class
End Namespace
