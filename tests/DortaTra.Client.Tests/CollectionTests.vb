Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows.Forms
Imports Bribelio.Core.Multitasking
Imports DortaTra.Client.DataCollection.Downloads
Imports DortaTra.Client.DataCollection.RealTime
Imports DortaTra.Client.Locations
Imports DortaTra.Database
Imports DortaTra.Database.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Instrumentation
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.Database.Instrumentation.IO
Imports DortaTra.Database.Locations
Imports DortaTra.Database.Statuses
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Instrumentation.IO
Imports StarCounter

''' <summary>
''' A temporary copy of the new main database opened as the client opens it (free-trial licence,
''' services in start order, login disabled so the built-in administrator is current).
''' </summary>
Public Class CollectionDatabase
    Inherits ClientDatabase

    ''' <summary>
    ''' Runs after the base constructor has opened the copied database and started the shared
    ''' services. It then starts the status, alarm and real-time services in that order and makes
    ''' GodUserID the current user, so the dialogs below run as that user.
    ''' </summary>
    Public Sub New()
        MyBase.New("collection")
        StatusServices.Init()
        DortaTra.Database.Alarming.AlarmServices.Init()
        Global.Instrumentation.RealTimeServices.Init()
        UserServices.CurrentUserID = UserServices.GodUserID
    End Sub
End Class

''' <summary>
''' xUnit builds one CollectionDatabase and hands it to every test in this class, so rows one test
''' stores stay visible to the others. Test order is not fixed, so the assertions count relative to
''' what is already there (a count taken first, the locations in use) rather than from zero.
''' </summary>
Public Class CollectionTests
    Implements IClassFixture(Of CollectionDatabase)

    Private ReadOnly m_db As CollectionDatabase

    Public Sub New(db As CollectionDatabase)
        m_db = db
    End Sub

    <Fact>
    Public Sub ConnectionsAreCreatedThroughTheirDialogsAndContactsStopAtTheLicenceGate()
        ' Ethernet: the dialog's address, port and protocol are stored under a new ID.
        Dim ethForm As Form = Nothing
        ' The handler is registered before the call that opens the dialog, because
        ' CreateEthernetConnection blocks in a modal loop. Application.Idle fires inside that
        ' loop, where the handler fills the fields and presses OK.
        WhenShown("FormSetupConnEthernet", Sub(f)
                                               ethForm = f
                                               ' Choosing DCON puts its default port in, so the port comes after.
                                               Ctl(Of ComboBox)(f, "cmbProtocol").SelectedIndex = 1
                                               Ctl(Of Control)(f, "txtIPAddress").Text = "127.0.0.1"
                                               Ctl(Of NumericUpDown)(f, "udPort").Value = 5020
                                               Ctl(Of Button)(f, "btnOK").PerformClick()
                                           End Sub)
        ' Returns the stored connection when the dialog ends with OK. The cancelled serial case
        ' further down shows it returns Nothing otherwise.
        Dim eth As ConfigConnEthernet = RealTimeWindowServices.CreateEthernetConnection()
        Assert.NotNull(eth)
        ' The dialog is disposed once read: under Mono one left to the finalizer ends the client.
        Assert.True(ethForm.IsDisposed)
        Assert.Equal(ConnectionType.DconEthernet, eth.ConnectionType)
        Assert.Equal(IPAddress.Loopback, eth.IPAddress)
        Assert.Equal(5020, CInt(eth.Port))
        ' Assert.Same proves the service hands back the very instance it registered, not an equal
        ' copy.
        Assert.Same(eth, ConnectionServices.GetConnection(ConnectionType.DconEthernet, eth.ConnectionID))

        ' Serial: a port the machine offers (or one added as a user would see it).
        WhenShown("FormSetupConnSerial", Sub(f)
                                             ' On a machine with no serial ports the list is
                                             ' empty, so one item is added. Either way the last
                                             ' item is selected.
                                             Dim cmb = Ctl(Of ComboBox)(f, "cmbComPort")
                                             If cmb.Items.Count = 0 Then cmb.Items.Add(New DortaTra.WinForms.ComboBoxItem("COM7", 7))
                                             cmb.SelectedIndex = cmb.Items.Count - 1
                                             Ctl(Of Button)(f, "btnOK").PerformClick()
                                         End Sub)
        Dim ser As ConfigConnSerial = RealTimeWindowServices.CreateSerialConnection()
        Assert.NotNull(ser)
        Assert.Equal(ConnectionType.ModbusSerial, ser.ConnectionType)
        ' The lookup by COM port must reach the instance just created.
        Assert.Same(ser, ConnectionServices.SerialConnections.GetByComPort(ser.ComPort))

        ' A cancelled dialog stores nothing.
        Dim before As Integer = ConnectionServices.SerialConnections.Count
        WhenShown("FormSetupConnSerial", Sub(f) Ctl(Of Button)(f, "btnCancel").PerformClick())
        Assert.Null(RealTimeWindowServices.CreateSerialConnection())
        Assert.Equal(before, ConnectionServices.SerialConnections.Count)

        ' The free trial allows 0 real-time instruments: the contact dialog is never reached.
        Dim warned As Boolean = False
        ' Closing the message box lets the blocked call return. The flag proves the licence
        ' warning was what appeared.
        WhenShown("MessageBoxForm", Sub(f)
                                        warned = True
                                        f.Close()
                                    End Sub)
        Assert.Null(RealTimeWindowServices.CreateInstrumentContact(eth))
        Assert.True(warned)

        ' Behind the gate, the contact dialog's choices are what gets stored.
        Dim cfgDriver As ConfigDriver = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(DriverTypeID.RtLorledorApc)
        cfgDriver.DriverID = DriverServices.NewDriverID
        Dim contact As New ConfigInstrumentContact With {
            .ContactID = InstrumentContactServices.NewInstrumentContactID, .ConnectionID = eth.ConnectionID,
            .ConnectionType = eth.ConnectionType, .DriverID = cfgDriver.DriverID, .LocationID = 3}
        WhenShown("FormSetupInstrumentContact", Sub(f)
                                                    Ctl(Of ComboBox)(f, "cmbAddress").SelectedItem = 2
                                                    Ctl(Of Button)(f, "btnOK").PerformClick()
                                                End Sub)
        Dim frm As New FormSetupInstrumentContact With {.ConfigInstrumentContact = contact, .ConfigDriver = cfgDriver}
        Assert.Equal(DialogResult.OK, frm.ShowDialog())
        ' A DCON connection offers only the ICP DAS drivers, so the APC default became a 7017.
        Assert.Equal(DriverTypeID.RtIcpDas7017, cfgDriver.DriverType.ID)
        Assert.Equal(2, contact.InstrumentAddress)
        ' Each Add returns True when the item is accepted. RealTimeServices.Update then writes the
        ' real-time configuration, which the query below checks in port_ethernet.
        Assert.True(DriverServices.Drivers.Add(cfgDriver))
        Assert.True(InstrumentContactServices.InstrumentContacts.Add(contact))
        Assert.True(Global.Instrumentation.RealTimeServices.Update())
        ' Exactly one row is expected, so no other code sharing this database may store this
        ' address with this port.
        Using r As IDataReader = DatabaseServices.DB.Main.SqlSelect("SELECT COUNT(*) FROM port_ethernet WHERE ip_address = '127.0.0.1' AND port = 5020")
            Assert.True(r.Read())
            Assert.Equal(1, Convert.ToInt32(r.GetValue(0)))
        End Using

        ' A default ApexZ contact takes the lowest location no contact is at.
        Dim used = InstrumentContactServices.InstrumentContacts.Cast(Of ConfigInstrumentContact)().Select(Function(c) c.LocationID).ToList()
        ' The expected value is the first of 1 to 999 not held by any contact. For example, if
        ' only location 3 is used, the answer is 1. First throws if all 999 are taken.
        Assert.Equal(Enumerable.Range(1, 999).First(Function(n) Not used.Contains(n)), RealTimeWindowServices.CreateDefaultApexZContact(eth).LocationID)
    End Sub

    <Fact>
    Public Sub EveryDriverTypeTheContactDialogOffersOpensItsOptionsForm()
        Dim offered As New List(Of DriverTypeID)
        For Each type As ConnectionType In {ConnectionType.ModbusEthernet, ConnectionType.DconEthernet, ConnectionType.Websocket}
            ' The enum converts to an integer, so each connection type gets its own ContactID of
            ' 9000 plus its value.
            Dim contact As New ConfigInstrumentContact With {.ContactID = 9000 + type, .ConnectionType = type, .LocationID = 1}
            WhenShown("FormSetupInstrumentContact", Sub(f)
                                                        ' The type list holds DriverType objects, and their
                                                        ' IDs are collected before Cancel closes the dialog.
                                                        ' ShowDialog's result is ignored.
                                                        For Each t As DriverType In Ctl(Of ComboBox)(f, "cmbType").Items
                                                            offered.Add(t.ID)
                                                        Next
                                                        Ctl(Of Button)(f, "btnCancel").PerformClick()
                                                    End Sub)
            Dim frm As New FormSetupInstrumentContact With {.ConfigInstrumentContact = contact, .ConfigDriver = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(DriverTypeID.RtLorledorApc)}
            frm.ShowDialog()
        Next
        ' Duplicates are kept, so 11 is the total over the three connection types, including any
        ' type offered for more than one of them.
        Assert.Equal(11, offered.Count)
        For Each id As DriverTypeID In offered
            Dim form As IFormSetupDriver = DriverFormFactory.MakeSetupForm(id)
            Assert.True(form IsNot Nothing, id.ToString())
            ' "Rt" and "Lorledor" are removed from the enum name, and "Lorledor" from the form's
            ' type name, before the suffix is compared. For example, RtIcpDas7017 must match a
            ' form whose name ends in IcpDas7017. Replace removes every "Rt" in the name, not only
            ' the prefix.
            Assert.EndsWith(id.ToString().Replace("Rt", "").Replace("Lorledor", ""), form.Form.GetType().Name.Replace("Lorledor", ""))
            form.Form.Dispose()
        Next
        ' A detection-only driver type has no setup form, so the factory returns Nothing.
        Assert.Null(DriverFormFactory.MakeSetupForm(DriverTypeID.DetectLorledorStar))
    End Sub

    <Fact>
    Public Sub ManifoldSetupOkSavesEachRowUnderItsOwnPositionWhenAnEarlierLocationIsMissing()
        For Each id As DriverTypeID In {DriverTypeID.RtLorledorManifoldController, DriverTypeID.RtLorledorAmcManifoldController}
            Dim cfg As ConfigDriver = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(id)
            ' Location 5000 does not exist, so position 02 gets no row.
            cfg.Parameters.Param("position_02_location") = "5000"
            ' The config is assigned before the form is shown, so the form loads its rows from it.
            Dim form As IFormSetupDriver = DriverFormFactory.MakeSetupForm(id)
            form.Config = cfg
            ' The form's runtime type name is used, so one handler works for both manifold form
            ' types.
            WhenShown(form.Form.GetType().Name, Sub(f) Ctl(Of Button)(f, "btnOK").PerformClick())
            ' The form is disposed as soon as its modal run ends.
            Using form.Form
                Assert.Equal(DialogResult.OK, form.Form.ShowDialog())
            End Using
            ' Position 02 keeps the value it had even though no row showed it. Position 03's row
            ' still writes to position 03 instead of moving up into the gap.
            Assert.Equal("5000", cfg.Parameters.Param("position_02_location"))
            Assert.Equal("3", cfg.Parameters.Param("position_03_location"))
        Next
    End Sub

    ''' <summary>
    ''' Writes exactly length bytes: shorter text is padded with spaces and longer text is cut. For
    ''' example, "CFM" at length 4 becomes "CFM ", and "Solair 3100" at 16 gains five spaces.
    ''' </summary>
    Private Shared Sub Ascii(b As List(Of Byte), text As String, length As Integer)
        b.AddRange(Encoding.ASCII.GetBytes(text.PadRight(length).Substring(0, length)))
    End Sub

    ''' <summary>
    ''' Appends the byte sum, modulo 256, of everything from start onward. The And &amp;HFF is
    ''' needed because CByte throws on values above 255. For example, the bytes 200 and 100 give 44.
    ''' </summary>
    Private Shared Sub Checksum(b As List(Of Byte), start As Integer)
        Dim sum As Byte = 0
        For i As Integer = start To b.Count - 1
            sum = CByte((CInt(sum) + b(i)) And &HFF)
        Next
        b.Add(sum)
    End Sub

    <Fact>
    Public Sub ImportWizardStoresTheRecordsOfAnLsdFile()
        ' Version 10 header: model, serial, flow, units, 8 particle and 4 analog channels.
        Dim b As New List(Of Byte) From {10}
        ' The header holds 1 version byte, a 16-byte model, a 4-byte serial, a 4-byte flow, 4-byte
        ' units and sixteen 4-byte labels, then the checksum: 94 bytes in all.
        Ascii(b, "Solair 3100", 16)
        b.AddRange(BitConverter.GetBytes(2410001))
        b.AddRange(BitConverter.GetBytes(1.0F))
        Ascii(b, "CFM", 4)
        For Each s As String In {"0.3", "0.5", "", "", "", "", "", "", "TEMP", "", "", "", "C", "", "", ""}
            Ascii(b, s, 4)
        Next
        Checksum(b, 0)
        Dim t0 As New DateTime(2021, 3, 4, 8, 0, 0)
        ' Each record is 70 bytes: 4 time, 1, 2, 8 name, 4, 1, 1, eight 4-byte counts, four 4-byte
        ' floats, and 1 checksum. The first count is 100 plus i, so the largest is 102.
        For i As Integer = 0 To 2
            Dim start As Integer = b.Count
            ' The seconds are measured from the Unix epoch without any time-zone conversion and
            ' truncated to a 32-bit integer.
            b.AddRange(BitConverter.GetBytes(CInt((t0.AddMinutes(i) - New DateTime(1970, 1, 1)).TotalSeconds)))
            b.Add(&H30)
            b.AddRange(BitConverter.GetBytes(0S))
            ' A short name the database already holds, so the records can be matched to a known
            ' location.
            Ascii(b, LocationServices.Items(1).NameShort, 8)
            b.AddRange(BitConverter.GetBytes(60))
            b.Add(3)
            b.Add(1)
            For Each c As Integer In {100 + i, 50, 0, 0, 0, 0, 0, 0}
                b.AddRange(BitConverter.GetBytes(c))
            Next
            For Each v As Single In {20.5F, 0F, 0F, 0F}
                b.AddRange(BitConverter.GetBytes(v))
            Next
            Checksum(b, start)
        Next
        ' The file goes into the fixture folder, so Dispose deletes it with the rest.
        Dim file As String = Path.Combine(m_db.Folder, "small.lsd")
        System.IO.File.WriteAllBytes(file, b.ToArray())

        Using wiz As New FormDataImportWizard
            ' Shown modelessly, so the test drives the wizard directly and each Next call returns
            ' at once.
            wiz.Show()
            Ctl(Of TextBox)(wiz, "txtDataFile").Text = file
            Dim main = Ctl(Of Bribelio.WinForms.Wizard)(wiz, "wizMain")
            main.Next()   ' welcome -> file
            main.Next()   ' file -> identify
            Assert.Equal("3", Ctl(Of Label)(wiz, "lblIdentifyDataRecords").Text)
            main.Next()
            Dim finished = Ctl(Of Label)(wiz, "lblImportFinished")
            ' The import completes in the background. The loop pumps messages every 10 ms for up
            ' to 20 seconds, and the assertion after it fails if time ran out.
            Dim until As DateTime = DateTime.Now.AddSeconds(20)
            While Not finished.Visible AndAlso DateTime.Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
            Assert.True(finished.Visible)
        End Using
        Using r As IDataReader = DatabaseServices.DB.Main.SqlSelect("SELECT COUNT(*), MAX(dp.val) FROM data_point dp JOIN data_set ds ON ds.id = dp.data_set_id WHERE ds.data_type = '0.3' AND ds.sensor_id = 2410001")
            Assert.True(r.Read())
            Assert.Equal(3, Convert.ToInt32(r.GetValue(0)))
            ' Three points for serial 2410001's "0.3" channel, the largest being 102 from the
            ' third record.
            Assert.Equal(102.0, Convert.ToDouble(r.GetValue(1)))
        End Using
    End Sub

    ''' <summary>
    ''' Runs act with the working folder holding COM7, one end of a socat pty pair whose other end
    ''' the stand-in answers in Modbus ASCII (Mono opens the port name COM7 as ./COM7).
    ''' </summary>
    Private Sub OverSerial(device As StarDevice, act As Action)
        ' Each call gets its own subfolder, so the COM7 and device links of separate runs never
        ' clash.
        Dim folder As String = Path.Combine(m_db.Folder, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' socat joins two raw pseudo-terminals without echo and links them as COM7 and device.
        ' Bytes written to one come out of the other.
        Dim socat As System.Diagnostics.Process = System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("socat", "pty,raw,echo=0,link=" & folder & "/COM7 pty,raw,echo=0,link=" & folder & "/device") With {.UseShellExecute = False})
        Dim cwd As String = Environment.CurrentDirectory
        Dim server As ModbusAsciiServer = Nothing
        Try
            ' Waits up to 50 × 100 ms for socat to create its link, then continues whether or not
            ' it appeared.
            For i As Integer = 0 To 49
                If File.Exists(folder & "/device") Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Dim tcp As New ModbusTcpServer(device, 0)
            ' The ASCII server reads frames from the device end and passes each request to the TCP
            ' server's Process, which answers from the device.
            server = New ModbusAsciiServer(device, folder & "/device", AddressOf tcp.Process)
            server.Start()
            ' The working directory belongs to the whole process, so it is changed only around act
            ' and restored first in Finally.
            Environment.CurrentDirectory = folder
            act()
        Finally
            Environment.CurrentDirectory = cwd
            If server IsNot Nothing Then server.Stop()
            ' socat is killed and waited for, so its links are gone before the fixture deletes the
            ' folder.
            socat.Kill()
            socat.WaitForExit()
        End Try
    End Sub

    ''' <summary>
    ''' Polls for up to 60 seconds, pumping window messages and running queued TaskManager tasks on
    ''' this thread. It returns a final check, so a condition that becomes true at the deadline
    ''' still counts.
    ''' </summary>
    Private Shared Function WaitFor(done As Func(Of Boolean)) As Boolean
        Dim until As DateTime = DateTime.Now.AddSeconds(60)
        While Not done() AndAlso DateTime.Now < until
            Application.DoEvents()
            TaskManager.ProcessAllTasks()
            Threading.Thread.Sleep(10)
        End While
        Return done()
    End Function

    ''' <summary>
    ''' Shows a serial wizard modally and steps it as a user would: port COM7, detection, the pages
    ''' between (choose), the run until its finished panel shows, then Finish. Message boxes are
    ''' answered Yes and their texts kept in asked; a step that never comes cancels the wizard.
    ''' </summary>
    Private Shared Function RunSerialWizard(wiz As Form, finishedPanel As String, asked As List(Of String), Optional choose As Action(Of Form) = Nothing) As DialogResult
        ' The whole script runs inside the Idle handler within ShowDialog's loop. WaitFor pumps
        ' messages nested in it, which keeps the wizard responsive.
        WhenShown(wiz.GetType().Name, Sub(f)
                                          Dim main = Ctl(Of Bribelio.WinForms.Wizard)(f, "wizMain")
                                          Dim port = Ctl(Of ComboBox)(f, "cmbConnSetupSerialPort")
                                          ' Selects the port item whose value is 7, the one the
                                          ' socat link is named after.
                                          port.SelectedIndex = DortaTra.WinForms.ComboBoxItem.FindItem(7, port)
                                          main.Next()   ' welcome -> setup
                                          main.Next()   ' setup -> connecting, where detection runs
                                          ' The Next button becomes enabled only once detection
                                          ' has finished, so that is the signal to move on.
                                          If WaitFor(Function() main.NextButtonEnabled) Then
                                              main.Next()
                                              If choose IsNot Nothing Then
                                                  choose(f)
                                                  main.Next()
                                              End If
                                              If WaitFor(Function() Ctl(Of Control)(f, finishedPanel).Visible) Then
                                                  main.Next()   ' Finish
                                                  Return
                                              End If
                                          End If
                                          ' Reached only when a wait timed out. Setting
                                          ' DialogResult closes the modal wizard, and ShowDialog
                                          ' returns Cancel.
                                          f.DialogResult = DialogResult.Cancel
                                      End Sub)
        ' WhenShown removes its handler at the first match, so only the first message box is
        ' answered and recorded. The returned action removes the handler if no box ever appeared.
        Dim unanswer As Action = WhenShown("MessageBoxForm", Sub(m)
                                                                 asked.Add(m.Text)
                                                                 m.DialogResult = DialogResult.Yes
                                                             End Sub)
        Try
            ' ShowDialog does not dispose the form, so Finally both withdraws the handler and
            ' disposes the wizard.
            Return wiz.ShowDialog()
        Finally
            unanswer()
            wiz.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub DownloadWizardStoresTheCounterRecordsReadOverSerialModbusAscii()
        Dim device As New StarDevice With {.SerialNumber = 2410004}
        device.Begin(False, 3)
        ' The counter's location 1 is named LOC002, a location the database knows.
        device.WriteHolding(40200, &H4C4F)
        device.WriteHolding(40201, &H4330)
        device.WriteHolding(40202, &H3032)
        Dim asked As New List(Of String)
        Dim result As DialogResult
        Try
            ' result is set through the closure inside OverSerial, while the serial link and
            ' server exist.
            OverSerial(device, Sub() result = RunSerialWizard(New FormDataDownloadWizard, "pnlDownloadFinished", asked))
        Finally
            device.End()
        End Try
        Assert.Equal(DialogResult.OK, result)
        Assert.Empty(asked)
        Using r As IDataReader = DatabaseServices.DB.Main.SqlSelect("SELECT COUNT(*), MIN(ds.location_id), MAX(ds.location_id) FROM data_point dp JOIN data_set ds ON ds.id = dp.data_set_id WHERE ds.data_type = '0.3' AND ds.sensor_id = 2410004")
            Assert.True(r.Read())
            ' Arrays compare element by element: three points, each stored at location 2.
            Assert.Equal({3, 2, 2}, {Convert.ToInt32(r.GetValue(0)), Convert.ToInt32(r.GetValue(1)), Convert.ToInt32(r.GetValue(2))})
        End Using
        ' The clear box is ticked by default, so the counter's buffer is emptied.
        Assert.Equal(0, device.RecordCount)
    End Sub

    <Fact>
    Public Sub LocationUploadWizardWritesTheChosenNamesIntoTheCounterAndFinishesWithoutAsking()
        Dim device As New StarDevice With {.SerialNumber = 2410002}
        device.Begin(False, 0)
        Dim asked As New List(Of String)
        Dim result As DialogResult
        Dim chooser As Form = Nothing
        Try
            ' On the select page, Add offers the database's locations: LOC001 and LOC003 are ticked.
            OverSerial(device, Sub() result = RunSerialWizard(New FormLocationUploadWizard, "pnlUploadFinished", asked,
                Sub(f)
                    ' Registered inside choose before Add is pressed, because Add opens the
                    ' location chooser modally. Each item's Tag holds a location ID.
                    WhenShown("FormSelectLocations", Sub(s)
                                                         chooser = s
                                                         For Each i As ListViewItem In Ctl(Of ListView)(s, "lstLocations").Items
                                                             i.Checked = (CInt(i.Tag) = 1 OrElse CInt(i.Tag) = 3)
                                                         Next
                                                         Ctl(Of Button)(s, "btnOK").PerformClick()
                                                     End Sub)
                    Ctl(Of Button)(f, "btnLocationAdd").PerformClick()
                End Sub))
        Finally
            ' The chooser captured by the handler is disposed here once the wizard has ended.
            If chooser IsNot Nothing Then chooser.Dispose()
            device.End()
        End Try
        ' Finish on a finished upload (its driver still Stopping) closes without asking to cancel.
        Assert.Equal(DialogResult.OK, result)
        Assert.Empty(asked)
        ' Trim drops any padding the counter returns with a name. Counter slots 1 and 2 hold the
        ' two ticked locations in order.
        Assert.Equal("LOC001", device.LocationName(1).Trim())
        Assert.Equal("LOC003", device.LocationName(2).Trim())
        ' The upload also registers the counter in the instrument list under its serial number.
        Assert.NotNull(InstrumentServices.Items.Item(device.SerialNumber))
    End Sub

    <Fact>
    Public Sub SelectLocationKeepsAnIdInRangeAndReturnsTheRowChosen()
        Using frm As New FormSelectLocation(True, False)
            ' An ID outside the accepted range falls back to 1, not to the nearest bound: both 0
            ' and 1000 read back as 1.
            frm.LocationID = 5
            Assert.Equal(5, frm.LocationID)
            frm.LocationID = 0
            Assert.Equal(1, frm.LocationID)
            frm.LocationID = 1000
            Assert.Equal(1, frm.LocationID)
            WhenShown("FormSelectLocation", Sub(f)
                                                Dim lst = Ctl(Of ListView)(f, "lstLocations")
                                                ' The selection is cleared first so that row 7,
                                                ' found by its Tag, is the only one selected when OK
                                                ' is pressed.
                                                lst.SelectedItems.Clear()
                                                Dim row = lst.Items.Cast(Of ListViewItem)().First(Function(i) CInt(i.Tag) = 7)
                                                row.Selected = True
                                                Ctl(Of Button)(f, "btnOK").PerformClick()
                                            End Sub)
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
            Assert.Equal(7, frm.LocationID)
        End Using
    End Sub

    <Fact>
    Public Sub ImportWizardStopsWhenTheUserAnswersYesToCancelTheImport()
        ' A version 10 file (94-byte header, 70-byte records) too long to import before Close.
        Dim b As New List(Of Byte) From {10}
        Ascii(b, "Solair 3100", 16)
        b.AddRange(BitConverter.GetBytes(2410077))
        b.AddRange(BitConverter.GetBytes(1.0F))
        Ascii(b, "CFM", 4)
        ' One 64-byte field fills the same space as the sixteen 4-byte labels: "0.3 " followed by
        ' 60 blanks.
        Ascii(b, "0.3", 64)
        Checksum(b, 0)
        ' 3,000 records of 70 bytes each (4 + 3 + 8 + 4 + 2 + 48 + 1) plus the 94-byte header make
        ' a 210,094-byte file.
        For i As Integer = 0 To 2999
            Dim start As Integer = b.Count
            b.AddRange(BitConverter.GetBytes(1600000000 + 60 * i))
            b.AddRange({0, 0, 0})
            Ascii(b, LocationServices.Items(1).NameShort, 8)
            b.AddRange(BitConverter.GetBytes(60))
            b.AddRange({1, 0})
            b.AddRange(New Byte(47) {})
            Checksum(b, start)
        Next
        Dim file As String = Path.Combine(m_db.Folder, "cancel.lsd")
        System.IO.File.WriteAllBytes(file, b.ToArray())

        Using wiz As New FormDataImportWizard
            wiz.Show()
            Ctl(Of TextBox)(wiz, "txtDataFile").Text = file
            Dim main = Ctl(Of Bribelio.WinForms.Wizard)(wiz, "wizMain")
            main.Next()
            main.Next()
            ' From here the import runs in the background while the test goes on.
            main.Next()   ' the import starts
            Dim asked As Boolean = False
            ' Registered before Close, because the question appears modally while the wizard is
            ' closing. The handler answers it inside that box's own loop.
            Dim unanswer As Action = WhenShown("MessageBoxForm", Sub(m)
                                                                     asked = True
                                                                     m.DialogResult = DialogResult.Yes
                                                                 End Sub)
            wiz.Close()
            ' Withdraws the handler in case no question was shown, so it cannot answer some later
            ' message box.
            unanswer()
            ' "Do you want to cancel the data import?" answered Yes closes the wizard.
            Assert.True(asked)
            Assert.False(wiz.Visible)
        End Using
    End Sub
End Class
