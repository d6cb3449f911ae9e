Imports DortaTra.Client.DataCollection.RealTime
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.WinForms

''' <summary>
''' Each test registers a callback by form name with WhenShown, then opens the dialog modally; the
''' callback drives the dialog and must close it, and the assertions run after ShowDialog returns.
''' </summary>
Public Class ContactSetupTests
    Implements IClassFixture(Of CollectionDatabase)

    Public Sub New(db As CollectionDatabase)
    End Sub

    <Fact>
    Public Sub MiniMultiplexerChannelDialogStacksItsPanelsAboveTheButtons()
        ' Collects the Top of the four panels in order, then the gap between the bottom of
        ' pnlButtons and the bottom of the client area, for five entries in all.
        Dim tops As New List(Of Integer)
        WhenShown("FormSetupDriverLorledorMiniMultiplexerChannel",
                  Sub(f)
                      Dim cmb = Ctl(Of ComboBox)(f, "cmbDevice")
                      ' The layout is measured with the item whose Data is "-Custom-" selected;
                      ' First throws if the combo has no such item, which fails the test.
                      cmb.SelectedItem = cmb.Items.Cast(Of ComboBoxItem)().First(Function(i) "-Custom-".Equals(i.Data))
                      For Each sName As String In {"pnlDevice", "pnlDeviceInfo", "pnlLocation", "pnlButtons"}
                          tops.Add(Ctl(Of Panel)(f, sName).Top)
                      Next
                      ' The fifth entry is 0 only when the buttons panel ends exactly at the
                      ' bottom of the client area.
                      tops.Add(f.ClientSize.Height - Ctl(Of Panel)(f, "pnlButtons").Bottom)
                      ' Cancel closes the dialog so ShowDialog returns; without a close the modal
                      ' loop would never end.
                      Ctl(Of Button)(f, "btnCancel").PerformClick()
                  End Sub)
        ' The dialog opens on channel 1 with a fresh mini multiplexer driver config.
        Using frm As New FormSetupDriverLorledorMiniMultiplexerChannel With {.Config = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(DriverTypeID.RtLorledorMiniMultiplexer), .Channel = 1}
            frm.ShowDialog()
        End Using
        ' Device, device info and location panels from the top, the buttons below them, and the
        ' form ends at the buttons.
        Assert.Equal(5, tops.Count)
        ' The four panel tops must strictly increase; the failure message lists all five values.
        Assert.True(tops(0) < tops(1) AndAlso tops(1) < tops(2) AndAlso tops(2) < tops(3), String.Join(",", tops))
        Assert.Equal(0, tops(4))
    End Sub

    <Fact>
    Public Sub SamplerAboveLocation255IsRefusedBeforeTheCallersConfigsChange()
        ' The contact starts enabled at address 5 with location 300, above 255, so any change the
        ' dialog applied to address, enable or type would show in the checks below.
        Dim contact As New ConfigInstrumentContact With {.ContactID = 9100, .Enabled = True, .LocationID = 300, .InstrumentAddress = 5,
            .ConnectionType = DortaTra.DataStructures.Instrumentation.IO.ConnectionType.ModbusEthernet}
        Dim cfgDriver = Global.Instrumentation.Drivers.DriverFactory.MakeConfig(DriverTypeID.RtLorledorApc)
        Dim refused As Boolean = False
        ' The callback switches to the sampler type, address 7 and disabled, then presses OK,
        ' which should raise a refusal box.
        WhenShown("FormSetupInstrumentContact", Sub(f)
                                                    Ctl(Of ComboBox)(f, "cmbType").SelectedItem = New DriverType(DriverTypeID.RtLorledorActiveCountSampler)
                                                    Ctl(Of ComboBox)(f, "cmbAddress").SelectedItem = 7
                                                    Ctl(Of CheckBox)(f, "chkEnable").Checked = False
                                                    ' The message box handler is registered before OK is
                                                    ' pressed so it is in place when OK shows the box;
                                                    ' the returned Action is called once OK returns.
                                                    Dim unbox As Action = WhenShown("MessageBoxForm", Sub(m)
                                                                                                          refused = True
                                                                                                          m.Close()
                                                                                                      End Sub)
                                                    Ctl(Of Button)(f, "btnOK").PerformClick()
                                                    unbox()
                                                    ' After the refusal the dialog stays open, so Cancel
                                                    ' is what closes it and makes ShowDialog return
                                                    ' Cancel.
                                                    Ctl(Of Button)(f, "btnCancel").PerformClick()
                                                End Sub)
        Using frm As New FormSetupInstrumentContact With {.ConfigInstrumentContact = contact, .ConfigDriver = cfgDriver}
            Assert.Equal(DialogResult.Cancel, frm.ShowDialog())
        End Using
        ' Cancelled after the refusal: the caller's contact and driver are as they were.
        Assert.True(refused)
        ' Address 5, enabled and the APC driver type are the values set before the dialog, not
        ' those entered in it.
        Assert.True(contact.Enabled)
        Assert.Equal(5, contact.InstrumentAddress)
        Assert.Equal(DriverTypeID.RtLorledorApc, cfgDriver.DriverType.ID)
    End Sub

    <Fact>
    Public Sub RealTimePanelShowsEitherEnableOrDisableForTheSelectedConnection()
        ' For an enabled connection the panel collapses the enable link to height 0 and leaves the
        ' disable link visible.
        Using panel As New FormPanelRealTime()
            panel.SelectedConnection = New DortaTra.Database.Instrumentation.IO.ConfigConnEthernetModbus With {.Enabled = True}
            Assert.Equal(0, Ctl(Of Control)(panel, "lnkEnableConn").Height)
            Assert.NotEqual(0, Ctl(Of Control)(panel, "lnkDisableConn").Height)
        End Using
    End Sub
End Class
