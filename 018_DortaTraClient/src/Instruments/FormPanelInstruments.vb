' Shows a read-only text summary of one instrument configuration and offers a setup link, without
' editing anything itself. Load clears the panel, the host calls UpdateDetails to fill the label
' and enable or disable the link, and a link click raises CommandSetup for the host to act on.
' Form hands the panel itself to a host through IFormPanel.
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports DortaTra.Client.Viewing

Namespace Instruments
''' <summary>
''' Displays information and controls for configured instruments
''' </summary>
Public Class FormPanelInstruments
    Implements IFormPanel

    ''' <summary>
    ''' Raised to indicate the user intends to modify the selected instrument's properties.
    ''' </summary>
    Public Event CommandSetup As EventHandler(Of EventArgs)

#Region " Form Events "

    ''' <summary>
    ''' Until a host calls UpdateDetails, this leaves the setup link disabled and shows the
    ''' no-instrument text.
    ''' </summary>
    Private Sub FormPanelInstruments_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Ensure details cleared
        UpdateDetails(Nothing)
    End Sub

#End Region ' Form Events

#Region " Command Links "

    Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
        RaiseEvent CommandSetup(Me, EventArgs.Empty)
    End Sub

#End Region ' Command Links

#Region " IFormPanel Implementation "

    ''' <summary>
    ''' Returns form instance
    ''' </summary>
    Public ReadOnly Property Form As Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

#End Region ' IFormPanel Implementation

    Public Sub UpdateDetails(cfgInstrument As ConfigInstrument)
        Dim msgDetails As String
        Dim calDueDate As String
        ' The link is enabled only while an instrument is shown, so CommandSetup cannot be raised
        ' from the link with nothing displayed.
        lnkSetup.Enabled = cfgInstrument IsNot Nothing
        If cfgInstrument Is Nothing Then
            msgDetails = Strings.InstrumentPanelDetailsNone
            lblDetails.Text = msgDetails
            Exit Sub
        End If

        Dim strDefaultFlowRate As String
        ' A zero or negative rate leaves the field blank, while a rate of 1.5 becomes "1.50"
        ' followed by a space and the short unit name.
        If cfgInstrument.FlowRate > 0.0F Then
            strDefaultFlowRate = cfgInstrument.FlowRate.ToString("0.00") & " " & cfgInstrument.FlowRateUnits.NameShort
        Else
            strDefaultFlowRate = String.Empty
        End If
        Dim strLastDownload As String
        If cfgInstrument.HasDownloadedData() Then
            ' Uses the short culture date plus 24-hour time, and the escaped colon prints
            ' literally instead of as the culture's time separator.
            strLastDownload = cfgInstrument.LastDownload.ToString("d") & cfgInstrument.LastDownload.ToString(" HH\:mm")
        Else
            strLastDownload = Strings.InstrumentLastDownloadNever
        End If
        calDueDate = cfgInstrument.CalDueDate
        Dim strFirmwareVersion As String = DortaTra.Database.Instrumentation.Devices.InstrumentServices.GetFirmwareVersion(cfgInstrument.FirmwareVersion, Short.MinValue, Strings.VersionUnknown)
        ' The seven values fill placeholders 0 to 6 of the format string in this order, so they
        ' must match that string's layout.
        msgDetails = String.Format(DortaTra.Core.Strings.InstrumentPanelDetails, _
                                   cfgInstrument.Name, cfgInstrument.Model, cfgInstrument.SerialNumber, _
                                   strDefaultFlowRate, strLastDownload, calDueDate, strFirmwareVersion)
        lblDetails.Text = msgDetails
    End Sub

End Class
End Namespace
