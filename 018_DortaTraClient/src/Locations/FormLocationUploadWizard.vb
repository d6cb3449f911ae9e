Imports System.ComponentModel
Imports System.Collections.Specialized
Imports Instrumentation
Imports Instrumentation.IO
Imports Instrumentation.Drivers.Lorledor
Imports Bribelio.Instrumentation
Imports Bribelio.WinForms
Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Locations
Imports DortaTra.DataStructures.Locations
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.WinForms
Imports Strings = DortaTra.Core.Strings
Imports MessageBox = DortaTra.WinForms.MessageBox
Imports IoConnSerialModbus = Instrumentation.IO.IoConnSerialModbus
Imports InstrumentDriverLocationUpload = DortaTra.Client.Locations.DriverLocationUploadLorledorStar
Imports Instrumentation.Drivers

Namespace Locations
Partial Public Class FormLocationUploadWizard


    '/ <summary>
    '/ Communications port
    '/ </summary>
    Private WithEvents m_ioConn As IoConnSerialModbus = Nothing

    '/ <summary>
    '/ Standard Lightning driver for detecting what instruments are connected
    '/ </summary>
    Private WithEvents m_driverDetect As DriverDetectLorledorStar = Nothing

    '/ <summary>
    '/ Lightning driver for uploading data from a type of instrument to the computer
    '/ </summary>
    Private WithEvents m_driverUpload As InstrumentDriverLocationUpload = Nothing

    '/ <summary>
    '/ What instrument can we download data from
    '/ </summary>
    Private m_cfgInstrument As DortaTra.DataStructures.Instrumentation.Devices.ConfigInstrument = Nothing

    '/ <summary>
    '/ We got this response from the instrument
    '/ </summary>
    Private m_iLocationNameCount As Integer = 0

    '/ <summary>
    '/ We got this response from the instrument
    '/ </summary>
    Private m_iMaxLocationNameLength As Integer = 0

    '/ <summary>
    '/ When the form is first loaded
    '/ </summary>
    Private Sub FormLocationUploadWizard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' If the connection, its driver stack or either driver cannot be created, the form returns
        ' Abort without setting anything else up.
        m_ioConn = New IoConnSerialModbus(New DortaTra.Database.Instrumentation.IO.ConfigConnSerialModbus)
        m_driverDetect = DriverFactory.MakeDriver(DriverTypeID.DetectLorledorStar)
        m_driverUpload = New InstrumentDriverLocationUpload()
        If (m_ioConn Is Nothing) OrElse (m_ioConn.Drivers Is Nothing) OrElse (m_driverDetect Is Nothing) OrElse (m_driverUpload Is Nothing) Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Return
        End If

        m_driverDetect.DriverConfig = DriverFactory.MakeConfig(DriverTypeID.DetectLorledorStar)
        m_driverUpload.DriverConfig = New ConfigDriver()
        ' The detect driver gets ID 1 and the upload driver ID 2. Both are pushed onto the same
        ' connection, detect first.
        If m_driverDetect.DriverConfig IsNot Nothing Then m_driverDetect.DriverConfig.DriverID = 1
        If m_driverUpload.DriverConfig IsNot Nothing Then
            m_driverUpload.DriverConfig.DriverID = 2
            m_driverUpload.DriverConfig.DriverType = New DriverType(DriverTypeID.DownloadLorledorStar)
        End If
        m_ioConn.Drivers.Push(m_driverDetect)
        m_ioConn.Drivers.Push(m_driverUpload)

        ' The timer stays off until the connecting page opens. Each 10 ms tick services the
        ' connection.
        timService.Stop()
        timService.Interval = 10

        cmbConnSetupSerialPort.BeginUpdate()
        cmbConnSetupSerialPort.Items.Clear()
        For Each sPort As String In ComPortServices.FetchAvailablePortNames()
            Dim iPort As Integer = ComPortServices.GetPortNumberFrom(sPort)
            cmbConnSetupSerialPort.Items.Add(New ComboBoxItem(sPort, iPort))
        Next
        ' The port saved from the last run is preselected, defaulting to 1. FindItem returns an
        ' item index by its data, and the first port is used when it is missing.
        Dim iSelect As Integer = DortaTra.Database.Properties.PropertyManager.Get("download_port", 1)
        iSelect = ComboBoxItem.FindItem(iSelect, cmbConnSetupSerialPort)
        If iSelect < 0 Then iSelect = 0

        ' With no serial ports there is no selection, and moving past the setup page is cancelled.
        If (cmbConnSetupSerialPort.Items.Count > 0) Then
            cmbConnSetupSerialPort.SelectedIndex = iSelect
        End If
        cmbConnSetupSerialPort.EndUpdate()

        cmbConnSetupAddress.BeginUpdate()
        cmbConnSetupAddress.Items.Clear()
        ' Item 0 has data 0 and stands for auto-detect. Items 1..63 carry their own address.
        Dim sAddress As String = Strings.DataDownloadInstrumentAddressAutoDetect
        cmbConnSetupAddress.Items.Add(New ComboBoxItem(sAddress, 0))
        For iAddress As Integer = 1 To 63
            cmbConnSetupAddress.Items.Add(New ComboBoxItem(iAddress.ToString, iAddress))
        Next
        ' The saved address defaults to 0, the auto-detect entry.
        iSelect = DortaTra.Database.Properties.PropertyManager.Get("download_address", 0)
        iSelect = ComboBoxItem.FindItem(iSelect, cmbConnSetupAddress)
        If iSelect < 0 Then iSelect = 0
        If (cmbConnSetupAddress.Items.Count > 0) Then
            cmbConnSetupAddress.SelectedIndex = iSelect
        End If
        cmbConnSetupAddress.EndUpdate()

        ' The not-found panel lies exactly over the found panel; at most one of them is visible.
        pnlConnectingNotFound.Top = pnlConnectingFound.Top
        pnlConnectingNotFound.Left = pnlConnectingFound.Left
        pnlConnectingNotFound.Width = pnlConnectingFound.Width
        pnlConnectingNotFound.Height = pnlConnectingFound.Height
        lblConnectingNotFound.Text = Strings.DataDownloadWizardNoConnect

        ' The no-names label sits over the next-info label; detection shows only one of them.
        lblConnectingNoNames.Top = lblConnectingNextInfo.Top
        lblConnectingNoNames.Left = lblConnectingNextInfo.Left

        ' A width of -2 sizes the last column to fill the remaining list width.
        lstLocations.Columns(lstLocations.Columns.Count - 1).Width = -2
        UpdateLocationButtons()

        ' The no-names panel overlays the finished panel in the same way.
        pnlUploadNoNames.Top = pnlUploadFinished.Top
        pnlUploadNoNames.Left = pnlUploadFinished.Left

    End Sub

    '/ <summary>
    '/ When the form is about to close
    '/ </summary>
    Private Sub FormLocationUploadWizard_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Closing is refused while an upload is running and CanAbortUpload does not allow stopping
        ' it.
        If e IsNot Nothing Then e.Cancel = Not CanAbortUpload()
    End Sub

    '/ <summary>
    '/ When the form has been closed
    '/ </summary>
    Private Sub FormLocationUploadWizard_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Dim iVal As Integer

        ' The chosen port and address are saved on every close, so the next run starts with them.
        If cmbConnSetupSerialPort.SelectedIndex >= 0 Then
            iVal = CInt(CType(cmbConnSetupSerialPort.SelectedItem, ComboBoxItem).Data)
            DortaTra.Database.Properties.PropertyManager.Set("download_port", iVal)
        End If

        If cmbConnSetupAddress.SelectedIndex >= 0 Then
            iVal = CInt(CType(cmbConnSetupAddress.SelectedItem, ComboBoxItem).Data)
            DortaTra.Database.Properties.PropertyManager.Set("download_address", iVal)
        End If

        ' The timer is stopped before the connection is disposed so no further tick calls Service
        ' on it. Drivers are cleared before Dispose.
        timService.Stop()
        If (m_ioConn IsNot Nothing) Then
            If (m_ioConn.Drivers IsNot Nothing) Then m_ioConn.Drivers.Clear()
            m_ioConn.Dispose()
            m_ioConn = Nothing
        End If

    End Sub

