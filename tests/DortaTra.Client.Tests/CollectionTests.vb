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
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "client-collection-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        GetType(Deployment.DeploymentServices).GetField("s_appVersion", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, New Version(8, 5, 0))
        Directory.CreateDirectory(Folder)
        Dim main As String = Path.Combine(Folder, "main.db3")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "empty_main.db3"), main)
        DortaTra.Database.Licensing.LicenseMonitor.Validate()
        DatabaseServices.ResetLocationTableRows(main)
        If Not DatabaseServices.OpenMain(main) Then Throw New InvalidOperationException("OpenMain failed on " & main)
        DortaTra.Database.Properties.PropertyManager.Init()
        UserServices.Init()
        InstrumentServices.Init()
        LocationServices.Init()
        DataSetServices.Init()
        DataSetListServices.Init()
        StatusServices.Init()
        DortaTra.Database.Alarming.AlarmServices.Init()
        Global.Instrumentation.RealTimeServices.Init()
        UserServices.CurrentUserID = UserServices.GodUserID
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DatabaseServices.CloseMain()
        System.Data.SQLite.SQLiteConnection.ClearAllPools()
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

Public Class CollectionTests
    Implements IClassFixture(Of CollectionDatabase)

    Private ReadOnly m_db As CollectionDatabase

    Public Sub New(db As CollectionDatabase)
        m_db = db
    End Sub

    ''' <summary>Runs act on the first shown form of the type named once the dialog loop idles.</summary>
    Private Shared Sub WhenShown(typeName As String, act As Action(Of Form))
        Dim h As EventHandler = Nothing
        h = Sub(s, e)
                Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.GetType().Name = typeName)
                If f Is Nothing Then Return
                RemoveHandler Application.Idle, h
                act(f)
            End Sub
        AddHandler Application.Idle, h
    End Sub

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return DirectCast(f.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub ConnectionsAreCreatedThroughTheirDialogsAndContactsStopAtTheLicenceGate()
        ' Ethernet: the dialog's address, port and protocol are stored under a new ID.
        WhenShown("FormSetupConnEthernet", Sub(f)
                                               ' Choosing DCON puts its default port in, so the port comes after.
                                               Ctl(Of ComboBox)(f, "cmbProtocol").SelectedIndex = 1
                                               Ctl(Of Control)(f, "txtIPAddress").Text = "127.0.0.1"
                                               Ctl(Of NumericUpDown)(f, "udPort").Value = 5020
                                               Ctl(Of Button)(f, "btnOK").PerformClick()
                                           End Sub)
        Dim eth As ConfigConnEthernet = RealTimeWindowServices.CreateEthernetConnection()
        Assert.NotNull(eth)
        Assert.Equal(ConnectionType.DconEthernet, eth.ConnectionType)
        Assert.Equal(IPAddress.Loopback, eth.IPAddress)
        Assert.Equal(5020, CInt(eth.Port))
        Assert.Same(eth, ConnectionServices.GetConnection(ConnectionType.DconEthernet, eth.ConnectionID))

        ' Serial: a port the machine offers (or one added as a user would see it).
        WhenShown("FormSetupConnSerial", Sub(f)
                                             Dim cmb = Ctl(Of ComboBox)(f, "cmbComPort")
                                             If cmb.Items.Count = 0 Then cmb.Items.Add(New DortaTra.WinForms.ComboBoxItem("COM7", 7))
                                             cmb.SelectedIndex = cmb.Items.Count - 1
                                             Ctl(Of Button)(f, "btnOK").PerformClick()
                                         End Sub)
        Dim ser As ConfigConnSerial = RealTimeWindowServices.CreateSerialConnection()
        Assert.NotNull(ser)
        Assert.Equal(ConnectionType.ModbusSerial, ser.ConnectionType)
        Assert.Same(ser, ConnectionServices.SerialConnections.GetByComPort(ser.ComPort))

        ' A cancelled dialog stores nothing.
        Dim before As Integer = ConnectionServices.SerialConnections.Count
        WhenShown("FormSetupConnSerial", Sub(f) Ctl(Of Button)(f, "btnCancel").PerformClick())
        Assert.Null(RealTimeWindowServices.CreateSerialConnection())
        Assert.Equal(before, ConnectionServices.SerialConnections.Count)

        ' The free trial allows 0 real-time instruments: the contact dialog is never reached.
        Dim warned As Boolean = False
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
        Assert.True(DriverServices.Drivers.Add(cfgDriver))
        Assert.True(InstrumentContactServices.InstrumentContacts.Add(contact))
        Assert.True(Global.Instrumentation.RealTimeServices.Update())
        Using r As IDataReader = DatabaseServices.DB.Main.SqlSelect("SELECT COUNT(*) FROM port_ethernet WHERE ip_address = '127.0.0.1' AND port = 5020")
            Assert.True(r.Read())
            Assert.Equal(1, Convert.ToInt32(r.GetValue(0)))
        End Using
    End Sub

    <Fact>
    Public Sub EveryDriverTypeTheContactDialogOffersOpensItsOptionsForm()
        Dim offered As New List(Of DriverTypeID)
        For Each type As ConnectionType In {ConnectionType.ModbusEthernet, ConnectionType.DconEthernet, ConnectionType.Websocket}
            Dim contact As New ConfigInstrumentContact With {.ContactID = 9000 + type, .ConnectionType = type, .LocationID = 1}
            WhenShown("FormSetupInstrumentContact", Sub(f)
                                                        For Each t As DriverType In Ctl(Of ComboBox)(f, "cmbType").Items
                                                            offered.Add(t.ID)
                                                        Next
                                                        Ctl(Of Button)(f, "btnCancel").PerformClick()
                                                    End Sub)
            Dim frm As New FormSetupInstrumentContact With {.ConfigInstrumentContact = contact, .ConfigDriver = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(DriverTypeID.RtLorledorApc)}
            frm.ShowDialog()
        Next
        Assert.Equal(11, offered.Count)
        For Each id As DriverTypeID In offered
            Dim form As IFormSetupDriver = DriverFormFactory.MakeSetupForm(id)
            Assert.True(form IsNot Nothing, id.ToString())
            Assert.EndsWith(id.ToString().Replace("Rt", "").Replace("Lorledor", ""), form.Form.GetType().Name.Replace("Lorledor", ""))
            form.Form.Dispose()
        Next
        Assert.Null(DriverFormFactory.MakeSetupForm(DriverTypeID.DetectLorledorStar))
    End Sub

    Private Shared Sub Ascii(b As List(Of Byte), text As String, length As Integer)
        b.AddRange(Encoding.ASCII.GetBytes(text.PadRight(length).Substring(0, length)))
    End Sub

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
        Ascii(b, "Solair 3100", 16)
        b.AddRange(BitConverter.GetBytes(2410001))
        b.AddRange(BitConverter.GetBytes(1.0F))
        Ascii(b, "CFM", 4)
        For Each s As String In {"0.3", "0.5", "", "", "", "", "", "", "TEMP", "", "", "", "C", "", "", ""}
            Ascii(b, s, 4)
        Next
        Checksum(b, 0)
        Dim t0 As New DateTime(2021, 3, 4, 8, 0, 0)
        For i As Integer = 0 To 2
            Dim start As Integer = b.Count
            b.AddRange(BitConverter.GetBytes(CInt((t0.AddMinutes(i) - New DateTime(1970, 1, 1)).TotalSeconds)))
            b.Add(&H30)
            b.AddRange(BitConverter.GetBytes(0S))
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
        Dim file As String = Path.Combine(m_db.Folder, "small.lsd")
        System.IO.File.WriteAllBytes(file, b.ToArray())

        Using wiz As New FormDataImportWizard
            wiz.Show()
            Ctl(Of TextBox)(wiz, "txtDataFile").Text = file
            Dim main = Ctl(Of Bribelio.WinForms.Wizard)(wiz, "wizMain")
            main.Next()   ' welcome -> file
            main.Next()   ' file -> identify
            Assert.Equal("3", Ctl(Of Label)(wiz, "lblIdentifyDataRecords").Text)
            main.Next()
            Dim finished = Ctl(Of Label)(wiz, "lblImportFinished")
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
            Assert.Equal(102.0, Convert.ToDouble(r.GetValue(1)))
        End Using
    End Sub

    <Fact>
    Public Sub DownloadWizardOpensOnItsWelcomePage()
        ' The wizard shows each page while InitializeComponent adds it, before Load makes the drivers.
        Using wiz As New FormDataDownloadWizard
            wiz.Show()
            Dim main = Ctl(Of Bribelio.WinForms.Wizard)(wiz, "wizMain")
            Assert.Equal(0, main.Pages.IndexOf(main.CurrentPage))
        End Using
    End Sub

    <Fact>
    Public Sub LocationUploadWritesTheNamesIntoTheCounter()
        For Each halved As Boolean In {False, True}
            Dim device As New StarDevice With {.SerialNumber = 2410002 + If(halved, 1, 0), .LocationNamesHalved = halved}
            device.Begin(False, 0)
            Dim server As New ModbusTcpServer(device, 0)
            server.Start()
            Dim conn As New Global.Instrumentation.IO.IoConnEthernetModbus(New ConfigConnEthernetModbus With {.IPAddress = IPAddress.Loopback, .Port = CUShort(server.Port)})
            Try
                ' Set up as the upload wizard sets it up.
                Dim upload As New DriverLocationUploadLorledorStar With {.InstrumentAddress = 1,
                    .DriverConfig = New ConfigDriver With {.DriverID = 2, .DriverType = New DriverType(DriverTypeID.DownloadLorledorStar)}}
                upload.LocationNames = New StringCollection From {"ROOM-A1", "ROOM-B2", "HALL"}
                Dim done As Boolean = False
                AddHandler upload.Finished, Sub(s, e) done = True
                conn.Drivers.Push(upload)
                Assert.True(upload.Start())
                Dim until As DateTime = DateTime.Now.AddSeconds(30)
                While Not done AndAlso DateTime.Now < until
                    conn.Service()
                    TaskManager.ProcessAllTasks()
                    Threading.Thread.Sleep(10)
                End While
                Assert.True(done, upload.DriverState.ToString() & " " & upload.PercentUploaded() & " [" & device.LocationName(1) & "]")
                Assert.Equal(100, upload.PercentUploaded())
                ' Halved counters keep 4 characters a name.
                Assert.Equal(If(halved, "ROOM", "ROOM-A1"), device.LocationName(1).Trim())
                Assert.Equal(If(halved, "ROOM", "ROOM-B2"), device.LocationName(2).Trim())
                Assert.Equal("HALL", device.LocationName(3).Trim())
                Assert.NotNull(InstrumentServices.Items.Item(device.SerialNumber))
            Finally
                conn.Dispose()
                server.Stop()
                device.End()
            End Try
        Next
    End Sub

    <Fact>
    Public Sub SelectLocationKeepsAnIdInRangeAndReturnsTheRowChosen()
        Using frm As New FormSelectLocation(True, False)
            frm.LocationID = 5
            Assert.Equal(5, frm.LocationID)
            frm.LocationID = 0
            Assert.Equal(1, frm.LocationID)
            frm.LocationID = 1000
            Assert.Equal(1, frm.LocationID)
            WhenShown("FormSelectLocation", Sub(f)
                                                Dim lst = Ctl(Of ListView)(f, "lstLocations")
                                                lst.SelectedItems.Clear()
                                                Dim row = lst.Items.Cast(Of ListViewItem)().First(Function(i) CInt(i.Tag) = 7)
                                                row.Selected = True
                                                Ctl(Of Button)(f, "btnOK").PerformClick()
                                            End Sub)
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
            Assert.Equal(7, frm.LocationID)
        End Using
    End Sub
End Class
