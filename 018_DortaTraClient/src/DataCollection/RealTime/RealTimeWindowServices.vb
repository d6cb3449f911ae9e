' Provides the window-side entry points for real-time data collection setup: creating and editing
' Modbus serial and Ethernet connections and instrument contacts, either through setup dialogs or
' from ApexDiscoveryInfo. The create paths share one order: build a config with new IDs, let a
' dialog or discovery data fill it, add it to its database store, call RealTimeServices.Update to
' sync the collection thread, then write a log entry. The edit paths clone the stored config
' before showing the dialog and pass edited and cloned objects to LogChanges after a successful
' Update. A shared 100 ms timer made in Init stays bound to the current main form.
Imports DortaTra.Client.Security
Imports DortaTra.Client.Locations
Imports DortaTra.WinForms
Imports Security

Namespace DataCollection.RealTime
    Public Class RealTimeWindowServices

        ''' <summary>
        ''' Private so the class is never instantiated; all of its state lives in shared members of
        ''' RealTimeServices and the database services.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Runs once, before the first use of any shared member, including Init, so the handler is
        ''' attached before Init calls it directly; it is never detached and so stays attached for
        ''' the life of the application.
        ''' </summary>
        Shared Sub New()
            AddHandler AppInfo.MainFormChanged, AddressOf AppInfo_MainFormChanged
        End Sub

        ''' <summary>
        ''' Creates the collection timer and then binds it to the current main form. The order
        ''' matters: the handler returns at once while DataCollectionTimer is Nothing, so a
        ''' main-form change before Init has no effect, and the direct call here catches up.
        ''' </summary>
        Public Shared Sub Init()
            'Initialize the RealTime Data Collection Timers
            Dim intervalMS As Integer = 100
            ' Enabled is False, so no Elapsed events fire until collection is switched on
            ' elsewhere. Calling Init again replaces the timer object held by RealTimeServices.
            Global.Instrumentation.RealTimeServices.DataCollectionTimer = New Timers.Timer(intervalMS) With {.Enabled = False}

            'Setup application event handlers
            AppInfo_MainFormChanged(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Returns the new serial connection, or Nothing when authority is missing, there is no
        ''' valid user, the dialog is not confirmed or the store rejects the add.
        ''' </summary>
        Public Shared Function CreateSerialConnection() As DortaTra.Database.Instrumentation.IO.ConfigConnSerial
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then Return Nothing
            ' A missing current user or a UserID of -1 ends the method the same way as a cancelled
            ' dialog, so callers cannot tell these cases apart.
            Dim curUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            If curUser Is Nothing Then Return Nothing
            If curUser.UserID = -1 Then Return Nothing

            ' The concrete object is always a Modbus serial config; the base type lets the form
            ' hand back whatever its Config holds.
            Dim cfg As DortaTra.Database.Instrumentation.IO.ConfigConnSerial = New DortaTra.Database.Instrumentation.IO.ConfigConnSerialModbus
            Using frm As FormSetupConnSerial = New FormSetupConnSerial
            If cfg Is Nothing OrElse frm Is Nothing Then Return Nothing
            frm.Config = cfg

            ' Returning inside the Using block still disposes the form, and nothing has been added
            ' or logged yet, so a cancel leaves the stores unchanged.
            If frm.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Return Nothing
            cfg = frm.Config
            End Using

            'Add a new connection
            cfg.ConnectionID = DortaTra.Database.Instrumentation.ConnectionServices.get_NewConnectionID(DataStructures.Instrumentation.IO.ConnectionType.ModbusSerial)
            ' The ID is requested for ModbusSerial only after the dialog is confirmed. Update and
            ' logging run only when Add succeeds.
            If Not DortaTra.Database.Instrumentation.ConnectionServices.SerialConnections.Add(cfg) Then Return Nothing

            'Sync to collection thread
            Global.Instrumentation.RealTimeServices.Update()

            'Add to the log
            Dim sLog As String = String.Format(DortaTra.Core.Strings.LogRTConnectionAdded, cfg.Name)
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, sLog, False)

            Return cfg
        End Function

        ''' <summary>
        ''' Returns None when admin authority is missing, Abort when the connection is not found,
        ''' cannot be cloned or Update fails, and otherwise the dialog's own result.
        ''' </summary>
        Public Shared Function SetupSerialConnection(iConnID As Integer) As System.Windows.Forms.DialogResult
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then Return DialogResult.None

            'Get Config
            Dim cfgConn As DortaTra.Database.Instrumentation.IO.ConfigConnSerial = DortaTra.Database.Instrumentation.ConnectionServices.SerialConnections(iConnID)
            If cfgConn Is Nothing Then Return DialogResult.Abort
            ' The clone is taken before the form sees the object and serves as the "before"
            ' snapshot that LogChanges compares against.
            Dim cfgConnOriginal As DortaTra.Database.Instrumentation.IO.ConfigConnSerial = cfgConn.Clone
            If cfgConnOriginal Is Nothing Then Return DialogResult.Abort

            'Setup Config
            Using frm As FormSetupConnSerial = New FormSetupConnSerial
            If frm Is Nothing Then Return DialogResult.Abort
            ' The form is handed the stored object itself, not a copy, so the clone is the only
            ' record of the prior values.
            frm.Config = cfgConn
            Dim result As System.Windows.Forms.DialogResult = frm.ShowDialog
            ' Any non-OK result, such as Cancel, is passed straight back without Update or
            ' logging.
            If Not result = DialogResult.OK Then Return result

            'Save Config changes
            If Not Global.Instrumentation.RealTimeServices.Update() Then Return DialogResult.Abort
            ' Logging happens only after Update returns True; arguments are the edited object
            ' first and the original second.
            Global.Instrumentation.RealTimeServices.LogChanges(cfgConn, cfgConnOriginal)

            'Return result
            Return result
            End Using
        End Function

        ''' <summary>
        ''' Same flow as CreateSerialConnection, but the dialog edits a Modbus Ethernet config and
        ''' the result goes into EthernetConnections.
        ''' </summary>
        Public Shared Function CreateEthernetConnection() As DortaTra.Database.Instrumentation.IO.ConfigConnEthernet
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then Return Nothing
            Dim curUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            If curUser Is Nothing Then Return Nothing
            If curUser.UserID = -1 Then Return Nothing

            Dim cfg As DortaTra.Database.Instrumentation.IO.ConfigConnEthernet = New DortaTra.Database.Instrumentation.IO.ConfigConnEthernetModbus
            Using frm As New Configuration.FormSetupConnEthernet
            If cfg Is Nothing OrElse frm Is Nothing Then Return Nothing
            frm.Config = cfg

            If frm.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Return Nothing
            cfg = frm.Config
            End Using

            'Add the connection
            cfg.ConnectionID = DortaTra.Database.Instrumentation.ConnectionServices.get_NewConnectionID(DataStructures.Instrumentation.IO.ConnectionType.ModbusEthernet)
            ' The ID is drawn for the ModbusEthernet type; a failed Add returns Nothing before
            ' sync and logging.
            If Not DortaTra.Database.Instrumentation.ConnectionServices.EthernetConnections.Add(cfg) Then Return Nothing

            'Sync to collection thread
            Global.Instrumentation.RealTimeServices.Update()

            'Add to the log
            Dim sLog As String = String.Format(DortaTra.Core.Strings.LogRTConnectionAdded, cfg.Name)
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, sLog, False)

            Return cfg
        End Function

        ''' <summary>
        ''' Builds an Ethernet-family connection straight from discovery data with no dialog and no
        ''' authority or user check in this method. It refuses an IP address already used by any
        ''' Ethernet connection, picks websocket or Modbus by the device type, then adds, syncs and
        ''' logs like the dialog paths.
        ''' </summary>
        Public Shared Function CreateDiscoveredEthernetConnection(apex As WpfForms.ApexZ.ApexDiscoveryInfo) As DortaTra.Database.Instrumentation.IO.ConfigConnEthernet

            'Parse IP Address
            Dim discoveredIPAddress As Net.IPAddress = Net.IPAddress.Parse(apex.IpAddress)
            ' CUShort limits the port to 0 to 65535; a value outside that range raises an overflow
            ' error instead of being stored.
            Dim discoveredPort As Integer = CUShort(apex.IpPort)

            'Check if we already have an Ethernet Connection with this IP Address
            For Each cfgEthernet As DortaTra.Database.Instrumentation.IO.ConfigConnEthernet In DortaTra.Database.Instrumentation.ConnectionServices.EthernetConnections
                If cfgEthernet Is Nothing Then Continue For
                ' IPAddress.Equals compares address values, and the port is not considered, so a
                ' device on a known IP but a different port is still refused with a message.
                If cfgEthernet.IPAddress.Equals(discoveredIPAddress) Then
                    MessageBox.Show(Core.Strings.ErrorConnectionIPAddressNotUnique, MessageBoxType.CriticalMessage)
                    Return Nothing
                End If
            Next

            'Create local variable to newly connection
            Dim cfg As DortaTra.Database.Instrumentation.IO.ConfigConnEthernet = Nothing
            ' Lower-casing makes the substring tests case-insensitive. "json" is tested first, so
            ' a type string containing both "json" and "modbus" yields a websocket connection; any
            ' other type returns Nothing without a message.
            Dim apexType As String = apex.ApexType.ToLower
            If apexType.Contains("json") Then
                cfg = New DortaTra.Database.ConfigConnWebsocket
            ElseIf apexType.Contains("modbus") Then
                ' For Modbus devices the discovered port is overwritten with 502, so apex.IpPort
                ' only matters for the json case.
                discoveredPort = 502
                cfg = New DortaTra.Database.Instrumentation.IO.ConfigConnEthernetModbus
            Else
                Return Nothing
            End If

            'Set default values
            cfg.ConnectionID = DortaTra.Database.Instrumentation.ConnectionServices.get_NewConnectionID(cfg.ConnectionType)
            cfg.Enabled = True
            cfg.IPAddress = discoveredIPAddress
            cfg.Port = discoveredPort

            'Add the connection
            If Not DortaTra.Database.Instrumentation.ConnectionServices.EthernetConnections.Add(cfg) Then Return Nothing

            'Sync to collection thread
            Global.Instrumentation.RealTimeServices.Update()

            'Add to the log
            Dim sLog As String = String.Format(DortaTra.Core.Strings.LogRTConnectionAdded, cfg.Name)
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, sLog, False)

            Return cfg
        End Function

        ''' <summary>
        ''' Same result codes as SetupSerialConnection; here the form's Config is read back after
        ''' OK, so LogChanges compares the object the form ends with against the clone.
        ''' </summary>
        Public Shared Function SetupEthernetConnection(iConnID As Integer) As System.Windows.Forms.DialogResult
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then Return DialogResult.None

            'Get Config
            Dim cfgConn As DortaTra.Database.Instrumentation.IO.ConfigConnEthernet = DortaTra.Database.Instrumentation.ConnectionServices.EthernetConnections(iConnID)
            If cfgConn Is Nothing Then Return DialogResult.Abort
            Dim cfgConnOriginal As DortaTra.Database.Instrumentation.IO.ConfigConnEthernet = cfgConn.Clone
            If cfgConnOriginal Is Nothing Then Return DialogResult.Abort

            'Setup Config
            Using frm As New Configuration.FormSetupConnEthernet
            If frm Is Nothing Then Return DialogResult.Abort
            frm.Config = cfgConn
            Dim result As System.Windows.Forms.DialogResult = frm.ShowDialog
            If result <> DialogResult.OK Then Return result
            cfgConn = frm.Config

            'Save Config changes
            If Not Global.Instrumentation.RealTimeServices.Update() Then Return DialogResult.Abort
            Global.Instrumentation.RealTimeServices.LogChanges(cfgConn, cfgConnOriginal)

            'Return result
            Return result
            End Using
        End Function

        ''' <summary>
        ''' Adds an APC-driver contact to an existing connection through the setup dialog. It checks
        ''' the edition-wide instrument limit and the per-connection driver limit before building
        ''' anything, assigns fresh driver and contact IDs linked together, then adds the driver
        ''' before the contact, syncs and logs.
        ''' </summary>
        Public Shared Function CreateInstrumentContact(cfgConn As DataStructures.Instrumentation.IO.ConfigConn) As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact
            ' The null check comes before the authority check, so a null connection returns
            ' Nothing without any prompt.
            If cfgConn Is Nothing Then Return Nothing
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then Return Nothing
            Dim curUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            If curUser Is Nothing Then Return Nothing
            If curUser.UserID = -1 Then Return Nothing

            'Check if we have exceeded the maximum number of instruments allowed in the runtime edition
            If Not Global.Instrumentation.RealTimeServices.UnlimitedInstrumentsSupported Then
                ' The limit is total contacts across all connections: with MaxInstruments of 10
                ' and 10 contacts already stored, an 11th is refused with a warning.
                If DortaTra.Database.Instrumentation.InstrumentContactServices.InstrumentContacts.Count >= Global.Instrumentation.RealTimeServices.MaxInstruments Then
                    'Report error and exit
                    Dim sInfo As String = Core.Strings.ErrorRTInstrumentContactCantAddMore
                    sInfo = String.Format(sInfo, Global.Instrumentation.RealTimeServices.MaxInstruments.ToString)
                    MessageBox.Show(sInfo, MessageBoxType.WarningMessage)
                    Return Nothing
                End If
            End If

            'Check if we have Exceeded the number of instruments that can be attached to a connection
            Dim ioConn As DataStructures.Instrumentation.IO.IoConn = DortaTra.Database.Instrumentation.ConnectionServices.GetIoConnectionsByType(cfgConn.ConnectionType)(cfgConn.ConnectionID)
            If ioConn IsNot Nothing Then
                ' With MaxInstruments of 4 on the connection and 4 drivers attached, Count >= 4
                ' refuses the add; the message shows the current count, not the limit.
                If ioConn.Drivers.Count >= cfgConn.MaxInstruments Then
                    'Report error and exit
                    Dim sInfo As String = Core.Strings.ErrorRTConfigConnMaxInstrumentsExceeded
                    sInfo = String.Format(sInfo, ioConn.Drivers.Count)
                    MessageBox.Show(sInfo, MessageBoxType.WarningMessage)
                    Return Nothing
                End If
            End If

            'Setup the contact
            Dim cfgContact As New DataStructures.Instrumentation.Drivers.ConfigInstrumentContact
            ' Dialog-created contacts always get the RtLorledorApc driver type; the ApexZ driver
            ' is used only by the two methods below.
            Dim cfgDriver As DataStructures.Instrumentation.Drivers.ConfigDriver = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(DataStructures.Instrumentation.Drivers.DriverTypeID.RtLorledorApc)
            If cfgContact Is Nothing OrElse cfgDriver Is Nothing Then Return Nothing
            ' IDs are set before the dialog so the form sees a contact already linked to its
            ' connection and driver.
            cfgDriver.DriverID = DortaTra.Database.DriverServices.NewDriverID
            cfgContact.ContactID = DortaTra.Database.Instrumentation.InstrumentContactServices.NewInstrumentContactID
            cfgContact.ConnectionID = cfgConn.ConnectionID
            cfgContact.ConnectionType = cfgConn.ConnectionType
            cfgContact.DriverID = cfgDriver.DriverID

            'Send the user setup screens
            Using frm As FormSetupInstrumentContact = New FormSetupInstrumentContact
            If frm Is Nothing Then Return Nothing
            ' The form gets both objects, and after OK these same instances are the ones added to
            ' the stores.
            frm.ConfigInstrumentContact = cfgContact
            frm.ConfigDriver = cfgDriver

            'Get the input
            If frm.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return Nothing
            End Using

            'Add to the Data Stores
            If Not DortaTra.Database.DriverServices.Drivers.Add(cfgDriver) Then Return Nothing
            ' The driver is added before the contact that refers to it by DriverID.
            If Not DortaTra.Database.Instrumentation.InstrumentContactServices.InstrumentContacts.Add(cfgContact) Then Return Nothing

            'Sync to collection thread
            Global.Instrumentation.RealTimeServices.Update()

            'Add to the log
            Dim sLog As String = String.Format(DortaTra.Core.Strings.LogRTInstrumentContactAdded, cfgContact.InstrumentAddress.ToString, cfgConn.Name)
            ' The log line uses the contact's instrument address and the connection name, not the
            ' contact ID.
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, sLog, False)

            'Return new config to calling routine
            Return cfgContact
        End Function

        ''' <summary>
        ''' By default an Apex Contact has no Locations until you add them
        ''' </summary>
        ''' <param name="cfgConn"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CreateDefaultApexZContact(cfgConn As DataStructures.Instrumentation.IO.ConfigConn) As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact
            'Set the return codes
            'NoLocationFound > -1: Can be used to add locations, see cfgContact.Enabled boolean before assigning locations
            'NoLocationFound = -1: No available location was found
            Dim NoLocationFound As Integer = -1
            ' Builds an ApexZ contact with no dialog. LocationID is taken from the scan below,
            ' InstrumentAddress is 1 and both buffer options are off. Unlike
            ' CreateInstrumentContact, no instrument-count limits or current user are checked.
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then Return Nothing
            Dim cfgContact As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact = New DataStructures.Instrumentation.Drivers.ConfigInstrumentContact
            Dim cfgDriver As DataStructures.Instrumentation.Drivers.ConfigDriver = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(DataStructures.Instrumentation.Drivers.DriverTypeID.RtLorledorApexZ)
            If cfgContact Is Nothing OrElse cfgDriver Is Nothing Then Return Nothing
            cfgDriver.DriverID = DortaTra.Database.DriverServices.NewDriverID
            cfgContact.ContactID = DortaTra.Database.Instrumentation.InstrumentContactServices.NewInstrumentContactID
            cfgContact.ConnectionID = cfgConn.ConnectionID
            cfgContact.ConnectionType = cfgConn.ConnectionType
            cfgContact.DriverID = cfgDriver.DriverID
            cfgContact.Enabled = True
            ' The first number from 1 to 999 that no contact's LocationID uses becomes the
            ' LocationID. Driver parameters are not checked here.
            For locationNum As Integer = DortaTra.DataStructures.Locations.Constants.MinLocationID To DortaTra.DataStructures.Locations.Constants.MaxLocationID
                Dim existingContact As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact
                ' Cast throws if any stored item is not a ConfigInstrumentContact. The whole
                ' contact list is re-scanned for each candidate number, so cost grows with
                ' candidates times contacts.
                existingContact = DortaTra.Database.Instrumentation.InstrumentContactServices.InstrumentContacts.Cast(Of DataStructures.Instrumentation.Drivers.ConfigInstrumentContact)().FirstOrDefault(Function(c) c.LocationID = locationNum)

                If existingContact Is Nothing Then
                    'break when existing contact is nothing 
                    NoLocationFound = locationNum
                    Exit For
                End If
            Next
            'If no empty location was found up to 999 disable current contact and return error
            If NoLocationFound < 1 Then
                cfgContact.Enabled = False
                Dim sInfo As String = "Failed to add device, There are not available locations"
                MessageBox.Show(sInfo, MessageBoxType.ErrorMessage)
                ' Returning here happens before any store is touched, so a full location range
                ' adds no driver or contact.
                Return Nothing
            End If
            cfgContact.LocationID = NoLocationFound
            ' Address 1 is a fixed default; two contacts made this way share that address and
            ' differ only by LocationID.
            cfgContact.InstrumentAddress = 1
            cfgContact.DeleteDataBufferEnabled = False
            cfgContact.DataBufferDownloadEnabled = False

            'Add to the Data Stores
            If Not DortaTra.Database.DriverServices.Drivers.Add(cfgDriver) Then Return Nothing
            ' Same order as the dialog path: driver first, then contact, and Update and logging
            ' only when both adds succeed.
            If Not DortaTra.Database.Instrumentation.InstrumentContactServices.InstrumentContacts.Add(cfgContact) Then Return Nothing

            'Sync to collection thread
            Global.Instrumentation.RealTimeServices.Update()

            'Add to the log
            Dim sLog As String = String.Format(DortaTra.Core.Strings.LogRTInstrumentContactAdded, cfgContact.InstrumentAddress.ToString, cfgConn.Name)
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, sLog, False)

            'Return new config to calling routine
            Return cfgContact
        End Function

        ''' <summary>
        ''' Adds a contact for a discovered device with no dialog. The driver type follows the
        ''' device type: json means ApexZ, modbus means APC, anything else returns Nothing. The free
        ''' location is the first number that neither a contact's LocationID nor any numeric analog
        ''' location parameter of a driver already claims.
        ''' </summary>
        Public Shared Function CreateDiscoveredInstrumentContact(cfgConn As DataStructures.Instrumentation.IO.ConfigConn, instrumentProp As WpfForms.ApexZ.ApexDiscoveryInfo) As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact
            'Set the return codes
            'NoLocationFound > -1: Can be used to add locations, see cfgContact.Enabled boolean before assigning locations
            'NoLocationFound = -1: No available location was found
            Dim NoLocationFound As Integer = -1
            'Check for user authority
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then Return Nothing
            'Setup the contact, driver, instrumentprop
            Dim cfgContact As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact = New DataStructures.Instrumentation.Drivers.ConfigInstrumentContact
            Dim cfgDriver As DataStructures.Instrumentation.Drivers.ConfigDriver

            ' As in CreateDiscoveredEthernetConnection, "json" wins when both substrings appear.
            Dim apexType As String = instrumentProp.ApexType.ToLower
            If apexType.Contains("json") Then
                cfgDriver = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(DataStructures.Instrumentation.Drivers.DriverTypeID.RtLorledorApexZ)
            ElseIf apexType.Contains("modbus") Then
                cfgDriver = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(DataStructures.Instrumentation.Drivers.DriverTypeID.RtLorledorApc)
            Else
                Return Nothing
            End If

            If cfgContact Is Nothing OrElse cfgDriver Is Nothing Then Return Nothing

            'Set default values
            cfgDriver.DriverID = DortaTra.Database.DriverServices.NewDriverID
            cfgContact.ContactID = DortaTra.Database.Instrumentation.InstrumentContactServices.NewInstrumentContactID
            cfgContact.ConnectionID = cfgConn.ConnectionID
            cfgContact.ConnectionType = cfgConn.ConnectionType
            cfgContact.DriverID = cfgDriver.DriverID
            cfgContact.Enabled = True

            'Find available location and return
            Dim contacts = DortaTra.Database.Instrumentation.InstrumentContactServices.InstrumentContacts.OfType(Of DortaTra.DataStructures.Instrumentation.Drivers.ConfigInstrumentContact).ToList

            'Get connection and driver information
            Dim viewModels = From cts In contacts
                             From con In (From contact In contacts
                                          Select connection = DortaTra.Database.Instrumentation.ConnectionServices.GetConnection(contact.ConnectionType, contact.ConnectionID)
                                          Where connection.ConnectionID.Equals(cts.ConnectionID)).DefaultIfEmpty
                             From drv In (From driver In DortaTra.Database.DriverServices.Drivers.OfType(Of DortaTra.DataStructures.Instrumentation.Drivers.ConfigDriver)()
                                          Where driver.DriverID.Equals(cts.DriverID)).DefaultIfEmpty
                             Select New DortaTra.Client.Locations.LocationDetails() With {.Contact = cts, .Connection = con, .Driver = drv}

            'Instantiate Dictionary Result
            Dim Results As New Dictionary(Of Integer, List(Of DortaTra.Client.Locations.LocationDetails))
            'Assumes LOC# for _Analog_xx_Location Parameter in driver
            Dim regexValueText As String = "analog_{0:00}_location".Replace("{0:00}", "[0-9]+")
            ' Results maps each claimed location number to the LocationDetails that claim it. Each
            ' contact adds its own LocationID, and its driver adds every numeric analog location
            ' value. A contact can appear in several rows of viewModels, which only lengthens the
            ' lists; availability depends on the keys alone.
            viewModels.ToList.ForEach(Sub(loc)
                                          ' Append when the key exists, create a one-item list
                                          ' otherwise, so two contacts on the same LocationID both
                                          ' stay listed.
                                          If Results.ContainsKey(loc.Contact.LocationID) Then
                                              Results(loc.Contact.LocationID).Add(loc)
                                          Else
                                              Results.Add(loc.Contact.LocationID, New List(Of DortaTra.Client.Locations.LocationDetails) From {loc})
                                          End If
                                          ' Driver is Nothing when DefaultIfEmpty found no driver
                                          ' with the contact's DriverID; then only the contact's
                                          ' LocationID is claimed.
                                          If loc.Driver IsNot Nothing Then
                                              loc.Driver.Parameters.OfType(Of DataStructures.Instrumentation.Drivers.ConfigDriverParam).Where(
                                                  Function(param)
                                                      'Pull the location value(s) from driver parameters
                                                      Dim match As System.Text.RegularExpressions.Match
                                                      ' The pattern becomes analog_[0-9]+_location,
                                                      ' matched without anchors and case-sensitively, so
                                                      ' "x_analog_3_location" matches but
                                                      ' "Analog_01_Location" does not.
                                                      match = System.Text.RegularExpressions.Regex.Match(param.Key, regexValueText)
                                                      Return match.Success
                                                  End Function).Where(Function(param)
                                                                          'Confirm it is numeric value
                                                                          Return Integer.TryParse(param.Value, Nothing)
                                                                      End Function).Select(Function(param)
                                                                                                'Add locations from the driver to be the results
                                                                                                Return Integer.Parse(param.Value)
                                                                                            End Function).ToList.ForEach(Sub(locNum)
                                                                                                                             ' Example: a contact at LocationID 5 whose driver
                                                                                                                             ' has analog_01_location "7" and analog_02_location
                                                                                                                             ' "x" claims 5 and 7; "x" fails TryParse and is
                                                                                                                             ' dropped before Integer.Parse runs.
                                                                                                                             If Results.ContainsKey(locNum) Then
                                                                                                                                 Results(locNum).Add(loc)
                                                                                                                             Else
                                                                                                                                 Results.Add(locNum, New List(Of DortaTra.Client.Locations.LocationDetails) From {loc})
                                                                                                                             End If
                                                                                                                         End Sub)
                                          End If
                                      End Sub)
            'Check for first available location
            For locationNum As Integer = DortaTra.DataStructures.Locations.Constants.MinLocationID To DortaTra.DataStructures.Locations.Constants.MaxLocationID
                'exit loop when available location is found
                If Results.ContainsKey(locationNum) = False Then
                    ' Example: with claimed keys 1, 2, 3 and 7, the first free number is 4.
                    NoLocationFound = locationNum
                    Exit For
                End If
            Next
            'disable current contact and return error if no empty location is found up to 999
            If NoLocationFound < 1 Then
                cfgContact.Enabled = False
                Dim sInfo As String = "Failed to add device, There are not available locations"
                MessageBox.Show(sInfo, MessageBoxType.ErrorMessage)
                ' Nothing is added when no location is free, so the stores stay unchanged.
                Return Nothing
            End If
            'Assign default value and return
            cfgContact.LocationID = NoLocationFound
            cfgContact.InstrumentAddress = 1
            'Assign WpfForm parameters
            cfgContact.DataBufferDownloadEnabled = instrumentProp.DataBufferEnable
            cfgContact.DeleteDataBufferEnabled = False
            'Add to the Data Stores
            If Not DortaTra.Database.DriverServices.Drivers.Add(cfgDriver) Then Return Nothing
            ' Driver first, then contact; a failed add skips sync and logging.
            If Not DortaTra.Database.Instrumentation.InstrumentContactServices.InstrumentContacts.Add(cfgContact) Then Return Nothing

            'Sync to collection thread
            Global.Instrumentation.RealTimeServices.Update()

            'Add to the log
            Dim sLog As String = String.Format(DortaTra.Core.Strings.LogRTInstrumentContactAdded, cfgContact.InstrumentAddress.ToString, cfgConn.Name)
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, sLog, False)

            'Return new config to calling routine
            Return cfgContact
        End Function

        ''' <summary>
        ''' Edits a contact and its driver together through one dialog. Returns None without admin
        ''' authority, Abort when the contact or its driver is missing, a clone fails or Update
        ''' fails, and otherwise the dialog result.
        ''' </summary>
        Public Shared Function SetupInstrumentContact(iContactID As Integer) As System.Windows.Forms.DialogResult
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then Return DialogResult.None

            'Make copies of the original config value in case we need to log any changes
            Dim cfgContact As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact = DortaTra.Database.Instrumentation.InstrumentContactServices.InstrumentContacts(iContactID)
            If cfgContact Is Nothing Then Return DialogResult.Abort
            ' The driver is found through the contact's DriverID, which the create methods set
            ' from the new driver.
            Dim cfgDriver As DataStructures.Instrumentation.Drivers.ConfigDriver = DortaTra.Database.DriverServices.Drivers(cfgContact.DriverID)
            If cfgDriver Is Nothing Then Return DialogResult.Abort
            ' Both clones are taken before the form runs so each LogChanges call has a "before"
            ' snapshot.
            Dim cfgContactOriginal As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact = cfgContact.Clone
            If cfgContactOriginal Is Nothing Then Return DialogResult.Abort
            Dim cfgDriverOriginal As DataStructures.Instrumentation.Drivers.ConfigDriver = cfgDriver.Clone
            If cfgDriverOriginal Is Nothing Then Return DialogResult.Abort

            'Setup Config
            Using frm As FormSetupInstrumentContact = New FormSetupInstrumentContact
            If frm Is Nothing Then Return DialogResult.Abort
            frm.ConfigInstrumentContact = cfgContact
            frm.ConfigDriver = cfgDriver
            Dim result As DialogResult = frm.ShowDialog

            ' Non-OK results return without Update or logging.
            If result <> DialogResult.OK Then Return result

            'Save Config changes
            If Not Global.Instrumentation.RealTimeServices.Update() Then Return DialogResult.Abort
            'log changes
            Global.Instrumentation.RealTimeServices.LogChanges(cfgContact, cfgContactOriginal)
            ' Contact changes are logged before driver changes, each against its own clone.
            Global.Instrumentation.RealTimeServices.LogChanges(cfgDriver, cfgDriverOriginal)

            'Return result
            Return result
            End Using
        End Function

        ''' <summary>
        ''' Keeps the collection timer's Elapsed events marshalled to whichever form is currently
        ''' the main form. Called by the MainFormChanged event and once from Init with a Nothing
        ''' sender.
        ''' </summary>
        Private Shared Sub AppInfo_MainFormChanged(sender As Object, e As EventArgs)
            'Invoke collection events on Client thread
            'Note: Using TimerBase.SynchronizingObject will automatically cause each event call back to be invoked using ISynchronizeInvoke.BeginInvoke
            Dim timer As Timers.Timer = Global.Instrumentation.RealTimeServices.DataCollectionTimer
            If timer Is Nothing Then Return
            ' The running state is read before Stop so collection can be resumed after the timer
            ' is rebound.
            Dim bRunning As Boolean = Global.Instrumentation.RealTimeServices.DataCollectionEnabled
            ' Stopping first means no Elapsed callback is raised while SynchronizingObject is
            ' being switched.
            timer.Stop()
            timer.SynchronizingObject = AppInfo.MainForm
            If bRunning Then
                ' With no main form to marshal to, collection stays stopped even if it was
                ' running.
                If timer.SynchronizingObject Is Nothing Then Return
                ' Collection is restarted through the service's DataCollectionEnabled property
                ' rather than timer.Start.
                Global.Instrumentation.RealTimeServices.DataCollectionEnabled = True
            End If
        End Sub

    End Class
End Namespace