#Region "Select Locations"


    '/ <summary>
    '/ Click the add button
    '/ </summary>
    Private Sub btnLocationAdd_Click(sender As Object, e As EventArgs) Handles btnLocationAdd.Click
        Using dlgSelectLocations As FormSelectLocations = New FormSelectLocations()
        If dlgSelectLocations Is Nothing Then Return
        ' Only the slots still free may be chosen. With 16 name slots and 10 names listed, the
        ' dialog allows 6. When none are free, the dialog is never shown.
        dlgSelectLocations.MaxSelection = m_iLocationNameCount - lstLocations.Items.Count
        dlgSelectLocations.MaxShortLocationNameLength = m_iMaxLocationNameLength
        If (dlgSelectLocations.MaxSelection <= 0) OrElse (dlgSelectLocations.ShowDialog() <> Windows.Forms.DialogResult.OK) Then Return

        ' Add the selected locations to the list
        Dim cfgLoc As ConfigLocation
        Dim lvi As ListViewItem
        For Each iLoc As Integer In dlgSelectLocations.SelectedLocations
            ' Locations already in the list are skipped, matched by their location index in Tag.
            If (ListViewItemTag.IndexOf(iLoc, lstLocations) >= 0) Then Continue For
            cfgLoc = LocationServices.Items(iLoc)
            If cfgLoc Is Nothing Then Continue For
            ' The first column shows the 1-based position, which is the upload order.
            lvi = lstLocations.Items.Add((lstLocations.Items.Count + 1).ToString)
            If lvi Is Nothing Then Continue For
            lvi.Tag = iLoc
            lvi.SubItems.Add(cfgLoc.NameShort)
        Next

        ' Adjust the columns and buttons
        If lstLocations.SelectedItems.Count <= 0 Then
            lvi = lstLocations.Items(0)
            If lvi IsNot Nothing Then
                lvi.Selected = True
                lvi.EnsureVisible()
            End If
        End If
        lstLocations.Columns(lstLocations.Columns.Count - 1).Width = -2
        UpdateLocationButtons()
        End Using
    End Sub

    '/ <summary>
    '/ Click the remove button
    '/ </summary>
    Private Sub btnLocationRemove_Click(sender As Object, e As EventArgs) Handles btnLocationRemove.Click
        If lstLocations.SelectedItems.Count <= 0 Then Return
        Dim lvi As ListViewItem = lstLocations.SelectedItems(0)
        If lvi Is Nothing Then Return

        ' Remove the location from the list
        Dim iIndex As Integer = lvi.Index
        lstLocations.Items.Remove(lvi)

        ' Adjust the selection to the next item after
        If (iIndex >= lstLocations.Items.Count) Then iIndex = lstLocations.Items.Count - 1
        If (iIndex >= 0) Then
            lvi = lstLocations.Items(iIndex)
            If lvi IsNot Nothing Then
                lvi.Selected = True
                lvi.EnsureVisible()
            End If
        End If

        ' Reorder the location entries from the selected item down
        If (iIndex >= 0) Then
            ' Positions are renumbered from the removal point down. Removing #3 of 5 makes the old
            ' 4 and 5 into 3 and 4.
            For i As Integer = iIndex To (lstLocations.Items.Count - 1)
                lvi = lstLocations.Items(i)
                If (lvi IsNot Nothing) Then
                    lvi.Text = (i + 1).ToString
                End If
            Next
        End If

        ' Update buttons
        UpdateLocationButtons()
    End Sub

    '/ <summary>
    '/ Click the remove all button
    '/ </summary>
    Private Sub btnLocationRemoveAll_Click(sender As Object, e As EventArgs) Handles btnLocationRemoveAll.Click
        lstLocations.Items.Clear()
        UpdateLocationButtons()
    End Sub

    '/ <summary>
    '/ Clicked the move up button
    '/ </summary>
    Private Sub btnLocationUp_Click(sender As Object, e As EventArgs) Handles btnLocationUp.Click
        MoveLocationListItem(True)
        UpdateLocationButtons()
    End Sub

    '/ <summary>
    '/ Clicked the move down button
    '/ </summary>
    Private Sub btnLocationDown_Click(sender As Object, e As EventArgs) Handles btnLocationDown.Click
        MoveLocationListItem(False)
        UpdateLocationButtons()
    End Sub

    '/ <summary>
    '/ Selected a different location
    '/ </summary>
    Private Sub lstLocations_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstLocations.SelectedIndexChanged
        UpdateLocationButtons()
    End Sub

