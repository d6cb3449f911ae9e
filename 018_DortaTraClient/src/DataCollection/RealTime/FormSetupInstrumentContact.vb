Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Instrumentation
Imports DortaTra.Database.Locations
Imports DortaTra.DataStructures.Instrumentation
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Instrumentation.IO
Imports DortaTra.DataStructures.Locations
Imports DortaTra.WinForms

Namespace DataCollection.RealTime
Public Class FormSetupInstrumentContact

    ''' <summary>
    ''' Can set ConfigInstrumentContact to edit an existing configuration.
    ''' Must set ConfigInstrumentContact to valid reference for use.
    ''' </summary>
    ''' <returns>REF to a ConfigInstrumentContact</returns>
    ''' <remarks>
    ''' If this is set to null, then DialogResult will be set to
    ''' DialogResult.Abort and the form will not display.
    ''' </remarks>
    Public Property ConfigInstrumentContact As ConfigInstrumentContact
        Get
            Return m_cfgContact
        End Get
        Set(value As ConfigInstrumentContact)
            m_cfgContact = value
        End Set
    End Property
    Dim m_cfgContact As ConfigInstrumentContact = Nothing

    ''' <summary>
    ''' Must set ConfigDriver to valid reference for use.
    ''' </summary>
    ''' <returns>REF to a ConfigDriver</returns>
    ''' <remarks>
    ''' If this is set to null, then DialogResult will be set to
    ''' DialogResult.Abort and the form will not display.
    ''' </remarks>
    Public Property ConfigDriver As ConfigDriver
        Get
            Return m_cfgDriver
        End Get
        Set(value As ConfigDriver)
            m_cfgDriver = value
        End Set
    End Property
    Dim m_cfgDriver As ConfigDriver = Nothing

    Private m_cfgDriverClone As ConfigDriver = Nothing


    Private Sub FormSetupInstrumentContact_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load
        'abort dialog
        If m_cfgContact Is Nothing OrElse
           m_cfgDriver Is Nothing Then
            DialogResult = DialogResult.Abort
            Exit Sub
        End If

        ' Edits go to a copy so the caller's driver config stays untouched until OK succeeds; a
        ' failed clone aborts like a missing config.
        m_cfgDriverClone = CType(m_cfgDriver.Clone(), ConfigDriver)

        If m_cfgDriverClone Is Nothing Then
            DialogResult = DialogResult.Abort
            Exit Sub
        End If

        chkEnable.Checked = m_cfgContact.Enabled
        chkBufferDownloadEnable.Checked = m_cfgContact.DataBufferDownloadEnabled
        chkDeleteBufferEnable.Checked = m_cfgContact.DeleteDataBufferEnabled

        ' Delete-buffer is usable only while the contact is enabled and download is checked; both
        ' CheckedChanged handlers repeat this rule and must stay in step.
        chkBufferDownloadEnable.Enabled = chkEnable.Checked
        chkDeleteBufferEnable.Enabled = chkEnable.Checked AndAlso chkBufferDownloadEnable.Checked
        ' Every connection type except DconSerial and DconEthernet counts as client, so the download
        ' option shows for it; the delete option additionally excludes Websocket.
        Dim isClient As Boolean = Not (m_cfgContact.ConnectionType = ConnectionType.DconSerial Or
                                       m_cfgContact.ConnectionType = ConnectionType.DconEthernet)
        Dim isLan As Boolean = isClient And Not (m_cfgContact.ConnectionType = ConnectionType.Websocket)
        chkBufferDownloadEnable.Visible = isClient
        chkDeleteBufferEnable.Visible = isLan

        'set text box with location name based on location id
        Dim cfgLoc As ConfigLocation = LocationServices.Items(m_cfgContact.LocationID)
        If cfgLoc Is Nothing Then
            txtLocation.Text = String.Empty
        Else
            txtLocation.Text = cfgLoc.NameLong
        End If
        ' The Tag holds the location id as a boxed Int32; the location button and OK read it back
        ' with DirectCast, so it must stay that type.
        txtLocation.Tag = m_cfgContact.LocationID

        'address combo setup
        SetupAddressCombo()

        'list limited driver types narrowing choices to ones matching connection type.
        cmbType.BeginUpdate()
        cmbType.Items.Clear()
        ' Only drivers matching the connection type are offered; cmbType is sorted, so indexes do
        ' not follow this Add order.
        Select Case m_cfgContact.ConnectionType
            Case ConnectionType.DconSerial, ConnectionType.DconEthernet
                cmbType.Items.Add(New DriverType(DriverTypeID.RtIcpDas7017))
                cmbType.Items.Add(New DriverType(DriverTypeID.RtIcpDas7045))
            Case ConnectionType.Websocket
                cmbType.Items.Add(New DriverType(DriverTypeID.RtLorledorApexZ))
            Case Else
                cmbType.Items.Add(New DriverType(DriverTypeID.RtLorledorApc))
                cmbType.Items.Add(New DriverType(DriverTypeID.RtLorledorManifoldController))
                cmbType.Items.Add(New DriverType(DriverTypeID.RtLorledorMiniManifoldController))
                cmbType.Items.Add(New DriverType(DriverTypeID.RtLorledorAmcManifoldController))
                cmbType.Items.Add(New DriverType(DriverTypeID.RtLorledorMiniMultiplexer))
                cmbType.Items.Add(New DriverType(DriverTypeID.RtLorledorToc))
                cmbType.Items.Add(New DriverType(DriverTypeID.RtLorledorActiveCountSampler))
                cmbType.Items.Add(New DriverType(DriverTypeID.RtLorledorApcCEMS))
        End Select
        'locate current driver in list
        Dim cfgDriver = DriverServices.Drivers(m_cfgContact.DriverID)
        Dim index = -1
        If cfgDriver IsNot Nothing Then
            index = cmbType.Items.IndexOf(cfgDriver.DriverType)
        End If
        ' Falls back to RtLorledorApc, else to the first entry; every branch adds at least one item, so
        ' index 0 exists.
        If index < 0 Then
            'locate default
            index = cmbType.Items.IndexOf(New DriverType(DriverTypeID.RtLorledorApc))
            If index < 0 Then
                index = 0
            End If
        End If
        cmbType.SelectedIndex = index
        cmbType.EndUpdate()
    End Sub

    Private Sub btnLocationSelect_Click(ByVal sender As Object, e As EventArgs) _
        Handles btnLocationSelect.Click
        Dim isSampler = False
        ' DconSerial and DconEthernet open the location picker in non-sampler mode; all other
        ' types use sampler mode.
        Select Case m_cfgContact.ConnectionType
            Case ConnectionType.DconSerial, ConnectionType.DconEthernet
                isSampler = False
            Case Else
                isSampler = True
        End Select
        Using formLoc As Locations.FormSelectLocation =
            New Locations.FormSelectLocation(isSampler, False)
        If formLoc IsNot Nothing Then
            formLoc.LocationID = DirectCast(txtLocation.Tag, Int32)
            If formLoc.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim cfgLoc As ConfigLocation = LocationServices.Items(formLoc.LocationID)
                If cfgLoc IsNot Nothing Then
                    txtLocation.Text = cfgLoc.NameLong
                    ' The Tag changes only when the chosen id resolves to a location, so a failed
                    ' lookup keeps the previous choice.
                    txtLocation.Tag = formLoc.LocationID
                End If
            End If
        End If
        End Using
    End Sub

    Private Sub btnDriverOptions_Click(ByVal sender As Object, e As EventArgs) _
        Handles btnDriverOptions.Click
        If m_cfgDriver Is Nothing OrElse m_cfgDriverClone Is Nothing Then Exit Sub

        If cmbType.SelectedIndex < 0 Then Exit Sub
        Dim driverType As DriverType = CType(cmbType.SelectedItem, DriverType)
        'prevent current state of clone from being lost
        If Not driverType.ID = DriverTypeID.None Then
            ' Runs before the driver form opens so a changed type is edited on a config of that
            ' type, not the old one.
            UpdateConfigDriverClone()
            Dim form As IFormSetupDriver = DriverFormFactory.MakeSetupForm(driverType)
            If form IsNot Nothing Then
                'config parameters are being edited in place.  Passing the clone 
                'allows them to be updated while preserving original - requirement 
                'of my multi-page cfgContact dialog design.
                form.Config = m_cfgDriverClone
                form.InstrumentContact = m_cfgContact  'associated contact
                form.Form.ShowDialog()
                form.Form.Dispose()
            End If
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, e As EventArgs) Handles btnOK.Click
        ' Keeps the dialog open on every early exit below; only the final line closes it with OK.
        DialogResult = DialogResult.None
        If m_cfgContact Is Nothing Then Exit Sub

        'validate:  no duplicate addresses - if there are, it shouldn't
        'have been possible - this is just a redundant double check

        If cmbAddress.SelectedIndex < 0 Then
            MessageBox.Show(Strings.ErrorRTInstrumentContactMustSelectAddress,
                            MessageBoxType.Error)
            cmbAddress.Focus()
            Exit Sub
        End If

        Dim locationId As Int32 = DirectCast(txtLocation.Tag, Int32)
        If Not LocationServices.Items.Contains(locationId) Then
            MessageBox.Show(Strings.ErrorRTInstrumentContactMustSelectLocation,
                            MessageBoxType.Error)
            txtLocation.Focus()
            Exit Sub
        End If

        If cmbType.SelectedIndex < 0 Then
            MessageBox.Show(Strings.ErrorRTInstrumentContactMustSelectDriver,
                            MessageBoxType.Error)
            cmbType.Focus()
            Exit Sub
        End If

        ' RtLorledorActiveCountSampler accepts only location ids up to 255; the dialog then stays open.
        If DriverTypeID.RtLorledorActiveCountSampler = CType(cmbType.SelectedItem, DriverType).ID AndAlso
           255 < locationId Then
            MessageBox.Show(String.Format(
                            Strings.RTBadLocationNumber,
                            Strings.DriverTypeLorledorActiveCountSampler,
                            255),
                            MessageBoxType.Error)
            Exit Sub
        End If

        ' If authentication fails nothing is written and the dialog stays open.
        Dim result As Boolean = SecurityWindowServices.AuthenticateCurrentUser()

        If result = True Then
            m_cfgContact.Enabled = chkEnable.Checked
            m_cfgContact.LocationID = locationId
            m_cfgContact.InstrumentAddress = DirectCast(cmbAddress.SelectedItem, Int32)
            m_cfgContact.DataBufferDownloadEnabled = chkBufferDownloadEnable.Checked
            m_cfgContact.DeleteDataBufferEnabled = chkDeleteBufferEnable.Checked

            UpdateConfigDriverClone()

            ' When either config lacks Parameters, the driver is left as it was and OK still
            ' proceeds.
            If m_cfgDriver IsNot Nothing AndAlso
               m_cfgDriverClone IsNot Nothing AndAlso
               m_cfgDriver.Parameters IsNot Nothing AndAlso
               m_cfgDriverClone.Parameters IsNot Nothing Then
                m_cfgDriver.DriverType = m_cfgDriverClone.DriverType
                ' The caller's driver object is updated in place rather than replaced.
                m_cfgDriver.Parameters.CopyFrom(m_cfgDriverClone.Parameters)
            End If
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub chkEnable_CheckedChanged(ByVal sender As Object, e As EventArgs) _
        Handles chkEnable.CheckedChanged
        chkBufferDownloadEnable.Enabled = chkEnable.Checked
        chkDeleteBufferEnable.Enabled = chkEnable.Checked AndAlso chkBufferDownloadEnable.Checked
    End Sub

    Private Sub chkBufferDownloadEnable_CheckedChanged(ByVal sender As Object, e As EventArgs) _
        Handles chkBufferDownloadEnable.CheckedChanged
        chkDeleteBufferEnable.Enabled = chkEnable.Checked AndAlso chkBufferDownloadEnable.Checked
    End Sub

    ''' <summary>
    ''' Setup address combo box.
    ''' </summary>
    Private Sub SetupAddressCombo()
        If m_cfgContact Is Nothing Then Exit Sub

        Dim al As ArrayList = New ArrayList()
        If al Is Nothing Then Exit Sub

        'list addresses already being used - these are potential 
        'conflicts and should not be allowed
        For Each cfgCI As ConfigInstrumentContact In InstrumentContactServices.InstrumentContacts
            ' Skips this contact itself and contacts on another connection type or connection id;
            ' only addresses on the same device conflict.
            If cfgCI Is Nothing Then Continue For

            'not itself
            'same connection type
            'same device
            If cfgCI Is m_cfgContact Then Continue For
            If Not cfgCI.ConnectionType = m_cfgContact.ConnectionType Then Continue For
            If Not cfgCI.ConnectionID = m_cfgContact.ConnectionID Then Continue For

            'add existing address on same device to list
            'if it fell thru above conditions	
            al.Add(cfgCI.InstrumentAddress)
        Next

        cmbAddress.BeginUpdate()
        cmbAddress.Items.Clear()
        'list address not already being used
        Dim index As Int32 = 1
        ' Offers addresses 1 to 99 not in use, e.g. with 3 and 7 taken the list is 1, 2, 4 to 6
        ' and 8 to 99, 97 entries.
        While index < 100
            If Not al.Contains(index) Then
                cmbAddress.Items.Add(index)
            End If
            index += 1
        End While

        'locate current address in list
        index = cmbAddress.Items.IndexOf(m_cfgContact.InstrumentAddress)
        If index < 0 Then
            index = 0
        End If
        cmbAddress.SelectedIndex = index
        cmbAddress.EndUpdate()
    End Sub

    ''' <summary>
    ''' Sets m_cfgDriverClone to a config for the current driver type if it differs,
    ''' otherwise leaves the clone unchanged.
    ''' </summary>
    Private Sub UpdateConfigDriverClone()

        If m_cfgDriver Is Nothing OrElse
           m_cfgDriverClone Is Nothing Then Exit Sub

        If cmbType.SelectedIndex < 0 Then Exit Sub
        Dim driverType As DriverType = CType(cmbType.SelectedItem, DriverType)
        If driverType.ID = DriverTypeID.None Then Exit Sub

        'prevent current state of clone from being lost
        If Not m_cfgDriverClone.DriverType.Equals(driverType) Then

            ' The clone is replaced only on a type change; switching back to the saved type
            ' recopies the saved config, otherwise the factory supplies a new config for that
            ' type. Edits made under the previous type are dropped.
            If m_cfgDriver.DriverType.Equals(driverType) Then
                m_cfgDriverClone = CType(m_cfgDriver.Clone(), ConfigDriver)
            Else
                m_cfgDriverClone = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(driverType)
            End If
        End If
    End Sub

End Class
End Namespace
