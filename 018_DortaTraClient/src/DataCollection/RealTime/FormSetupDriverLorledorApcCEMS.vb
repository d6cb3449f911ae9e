Imports Instrumentation.Drivers.Lorledor

Namespace DataCollection.RealTime
''' <summary>
''' Settings dialog for an APC reached through a remote CEMS: the APC settings plus the flow rate
''' and channel sizes the remote CEMS cannot report. Config and InstrumentContact must both be set
''' before the form is shown.
''' </summary>
Public Class FormSetupDriverLorledorApcCEMS

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ' Runs after the APC settings are loaded. A missing or unreadable value selects the default;
    ' each list index is the stored value.
    Private Sub FormSetupDriverLorledorApcCEMS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Config Is Nothing OrElse InstrumentContact Is Nothing Then Exit Sub

        cmbFlowRate.SelectedIndex = ReadIndex(DriverRtLorledorApc.ParamRemoteCEMSFlowRateKey, DriverRtLorledorApc.ParamRemoteCEMSFlowRateDefault, cmbFlowRate.Items.Count)
        cmbChanSize.SelectedIndex = ReadIndex(DriverRtLorledorApc.ParamRemoteCEMSChanSizeKey, DriverRtLorledorApc.ParamRemoteCEMSChanSizeDefault, cmbChanSize.Items.Count)
    End Sub

    ' Runs after the APC checks: the CEMS values are written only when they have passed.
    Private Sub btnOK_ClickCEMS(sender As Object, e As EventArgs) Handles btnOK.Click
        If Me.DialogResult <> DialogResult.OK Then Exit Sub

        Config.Parameters.Param(DriverRtLorledorApc.ParamRemoteCEMSFlowRateKey) = cmbFlowRate.SelectedIndex.ToString()
        Config.Parameters.Param(DriverRtLorledorApc.ParamRemoteCEMSChanSizeKey) = cmbChanSize.SelectedIndex.ToString()
    End Sub

    Private Function ReadIndex(sKey As String, iDefault As Integer, iCount As Integer) As Integer
        Dim i As Integer
        If Not Integer.TryParse(Config.Parameters.Param(sKey), i) OrElse i < 0 OrElse i >= iCount Then i = iDefault
        Return i
    End Function
End Class
End Namespace