#End Region

#Region "Connection Setup Page"

    '/ <summary>
    '/ When the user is going to the next page
    '/ </summary>
    Private Sub pgConnectionSetup_GoingToNextPage(sender As Object, e As WizardNavigationEventArgs) Handles pgConnectionSetup.GoingToNextPage

        If e Is Nothing Then Return
        ' Both a port and an address must be selected before detection can start.
        If (cmbConnSetupSerialPort.SelectedItem Is Nothing) Then e.Cancel = True
        If (cmbConnSetupAddress.SelectedItem Is Nothing) Then e.Cancel = True
        If e.Cancel Then Return

        ' Assign communications port
        Dim iPort As Integer = CInt(CType(cmbConnSetupSerialPort.SelectedItem, ComboBoxItem).Data)
        ' The port is set on the serial configuration and written back through Config.
        If (m_ioConn IsNot Nothing) AndAlso (m_ioConn.Config IsNot Nothing) Then
            Dim cfg As DortaTra.Database.Instrumentation.IO.ConfigConnSerial = CType(m_ioConn.Config, DortaTra.Database.Instrumentation.IO.ConfigConnSerial)
            cfg.ComPort = iPort
            m_ioConn.Config = cfg
        End If

        If (m_driverDetect IsNot Nothing) Then
            Dim iAddress As Integer = CInt(CType(cmbConnSetupAddress.SelectedItem, ComboBoxItem).Data)
            ' Address 0 is the auto-detect entry and scans every address. Any other value skips
            ' the rest of 1..63; for address 5, addresses 1-4 and 6-63 are skipped, 62 entries.
            If (iAddress <= 0) Then
                m_driverDetect.SkipAddresses = Nothing
            Else
                Dim alSkip As New ArrayList()
                If (alSkip IsNot Nothing) Then
                    For i As Integer = 1 To 63
                        If (i = iAddress) Then Continue For
                        alSkip.Add(i)
                    Next

                    m_driverDetect.SkipAddresses = CType(alSkip.ToArray(GetType(Integer)), Integer())
                End If
            End If
        End If
    End Sub

