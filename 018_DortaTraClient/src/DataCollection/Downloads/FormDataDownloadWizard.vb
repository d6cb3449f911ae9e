Imports System.ComponentModel
Imports Instrumentation.Drivers
Imports Instrumentation.Drivers.Lorledor
Imports Bribelio.Instrumentation
Imports Bribelio.WinForms
Imports DortaTra.Client.Security
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.WinForms
Imports Strings = DortaTra.Core.Strings
Imports MessageBox = DortaTra.WinForms.MessageBox
Imports IoConnSerialModbus = Instrumentation.IO.IoConnSerialModbus

Namespace DataCollection.Downloads
''' <summary>
''' Downloads the records buffered in a Star counter over a serial port: the detect driver finds the
''' instrument, then the download driver reads its records into the database.
''' </summary>
Partial Public Class FormDataDownloadWizard

    '/ <summary>
    '/ Communications port
    '/ </summary>
    Private WithEvents m_ioConn As IoConnSerialModbus = Nothing

    '/ <summary>
    '/ Driver that detects which instrument is connected
    '/ </summary>
    Private WithEvents m_driverDetect As DriverDetectLorledorStar = Nothing

    '/ <summary>
    '/ Driver that downloads the instrument's records to the computer
    '/ </summary>
    Private WithEvents m_driverDownload As DriverDownloadLorledorStar = Nothing

    '/ <summary>
    '/ The instrument found on the connecting page
    '/ </summary>
    Private m_cfgInstrument As DortaTra.DataStructures.Instrumentation.Devices.ConfigInstrument = Nothing

    '/ <summary>
    '/ When the form is first loaded
    '/ </summary>
    Private Sub FormDataDownloadWizard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        m_ioConn = New IoConnSerialModbus(New DortaTra.Database.Instrumentation.IO.ConfigConnSerialModbus)
        m_driverDetect = New DriverDetectLorledorStar()
        m_driverDownload = New DriverDownloadLorledorStar()
        If (m_ioConn.Drivers Is Nothing) Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Return
        End If

        ' The detect driver gets ID 1 and the download driver ID 2, both on the same connection.
        m_driverDetect.DriverConfig = DriverFactory.MakeConfig(DriverTypeID.DetectLorledorStar)
        m_driverDownload.DriverConfig = DriverFactory.MakeConfig(DriverTypeID.DownloadLorledorStar)
        If m_driverDetect.DriverConfig IsNot Nothing Then m_driverDetect.DriverConfig.DriverID = 1
        If m_driverDownload.DriverConfig IsNot Nothing Then m_driverDownload.DriverConfig.DriverID = 2
        m_ioConn.Drivers.Push(m_driverDetect)
        m_ioConn.Drivers.Push(m_driverDownload)

        ' The timer services the connection while the connecting and downloading pages run.
        timService.Stop()
        timService.Interval = 10

        cmbConnSetupSerialPort.BeginUpdate()
        cmbConnSetupSerialPort.Items.Clear()
        For Each sPort As String In ComPortServices.FetchAvailablePortNames()
            cmbConnSetupSerialPort.Items.Add(New ComboBoxItem(sPort, ComPortServices.GetPortNumberFrom(sPort)))
        Next
        ' The port saved from the last run is preselected, else the first one.
        Dim iSelect As Integer = DortaTra.Database.Properties.PropertyManager.Get("download_port", 1)
        iSelect = ComboBoxItem.FindItem(iSelect, cmbConnSetupSerialPort)
        If iSelect < 0 Then iSelect = 0
        If (cmbConnSetupSerialPort.Items.Count > 0) Then cmbConnSetupSerialPort.SelectedIndex = iSelect
        cmbConnSetupSerialPort.EndUpdate()

        cmbConnSetupAddress.BeginUpdate()
        cmbConnSetupAddress.Items.Clear()
        ' Item 0 stands for auto-detect; items 1..63 carry their own address.
        cmbConnSetupAddress.Items.Add(New ComboBoxItem(Strings.DataDownloadInstrumentAddressAutoDetect, 0))
        For iAddress As Integer = Global.Instrumentation.Protocols.Lorledor.LorledorStarModbusConstants.MinDeviceAddress To Global.Instrumentation.Protocols.Lorledor.LorledorStarModbusConstants.MaxDeviceAddress
            cmbConnSetupAddress.Items.Add(New ComboBoxItem(iAddress.ToString, iAddress))
        Next
        iSelect = DortaTra.Database.Properties.PropertyManager.Get("download_address", 0)
        iSelect = ComboBoxItem.FindItem(iSelect, cmbConnSetupAddress)
        If iSelect < 0 Then iSelect = 0
        cmbConnSetupAddress.SelectedIndex = iSelect
        cmbConnSetupAddress.EndUpdate()

        ' The not-found panel lies exactly over the found panel; at most one of them is visible.
        pnlConnectingNotFound.Bounds = pnlConnectingFound.Bounds
        lblConnectingNotFound.Text = Strings.DataDownloadWizardNoConnect
    End Sub

    '/ <summary>
    '/ When the form is about to close
    '/ </summary>
    Private Sub FormDataDownloadWizard_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If e IsNot Nothing Then e.Cancel = Not CanAbortDownload()
    End Sub

    '/ <summary>
    '/ When the form has been closed
    '/ </summary>
    Private Sub FormDataDownloadWizard_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' The chosen port and address are saved, so the next run starts with them.
        If cmbConnSetupSerialPort.SelectedIndex >= 0 Then
            DortaTra.Database.Properties.PropertyManager.Set("download_port", CInt(CType(cmbConnSetupSerialPort.SelectedItem, ComboBoxItem).Data))
        End If
        If cmbConnSetupAddress.SelectedIndex >= 0 Then
            DortaTra.Database.Properties.PropertyManager.Set("download_address", CInt(CType(cmbConnSetupAddress.SelectedItem, ComboBoxItem).Data))
        End If

        ' No tick may service the connection once it is disposed.
        timService.Stop()
        If (m_ioConn IsNot Nothing) Then
            If (m_ioConn.Drivers IsNot Nothing) Then m_ioConn.Drivers.Clear()
            m_ioConn.Dispose()
            m_ioConn = Nothing
        End If
    End Sub