#End Region

#Region "Connecting..."

    '/ <summary>
    '/ When we arrived at the connecting page
    '/ </summary>
    Private Sub pgConnecting_Opened(sender As Object, e As WizardPageOpenedEventArgs) Handles pgConnecting.Opened
        ' Pages run Welcome, Setup, Connecting, Select, Uploading. Arriving back from a later page
        ' returns early, so detection is not rerun and the found instrument and its limits are
        ' kept.
        If wizMain.Pages.IndexOf(e.PreviousPage) > wizMain.Pages.IndexOf(pgConnecting) Then Return

        ' Reset this page
        m_cfgInstrument = Nothing
        ' Results from an earlier detection are cleared. Next stays disabled until an instrument
        ' with name slots is found.
        m_iLocationNameCount = 0
        m_iMaxLocationNameLength = 0
        pnlConnectingFound.Visible = False
        pnlConnectingNotFound.Visible = False
        lblConnectingNoNames.Visible = False
        lblConnectingProgressHeader.Visible = True
        wizMain.NextButtonEnabled = False

        ' Start the lights
        If (m_driverDetect IsNot Nothing) Then m_driverDetect.Start()
        If (timService IsNot Nothing) Then timService.Start()
    End Sub

    '/ <summary>
    '/ When the user wants to back up using the wizard on the connecting page
    '/ </summary>
    Private Sub pgConnecting_GoingToPreviousPage(sender As Object, e As WizardNavigationEventArgs) Handles pgConnecting.GoingToPreviousPage
        ' Leaving the page stops servicing the connection, which halts detection or upload
        ' progress.
        If (timService IsNot Nothing) Then timService.Stop()
    End Sub

    '/ <summary>
    '/ When the user wants to go to the next page on the connecting page
    '/ </summary>
    Private Sub pgConnecting_GoingToNextPage(sender As Object, e As WizardNavigationEventArgs) Handles pgConnecting.GoingToNextPage
        If (timService IsNot Nothing) Then timService.Stop()
    End Sub

#End Region

#Region "Select Locations Page"

    '/ <summary>
    '/ When the wizard has moved back or forward to the select locations page
    '/ </summary>
    Private Sub pgSelectLocations_Opened(sender As Object, e As WizardPageOpenedEventArgs) Handles pgSelectLocations.Opened
        If wizMain.Pages.IndexOf(e.PreviousPage) > wizMain.Pages.IndexOf(pgSelectLocations) Then Return

        ' Update the maximum location information
        Dim sText As String = Strings.LocationUploadWizardMaxLocations
        sText = String.Format(sText, m_iLocationNameCount.ToString)
        lblSelectLocationsMax.Text = sText

        ' Update the buttons appropriately
        UpdateLocationButtons()
    End Sub

    '/ <summary>
    '/ When we are trying to move to the next page from the select locations page
    '/ </summary>
    Private Sub pgSelectLocations_GoingToNextPage(sender As Object, e As WizardNavigationEventArgs) Handles pgSelectLocations.GoingToNextPage
        If e Is Nothing Then Return
        ' Both checks run, so both warnings can appear before the move is cancelled.
        If (lstLocations.Items.Count <= 0) Then
            Dim sMessage As String = Strings.ErrorLocationUploadWizardMustSelectLocations
            MessageBox.Show(sMessage, MessageBoxType.WarningMessage)
            e.Cancel = True
        End If
        ' The list is not cleared when detection is rerun, so a newly detected instrument with
        ' fewer name slots can leave more entries here than it accepts; this check catches that
        ' case.
        If (lstLocations.Items.Count > m_iLocationNameCount) Then
            Dim sMessage As String = Strings.ErrorLocationUploadWizardTooManyLocations
            MessageBox.Show(sMessage, MessageBoxType.WarningMessage)
            e.Cancel = True
        End If
    End Sub

#End Region

#Region "Uploading Page"

    '/ <summary>
    '/ When the user is going to the uploading page
    '/ </summary>
    Private Sub pgUploading_Opened(sender As Object, e As WizardPageOpenedEventArgs) Handles pgUploading.Opened
        If wizMain.Pages.IndexOf(e.PreviousPage) > wizMain.Pages.IndexOf(pgUploading) Then Return

        ' Reset this page
        lblUploadDoNotUseInstrument.Visible = True
        lblUploadWarning.Visible = True
        pnlUploadFinished.Visible = False
        pnlUploadNoNames.Visible = False
        lblUploadProgress.Text = String.Empty
        lblUploadPercent.Text = String.Empty
        pbarUpload.Value = pbarUpload.Minimum
        wizMain.NextButtonEnabled = False

        ' Make list of location names
        Dim sNames As New StringCollection()
        If sNames IsNot Nothing Then
            ' Names are sent in list order, which is the order shown in the first column.
            For Each lvi As ListViewItem In lstLocations.Items
                If lvi IsNot Nothing Then sNames.Add(lvi.SubItems(1).Text)
            Next
        End If

        ' We need to upload those names
        If (m_driverUpload IsNot Nothing) Then

            Dim iAddress As Integer
            ' The address comes from the label filled in when the instrument was detected. If that
            ' text does not parse, address 1 is used.
            Try
                iAddress = Integer.Parse(lblConnectingAddress.Text)
            Catch
                iAddress = 1
            End Try

            m_driverUpload.InstrumentAddress = iAddress
            m_driverUpload.LocationNames = sNames
            m_driverUpload.Start()
        End If

        ' Start the lights
        If (timService IsNot Nothing) Then timService.Start()

    End Sub

    '/ <summary>
    '/ When the user is trying to go back to an earlier page
    '/ </summary>
    Private Sub pgUploading_GoingToPreviousPage(sender As Object, e As WizardNavigationEventArgs) Handles pgUploading.GoingToPreviousPage
        If e Is Nothing Then Return

        ' Can we abort now
        e.Cancel = Not Me.CanAbortUpload()
        If e.Cancel Then Return

        ' We can now back up
        If (m_driverUpload IsNot Nothing) Then m_driverUpload.Stop()
        If (timService IsNot Nothing) Then timService.Stop()

    End Sub