#Region "Connection Setup Page"

    Private Sub pgConnectionSetup_GoingToNextPage(sender As Object, e As WizardNavigationEventArgs) Handles pgConnectionSetup.GoingToNextPage
        If e Is Nothing Then Return
        ' Both a port and an address must be selected before detection can start.
        If (cmbConnSetupSerialPort.SelectedItem Is Nothing) OrElse (cmbConnSetupAddress.SelectedItem Is Nothing) Then
            e.Cancel = True
            Return
        End If

        ' Assign communications port
        Dim cfg As DortaTra.Database.Instrumentation.IO.ConfigConnSerial = CType(m_ioConn.Config, DortaTra.Database.Instrumentation.IO.ConfigConnSerial)
        cfg.ComPort = CInt(CType(cmbConnSetupSerialPort.SelectedItem, ComboBoxItem).Data)
        m_ioConn.Config = cfg

        ' Address 0 scans every address; any other address skips the rest of 1..63.
        Dim iAddress As Integer = CInt(CType(cmbConnSetupAddress.SelectedItem, ComboBoxItem).Data)
        If (iAddress <= 0) Then
            m_driverDetect.SkipAddresses = Nothing
        Else
            Dim lstSkip As New List(Of Integer)
            For i As Integer = Global.Instrumentation.Protocols.Lorledor.LorledorStarModbusConstants.MinDeviceAddress To Global.Instrumentation.Protocols.Lorledor.LorledorStarModbusConstants.MaxDeviceAddress
                If (i <> iAddress) Then lstSkip.Add(i)
            Next
            m_driverDetect.SkipAddresses = lstSkip.ToArray()
        End If
    End Sub

#End Region

#Region "Connecting Page"

    Private Sub pgConnecting_Opened(sender As Object, e As WizardPageOpenedEventArgs) Handles pgConnecting.Opened
        ' Arriving back from the downloading page keeps the instrument found before.
        If wizMain.Pages.IndexOf(e.PreviousPage) > wizMain.Pages.IndexOf(pgConnecting) Then Return

        ' Reset this page; Next stays disabled until an instrument is found.
        m_cfgInstrument = Nothing
        pnlConnectingFound.Visible = False
        pnlConnectingNotFound.Visible = False
        lblConnectingProgressHeader.Visible = True
        pbarConnecting.Value = pbarConnecting.Minimum
        wizMain.NextButtonEnabled = False

        ' The wizard shows each page as it is added, before Load has made the drivers.
        If (m_driverDetect IsNot Nothing) Then m_driverDetect.Start()
        timService.Start()
    End Sub

    Private Sub pgConnecting_GoingToPreviousPage(sender As Object, e As WizardNavigationEventArgs) Handles pgConnecting.GoingToPreviousPage
        timService.Stop()
        m_driverDetect.Stop()
    End Sub

    Private Sub pgConnecting_GoingToNextPage(sender As Object, e As WizardNavigationEventArgs) Handles pgConnecting.GoingToNextPage
        timService.Stop()
    End Sub

#End Region

#Region "Downloading Page"

    Private Sub pgDownloading_Opened(sender As Object, e As WizardPageOpenedEventArgs) Handles pgDownloading.Opened
        ' Reset this page
        lblDownloadDoNotUseInstrument.Visible = True
        lblDownloadWarning.Visible = True
        pnlDownloadFinished.Visible = False
        lblDownloadProgress.Text = String.Empty
        lblDownloadPercent.Text = String.Empty
        pbarDownload.Value = pbarDownload.Minimum
        wizMain.NextButtonEnabled = False

        ' The address is the one the instrument was found at.
        Dim iAddress As Integer
        If Not Integer.TryParse(lblConnectingAddress.Text, iAddress) Then iAddress = 1

        If (m_driverDownload Is Nothing) Then Return
        m_driverDownload.InstrumentAddress = iAddress
        m_driverDownload.Start()
        timService.Start()
    End Sub

    Private Sub pgDownloading_GoingToPreviousPage(sender As Object, e As WizardNavigationEventArgs) Handles pgDownloading.GoingToPreviousPage
        If e Is Nothing Then Return

        e.Cancel = Not CanAbortDownload()
        If e.Cancel Then Return

        m_driverDownload.Stop()
        timService.Stop()
    End Sub

#End Region

#Region "Driver Events"

    Private Sub m_driverDetect_DetectingInstrument(sender As Object, e As EventArgsDetectInstrumentAddress) Handles m_driverDetect.DetectingInstrument
        pbarConnecting.Value = Math.Min(m_driverDetect.PercentDetected, pbarConnecting.Maximum)
        If (e IsNot Nothing) Then
            lblConnectingProgressInfo.Text = String.Format(Strings.InstrumentAddressNumber, e.InstrumentAddress.ToString)
        End If
    End Sub

    Private Sub m_driverDetect_DetectedInstrument(sender As Object, e As EventArgsDetectInstrument) Handles m_driverDetect.DetectedInstrument
        If (e Is Nothing) OrElse (e.InstrumentConfig Is Nothing) Then Return

        timService.Stop()
        m_driverDetect.Stop()

        pbarConnecting.Value = pbarConnecting.Maximum
        lblConnectingProgressInfo.Text = String.Empty

        ' Show the results
        m_cfgInstrument = e.InstrumentConfig
        pnlConnectingFound.Visible = True
        pnlConnectingNotFound.Visible = False
        lblConnectingProgressHeader.Visible = False

        Dim iImage As Integer = DortaTra.WinForms.ImageLists.Instruments.GetImageIndexFrom(e.InstrumentConfig.Model)
        picConnectingInstrument.Image = DortaTra.WinForms.ImageLists.Instruments.ImageList_48x48.Images(iImage)
        lblConnectingInstrument.Text = e.InstrumentConfig.Name
        lblConnectingSerialNumber.Text = e.InstrumentConfig.SerialNumber
        lblConnectingAddress.Text = e.InstrumentAddress.ToString()
        wizMain.NextButtonEnabled = True
    End Sub

    Private Sub m_driverDetect_Finished(sender As Object, e As EventArgs) Handles m_driverDetect.Finished
        timService.Stop()

        ' Nothing was found on the bus
        If (m_cfgInstrument Is Nothing) Then
            pnlConnectingFound.Visible = False
            pnlConnectingNotFound.Visible = True
            pbarConnecting.Value = pbarConnecting.Maximum
            lblConnectingProgressInfo.Text = String.Empty
        End If
    End Sub

    Private Sub m_driverDownload_DetectedInstrument(sender As Object, e As EventArgsDetectInstrument) Handles m_driverDownload.DetectedInstrument
        If (e Is Nothing) OrElse (e.InstrumentConfig Is Nothing) Then Return

        ' Another instrument than the one found is on the port now: start again.
        If Not e.InstrumentConfig.Equals(m_cfgInstrument) Then
            timService.Stop()
            m_driverDownload.Stop()

            MessageBox.Show(Strings.ErrorDataDownloadWizardInstrumentChanged, MessageBoxType.Error)
            wizMain.GoToPage(pgConnectionSetup)
        End If
    End Sub

    '/ <summary>
    '/ A record names a location the database does not know: the user may map it to one it knows.
    '/ </summary>
    Private Sub m_driverDownload_DownloadedUnknownLocation(sender As Object, e As EventArgsDownloadLocationUnknown) Handles m_driverDownload.DownloadedUnknownLocation
        If e Is Nothing Then Return

        ' The connection is not serviced while the question is open.
        timService.Stop()
        Using form As New FormSyncLocation
        form.SetUnknownLocation(e.UnknownLocationIndex, e.UnknownLocationName)
        form.ShowDialog()
        e.SyncLocationEnabled = form.SynchLocations
        If form.SynchLocations Then
            e.SyncToLocationId = form.SynchLocationID
        End If
        End Using
        timService.Start()
    End Sub

    Private Sub m_driverDownload_ClearingInstrumentData(sender As Object, e As CancelEventArgs) Handles m_driverDownload.ClearingInstrumentData
        If e IsNot Nothing Then e.Cancel = Not chkConnSetupClearData.Checked
    End Sub

    Private Sub m_driverDownload_Finished(sender As Object, e As EventArgs) Handles m_driverDownload.Finished
        timService.Stop()

        ' Completion fills the bar, hides the warnings and enables Next.
        pbarDownload.Value = pbarDownload.Maximum
        lblDownloadProgress.Text = String.Empty
        lblDownloadPercent.Text = String.Empty
        lblDownloadDoNotUseInstrument.Visible = False
        lblDownloadWarning.Visible = False
        pnlDownloadFinished.Visible = True
        wizMain.NextButtonEnabled = True
        wizMain.SetFocusOnNextButton()
    End Sub

    Private Sub m_driverDownload_TimedOut(sender As Object, e As EventArgs) Handles m_driverDownload.TimedOut
        timService.Stop()
        m_driverDownload.Stop()

        DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Error, Strings.LogDataDownloadTimeout, False)
        MessageBox.Show(Strings.ErrorDataDownloadWizardTimeout, MessageBoxType.Error)
        wizMain.GoToPage(pgConnectionSetup)
    End Sub

    Private Sub m_driverDownload_LoggingEvent(sender As Object, e As EventArgsDriverLog) Handles m_driverDownload.LoggingEvent
        If e Is Nothing Then Return
        lblDownloadProgress.Text = e.Message
    End Sub

    Private Sub m_driverDownload_UpdatedStatus(sender As Object, e As EventArgsDriver) Handles m_driverDownload.UpdatedStatus
        If pgDownloading.Visible Then
            Dim iPercent As Integer = m_driverDownload.PercentDownloaded()
            pbarDownload.Value = Math.Min(iPercent, pbarDownload.Maximum)
            lblDownloadPercent.Text = String.Format(Strings.PercentInteger, iPercent)
        End If
    End Sub

#End Region

#Region "Miscellaneous"

    '/ <summary>
    '/ The service loop: it drives both drivers and keeps the session from logging out.
    '/ </summary>
    Private Sub timService_Tick(sender As Object, e As EventArgs) Handles timService.Tick
        SecurityWindowServices.AutoLogout.Reset()
        If (m_ioConn IsNot Nothing) Then m_ioConn.Service()
    End Sub

    '/ <summary>
    '/ True when no download runs, or the user agrees to cancel the one running.
    '/ </summary>
    Private Function CanAbortDownload() As Boolean
        If m_driverDownload Is Nothing Then Return True
        If wizMain.CurrentPage IsNot pgDownloading Then Return True
        If m_driverDownload.DriverState = DriverState.Stopped Then Return True

        ' The connection is not serviced while the question is open.
        timService.Stop()
        Dim dlgResult As DialogResult = MessageBox.Show(Strings.MessageDataDownloadWizardOkToAbort, MessageBoxType.YesNo)
        timService.Start()
        If (dlgResult <> Windows.Forms.DialogResult.Yes) Then Return False

        DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Error, Strings.LogDataDownloadCanceled, False)
        Return True
    End Function

#End Region

End Class
End Namespace