#End Region

#Region "Driver Events"

    '/ <summary>
    '/ This event is raised, before checking, every time the detect driver scans for
    '/ a device.
    '/ </summary>
    Private Sub m_driverDetect_DetectingInstrument(sender As Object, e As EventArgsDetectInstrumentAddress) Handles m_driverDetect.DetectingInstrument

        ' Update the progress bar
        pbarConnecting.Value = Math.Min(m_driverDetect.PercentDetected, pbarConnecting.Maximum)

        ' Update progress information
        If (e IsNot Nothing) Then
            Dim sText As String = String.Format(Strings.InstrumentAddressNumber, e.InstrumentAddress.ToString)
            lblConnectingProgressInfo.Text = sText
        End If

    End Sub

    '/ <summary>
    '/ Use the response to see if there is a instrument on the bus
    '/ </summary>
    Private Sub m_driverDetect_DetectedInstrument(sender As Object, e As EventArgsDetectInstrument) Handles m_driverDetect.DetectedInstrument
        If (e Is Nothing) OrElse (e.InstrumentConfig Is Nothing) Then Return

        ' Pause now
        If (timService IsNot Nothing) Then timService.Stop()
        If (m_driverDetect IsNot Nothing) Then m_driverDetect.Stop()

        ' Update the progress bar
        pbarConnecting.Value = pbarConnecting.Maximum
        lblConnectingProgressInfo.Text = String.Empty

        ' Show the results
        m_cfgInstrument = e.InstrumentConfig
        pnlConnectingFound.Visible = True
        pnlConnectingNotFound.Visible = False
        lblConnectingProgressHeader.Visible = False

        ' The picture is chosen by the instrument model from the 48x48 image list.
        Dim iImage As Integer = DortaTra.WinForms.ImageLists.Instruments.GetImageIndexFrom(e.InstrumentConfig.Model)
        picConnectingInstrument.Image = DortaTra.WinForms.ImageLists.Instruments.ImageList_48x48.Images(iImage)
        lblConnectingInstrument.Text = e.InstrumentConfig.Name
        lblConnectingSerialNumber.Text = e.InstrumentConfig.SerialNumber
        lblConnectingAddress.Text = e.InstrumentAddress.ToString()
        ' These limits bound the selection page; zero name slots shows the no-names text and keeps
        ' Next disabled.
        m_iLocationNameCount = e.LocationNameCount
        m_iMaxLocationNameLength = e.MaxLocationNameLength
        lblConnectingLocationCount.Text = m_iLocationNameCount.ToString()
        lblConnectingNextInfo.Visible = (m_iLocationNameCount > 0)
        lblConnectingNoNames.Visible = (m_iLocationNameCount <= 0)
        wizMain.NextButtonEnabled = (m_iLocationNameCount > 0)

    End Sub

    '/ <summary>
    '/ The detect driver has finished
    '/ </summary>
    Private Sub m_driverDetect_Finished(sender As Object, e As EventArgs) Handles m_driverDetect.Finished
        If (timService IsNot Nothing) Then timService.Stop()

        ' We finished when nothing was found on the bus
        If (m_cfgInstrument Is Nothing) Then
            pnlConnectingFound.Visible = False
            pnlConnectingNotFound.Visible = True

            pbarConnecting.Value = pbarConnecting.Maximum
            lblConnectingProgressInfo.Text = String.Empty
            Return
        End If

    End Sub

    '/ <summary>
    '/ The instruments has detected the instrument that was found
    '/ </summary>
    Private Sub m_driverUpload_DetectedInstrument(sender As Object, e As EventArgsDetectInstrument) Handles m_driverUpload.DetectedInstrument
        If (e Is Nothing) OrElse (e.InstrumentConfig Is Nothing) Then Return

        ' Keep checking if the instrument hasn't changed
        If Not e.InstrumentConfig.Equals(m_cfgInstrument) Then

            ' Pause now
            If (timService IsNot Nothing) Then timService.Stop()
            If (m_driverUpload IsNot Nothing) Then m_driverUpload.Stop()

            ' That is unusual, go back to the beginning
            MessageBox.Show(Strings.ErrorDataDownloadWizardInstrumentChanged, MessageBoxType.ErrorMessage)
            wizMain.GoToPage(pgConnectionSetup)
            Return
        End If

        ' Are there no location names on this instrument 
        If (e.LocationNameCount <= 0) Then

            ' Pause now
            If (timService IsNot Nothing) Then timService.Stop()
            If (m_driverUpload IsNot Nothing) Then m_driverUpload.Stop()

            ' Let's skip this sucker
            lblUploadProgress.Text = String.Empty
            lblUploadPercent.Text = String.Empty
            lblUploadDoNotUseInstrument.Visible = False
            lblUploadWarning.Visible = False
            pnlUploadFinished.Visible = False
            pnlUploadNoNames.Visible = True
        End If
    End Sub

    '/ <summary>
    '/ The upload driver has finished uploading the location names to the instrument.
    '/ </summary>
    Private Sub m_driverUpload_Finished(sender As Object, e As EventArgs) Handles m_driverUpload.Finished
        If (timService IsNot Nothing) Then timService.Stop()

        ' Completion fills the bar, hides the warnings and enables Next with focus on it.
        pbarUpload.Value = pbarUpload.Maximum
        lblUploadProgress.Text = String.Empty
        lblUploadPercent.Text = String.Empty
        lblUploadDoNotUseInstrument.Visible = False
        lblUploadWarning.Visible = False
        pnlUploadFinished.Visible = True
        wizMain.NextButtonEnabled = True
        wizMain.SetFocusOnNextButton()
    End Sub

    '/ <summary>
    '/ Timeout happened when uploading location names
    '/ </summary>
    Private Sub m_driverUpload_TimedOut(sender As Object, e As EventArgs) Handles m_driverUpload.TimedOut
        If (timService IsNot Nothing) Then timService.Stop()
        If (m_driverUpload IsNot Nothing) Then m_driverUpload.Stop()

        ' The timeout is logged as an error before the user is warned, then the wizard returns to
        ' connection setup.
        Dim sMessage As String = Strings.LogLocationUploadTimeout
        DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Error, sMessage, False)

        ' Warn the user about the error
        sMessage = Strings.ErrorLocationUploadWizardTimeout
        MessageBox.Show(sMessage, MessageBoxType.ErrorMessage)
        wizMain.GoToPage(pgConnectionSetup)
    End Sub

    '/ <summary>
    '/ We received information from the download instrument
    '/ </summary>
    Private Sub m_driverUpload_LoggingEvent(sender As Object, e As EventArgsDriverLog) Handles m_driverUpload.LoggingEvent
        If e Is Nothing Then Return

        ' Log information into the progress box
        lblUploadProgress.Text = e.Message
    End Sub

    '/ <summary>
    '/ We received information from the instrument
    '/ </summary>
    Private Sub m_driverUpload_UpdatedStatus(sender As Object, e As EventArgsDriver) Handles m_driverUpload.UpdatedStatus

        ' Update the download status if the page that the driver refers to is active
        If (m_driverUpload IsNot Nothing) AndAlso pgUploading.Visible Then

            ' Update the progress bar
            pbarUpload.Value = Math.Min(m_driverUpload.PercentUploaded, pbarUpload.Maximum)

            ' Update progress information
            Dim sText As String = String.Format(Strings.PercentInteger, m_driverUpload.PercentUploaded)
            lblUploadPercent.Text = sText
        End If

    End Sub

#End Region

#Region "Miscellaneous"

    '/ <summary>
    '/ The service loop
    '/ </summary>
    Private Sub timService_Tick(sender As Object, e As EventArgs) Handles timService.Tick
        ' Every service tick also resets the auto-logout, so a long detection or upload does not
        ' log the session out. It then services the connection, which drives both drivers.
        SecurityWindowServices.AutoLogout.Reset()
        If (m_ioConn IsNot Nothing) Then m_ioConn.Service()
    End Sub

    '/ <summary>
    '/ Can we abort the uploading location names to the instrument
    '/ </summary>
    Private Function CanAbortUpload() As Boolean
        ' No prompt is needed unless the upload page is current and the driver is neither stopped
        ' nor completed.
        If m_driverUpload Is Nothing Then Return True
        If wizMain.CurrentPage IsNot pgUploading Then Return True

        ' Not running right now
        If m_driverUpload.DriverState = DriverState.Stopped Then Return True

        ' DriverUpload has finished: it stops itself once the timer no longer services it
        If m_driverUpload.DriverState = DriverState.Stopping Then Return True

        ' Let's ask the user if they really want to stop this
        Dim sMessage As String = Strings.MessageLocationUploadWizardOkToAbort
        ' The timer is paused while the question is open, so the connection is not serviced until
        ' the user answers.
        If timService IsNot Nothing Then timService.Stop()
        Dim dlgResult As DialogResult = MessageBox.Show(sMessage, MessageBoxType.YesNo)
        If timService IsNot Nothing Then timService.Start()
        If (dlgResult <> Windows.Forms.DialogResult.Yes) Then Return False

        sMessage = Strings.LogLocationUploadCanceled
        DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Error, sMessage, False)
        Return True
    End Function

    '/ <summary>
    '/ Move a location list item up or down
    '/ </summary>
    Private Sub MoveLocationListItem(bMoveUp As Boolean)
        If lstLocations.SelectedItems.Count <= 0 Then Return
        Dim lvi As ListViewItem = lstLocations.SelectedItems(0)
        If lvi Is Nothing Then Return

        ' If we are moving up and the chosen item is the one already on top then we can't do anything, same goes true for 
        ' moving down if the selected item is the last one

        Dim iIndex As Integer = lvi.Index
        If (bMoveUp) Then iIndex -= 1 Else iIndex += 1
        ' Moving the top item up or the bottom item down does nothing.
        If (iIndex < 0) OrElse (iIndex >= lstLocations.Items.Count) Then Return

        ' Flip the data in the item
        Dim lviItem As ListViewItem = lstLocations.Items(iIndex)
        If (lviItem Is Nothing) Then Return
        ' Only the name and Tag are swapped, never the item Text, so the order column stays 1..n
        ' while the data moves. Moving item 3 up swaps its name and tag with item 2.
        Dim sData As String = lvi.SubItems(1).Text
        Dim objTag As Object = lvi.Tag
        lvi.SubItems(1).Text = lviItem.SubItems(1).Text
        lvi.Tag = lviItem.Tag
        lviItem.SubItems(1).Text = sData
        lviItem.Tag = objTag
        ' MultiSelect is off, so selecting the neighbour moves the selection with the data.
        lviItem.Selected = True
        lviItem.EnsureVisible()
    End Sub

    '/ <summary>
    '/ Updates the location buttons if any should be disabled
    '/ </summary>
    Private Sub UpdateLocationButtons()

        ' Is there something selected
        Dim lvi As ListViewItem = Nothing
        If lstLocations.SelectedItems.Count > 0 Then lvi = lstLocations.SelectedItems(0)

        ' Allow moving on if there is at least one location in the list
        If (wizMain.CurrentPage Is pgSelectLocations) Then wizMain.NextButtonEnabled = (lstLocations.Items.Count > 0)

        ' Add stays enabled while fewer names are listed than the instrument has slots.
        btnLocationAdd.Enabled = (lstLocations.Items.Count < m_iLocationNameCount)
        Dim bEnable As Boolean = Eval.IIf(lvi Is Nothing, False, True)
        btnLocationRemove.Enabled = bEnable
        btnLocationRemoveAll.Enabled = bEnable
        btnLocationUp.Enabled = bEnable
        btnLocationDown.Enabled = bEnable
        If lvi IsNot Nothing Then
            ' Up is disabled on the first item and Down on the last.
            btnLocationUp.Enabled = btnLocationUp.Enabled AndAlso (lvi.Index > 0)
            btnLocationDown.Enabled = btnLocationDown.Enabled AndAlso (lvi.Index < lstLocations.Items.Count - 1)
        End If

    End Sub

#End Region

End Class
End Namespace
