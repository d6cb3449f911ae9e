Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports Bribelio.DortaTra.Service.Maps
Imports DortaTra.Client.Alarming
Imports DortaTra.Client.Maps
Imports DortaTra.Client.OpcServer
Imports DortaTra.Client.RealTimeStatus
Imports DortaTra.Database.Alarming
Imports DortaTra.Database.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.Database.Locations
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports UMD.HCIL.Piccolo

''' <summary>
''' A temporary copy of the new main database opened as the client opens it, with one counter
''' (0.5 and 5.0 um counts) in location 1, a thermometer in location 2, and the alarm services up.
''' The free trial leaves alarm evaluation unlicensed, so Feed hands a reading to the data set as
''' a driver does and then runs AlarmServices' own evaluation, the step the licence check skips.
''' </summary>
Public Class AlarmsDatabase
    Inherits ClientDatabase

    ''' <summary>
    ''' The fixed base time for every fed reading; the setup points lie one hour before it.
    ''' </summary>
    Public Shared ReadOnly T0 As New DateTime(2024, 5, 6, 8, 0, 0)
    ''' <summary>
    ''' Maps each data type text ("0.5", "5.0" and "TEMP") to the ID of its data set.
    ''' </summary>
    Public ReadOnly Ids As New Dictionary(Of String, Integer)

    Public Sub New()
        MyBase.New("alarms")
        DortaTra.Database.Statuses.StatusServices.Init()
        ' Setup and the later calls run as the god user.
        UserServices.CurrentUserID = UserServices.GodUserID
        ' Each tuple holds the instrument ID, location ID, data type text and instrument type.
        ' Both count types share instrument 701 in location 1, and the Nothing check adds that
        ' instrument only once.
        For Each d In {Tuple.Create(701, 1, "0.5", "APC"), Tuple.Create(701, 1, "5.0", "APC"), Tuple.Create(702, 2, "TEMP", "TEMP")}
            If InstrumentServices.Items(d.Item1) Is Nothing Then InstrumentServices.Items.Add(New ConfigInstrument(d.Item1, d.Item4, d.Item4 & " 1", T0, 1.0F, UnitTypes.CubicFeetPerMinute))
            ' Writing one point creates the data set and its current-data object, whose config
            ' then supplies the ID.
            Dim w As New DataSetWriter With {.InstrumentID = d.Item1, .LocationID = d.Item2, .InstrumentChannel = 1,
                .DataType = New DataType(d.Item3), .Units = If(d.Item3 = "TEMP", UnitTypes.Celsius, UnitTypes.Count)}
            w.WriteDataPoint(New DataPoint(1, T0.AddHours(-1), New Status(StatusBits.None)))
            Ids(d.Item3) = w.GetOrCreateCurrentDataObject().Config.DataSetID
        Next
        ' AlarmServices starts last, after all three data sets exist.
        AlarmServices.Init()
    End Sub

    ''' <summary>
    ''' Feed marks the data set as continuously sampling before storing the point. The status
    ''' filters and the OPC path in the tests below rely on that state.
    ''' </summary>
    Public Sub Feed(iDataSetID As Integer, dValue As Double, dt As DateTime)
        Dim data As CurrentData = DataSetServices.CurrentData(iDataSetID)
        data.UpdateStatus(DataCollectionTypes.Continuous, DataCollectionState.Sampling, String.Empty, 0)
        data.UpdateData(New DataPoint(dValue, dt, New Status(StatusBits.None)))
        ' The private UpdateAlarmStatusFor is found by its name, so renaming it breaks every test
        ' that feeds data.
        GetType(AlarmServices).GetMethod("UpdateAlarmStatusFor", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {data})
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when there is no row; Finally closes
    ''' the reader even if GetValue throws. COUNT(*) comes back as a 64-bit value here, which is why
    ''' it is read with CLng.
    ''' </summary>
    Public Function Scalar(sSql As String) As Object
        Dim reader As IDataReader = DatabaseServices.DB.Main.SqlSelect(sSql)
        Try
            Return If(reader.Read(), reader.GetValue(0), Nothing)
        Finally
            reader.Close()
        End Try
    End Function

    ''' <summary>Runs the call while the dialog of type T it opens is driven by the action.</summary>
    Public Shared Function WithDialog(Of T As Form, R)(fnCall As Func(Of R), actDialog As Action(Of T)) As R
        ' WhenShown registers the handler for forms whose type name matches T's and returns the
        ' action that removes it. Every actDialog in these tests ends with OK or Cancel, which
        ' closes the dialog so that fnCall can return.
        Dim unshown As Action = WhenShown(GetType(T).Name, Sub(f) actDialog(DirectCast(f, T)))
        ' Finally removes the handler even if fnCall throws, so a later dialog of the same type is
        ' not driven by this handler.
        Try
            Return fnCall()
        Finally
            unshown()
        End Try
    End Function

    ''' <summary>Creates a data-limits trigger through the client's dialog, as the user fills it.</summary>
    Public Function CreateTrigger(sName As String, dAlarmHigh As Double, dWarningHigh As Double) As ConfigAlarmTrigger
        Return WithDialog(Of FormSetupAlarmTrigger, ConfigAlarmTrigger)(
            Function() AlarmWindowServices.CreateAlarmTrigger(AlarmTriggerTypes.DataLimits),
            Sub(f)
                ' Only the name and the two high limits are filled in. OK then saves the trigger,
                ' and CreateAlarmTrigger returns it.
                Ctl(Of TextBox)(f, "txtName").Text = sName
                Ctl(Of CheckBox)(f, "chkAlarmHigh").Checked = True
                Ctl(Of TextBox)(f, "txtAlarmHigh").Text = dAlarmHigh.ToString()
                Ctl(Of CheckBox)(f, "chkWarningHigh").Checked = True
                Ctl(Of TextBox)(f, "txtWarningHigh").Text = dWarningHigh.ToString()
                Ctl(Of Button)(f, "btnOK").PerformClick()
            End Sub)
    End Function

End Class


Public Class AlarmsMapsTests

    <Fact>
    Public Sub TriggerIsCreatedAndEditedThroughItsSetupDialog()
        Using db As New AlarmsDatabase()
            ' The trigger has an alarm high of 40 and a warning high of 20, and the asserts read
            ' the stored row back by its name.
            Dim cfg As ConfigAlarmTrigger = db.CreateTrigger("Half micron", 40, 20)
            Assert.NotNull(cfg)
            Assert.Equal(40.0, CDbl(db.Scalar("SELECT alarm_high_value FROM alarm_trigger WHERE name = 'Half micron'")))
            Assert.Equal("0.5", CStr(db.Scalar("SELECT param1 FROM alarm_trigger_data_source WHERE alarm_trigger_id = " & cfg.AlarmTriggerID)))

            Dim result As DialogResult = AlarmsDatabase.WithDialog(Of FormSetupAlarmTrigger, DialogResult)(
                Function() AlarmWindowServices.SetupAlarmTrigger(cfg.AlarmTriggerID),
                Sub(f)
                    Ctl(Of TextBox)(f, "txtAlarmHigh").Text = "45"
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            ' OK means the edit was saved, so the stored high value is now 45.
            Assert.Equal(DialogResult.OK, result)
            Assert.Equal(45.0, CDbl(db.Scalar("SELECT alarm_high_value FROM alarm_trigger WHERE id = " & cfg.AlarmTriggerID)))
            ' The change is logged from the value before the dialog to the value after it.
            Assert.Contains("40.000 to 45.000", CStr(db.Scalar("SELECT message FROM event_log ORDER BY id DESC")))
            ' A second trigger may not take the same name, whatever its case.
            Assert.False(AlarmServices.IsAlarmTriggerNameUnique("HALF MICRON", -1))
        End Using
    End Sub

    <Fact>
    Public Sub DelayCountThatIsNoWholeNumberIsRefusedWithAMessage()
        Using db As New AlarmsDatabase()
            Dim failure As Exception = Nothing
            Dim refused As Boolean = False
            Dim cfg As ConfigAlarmTrigger = AlarmsDatabase.WithDialog(Of FormSetupAlarmTrigger, ConfigAlarmTrigger)(
                Function() AlarmWindowServices.CreateAlarmTrigger(AlarmTriggerTypes.DataLimits),
                Sub(f)
                    Ctl(Of TextBox)(f, "txtName").Text = "Delayed"
                    Ctl(Of CheckBox)(f, "chkAlarmHigh").Checked = True
                    Ctl(Of TextBox)(f, "txtAlarmHigh").Text = "40"
                    ' A delay count of 2.5 is not a whole number, so the first OK must show a
                    ' message box instead of saving.
                    Ctl(Of CheckBox)(f, "chkboxAlarmDelaysEnabled").Checked = True
                    Ctl(Of TextBox)(f, "txtboxAlarmDelayCount").Text = "2.5"
                    Ctl(Of TextBox)(f, "txtboxAlarmDelayTotalCount").Text = "5"
                    ' The handler records the refusal and closes the message box, which lets
                    ' PerformClick return with the setup dialog still open.
                    Dim unbox As Action = WhenShown("MessageBoxForm", Sub(m)
                                                                          refused = True
                                                                          m.Close()
                                                                      End Sub)
                    Try
                        Ctl(Of Button)(f, "btnOK").PerformClick()
                        ' With the delay off, the count left in its box is saved as none.
                        Ctl(Of CheckBox)(f, "chkboxAlarmDelaysEnabled").Checked = False
                        Ctl(Of Button)(f, "btnOK").PerformClick()
                    Catch ex As Exception
                        ' Any exception is kept for the assert below and the dialog is cancelled,
                        ' so the outer call still returns and the test fails on the assert instead
                        ' of hanging.
                        failure = ex
                        Ctl(Of Button)(f, "btnCancel").PerformClick()
                    End Try
                    ' The message box handler is removed inside the dialog action, once both
                    ' clicks are done.
                    unbox()
                End Sub)
            Assert.Null(failure)
            Assert.True(refused)
            ' With delays turned off, the delay count is stored as −1, while the total count of 5
            ' is kept.
            Assert.Equal({-1, 5}, {cfg.AlarmDelayCount, cfg.AlarmDelayTotalCount})
        End Using
    End Sub

    <Fact>
    Public Sub EvaluationLogsCrossingsAndTheReaderKeepsItsRange()
        Using db As New AlarmsDatabase()
            db.CreateTrigger("Half micron", 40, 20)
            Dim t = AlarmsDatabase.T0
            ' Against an alarm limit of 40 and a warning limit of 20, the 0.5 readings run normal
            ' (10), warning (30), alarm (60), alarm (70) and normal (10).
            db.Feed(db.Ids("0.5"), 10, t)
            db.Feed(db.Ids("0.5"), 30, t.AddMinutes(1))
            db.Feed(db.Ids("0.5"), 60, t.AddMinutes(2))
            db.Feed(db.Ids("0.5"), 70, t.AddMinutes(3))      ' still in alarm: no new entry
            db.Feed(db.Ids("5.0"), 60, t.AddMinutes(4))      ' the trigger is for 0.5 um only
            db.Feed(db.Ids("0.5"), 10, t.AddMinutes(5))

            Dim reader As New AlarmLogReader
            Assert.False(reader.Load())                                      ' no range yet
            ' A range whose end comes before its start is refused.
            Assert.False(reader.SetTimeRange(t.AddMinutes(2), t.AddMinutes(1)))
            Assert.True(reader.SetTimeRange(t.AddMinutes(1), t.AddMinutes(2)))  ' both ends count
            Assert.True(reader.Load())
            ' Only the warning at t + 1 min and the alarm at t + 2 min fall inside the range.
            Assert.Equal({AlarmStatuses.Warning, AlarmStatuses.Alarm}, reader.Entries.Cast(Of AlarmLogEntry).Select(Function(x) x.AlarmStatus).ToArray())
            Assert.True(reader.SetTimeRange(t, t.AddMinutes(10)))
            reader.Load()
            ' The first reading's Normal is logged as well, and the second alarm reading adds
            ' nothing, which leaves four entries for the 0.5 data set.
            Assert.Equal({AlarmStatuses.Normal, AlarmStatuses.Warning, AlarmStatuses.Alarm, AlarmStatuses.Normal},
                         reader.Entries.Cast(Of AlarmLogEntry).Where(Function(x) x.DataSetID = db.Ids("0.5")).Select(Function(x) x.AlarmStatus).ToArray())
            ' Every entry has an acknowledgement collection, even when nothing has been
            ' acknowledged.
            Assert.All(reader.Entries.Cast(Of AlarmLogEntry), Sub(x) Assert.NotNull(x.Acknowledgements))
            Assert.Equal(1, AlarmServices.UnackedAlarmLogEntries.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AcknowledgingThroughTheDialogWritesOnceAndClearsTheUnackedList()
        Using db As New AlarmsDatabase()
            db.CreateTrigger("Half micron", 40, 20)
            ' A single reading of 60 is above the alarm limit, so exactly one unacknowledged entry
            ' exists, as Single requires.
            db.Feed(db.Ids("0.5"), 60, AlarmsDatabase.T0)
            Dim entry As AlarmLogEntry = AlarmServices.UnackedAlarmLogEntries.Cast(Of AlarmLogEntry).Single()
            ' Each call opens the acknowledge dialog modally for that entry, types the message and
            ' clicks OK; the result is whatever ShowDialog returned.
            Dim ack = Function(sMessage As String) AlarmsDatabase.WithDialog(Of FormAlarmAck, DialogResult)(
                Function()
                    Using frm As New FormAlarmAck With {.AlarmLogEntry = entry}
                        Return frm.ShowDialog()
                    End Using
                End Function,
                Sub(f)
                    Ctl(Of ComboBox)(f, "cmbMessage").Text = sMessage
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)

            Assert.Equal(DialogResult.OK, ack("Filter replaced"))
            ' One acknowledgement row is written, and the entry leaves the unacked list.
            Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM alarm_log_ack")))
            Assert.Equal(1, entry.Acknowledgements.Count)
            Assert.Equal(0, AlarmServices.UnackedAlarmLogEntries.Count)
            ' The same message again writes nothing; a new one joins the history, newest first.
            Assert.Equal(DialogResult.Cancel, ack("Filter replaced"))
            Assert.Equal(DialogResult.OK, ack("Verified"))
            Assert.Equal({"Verified", "Filter replaced"}, entry.Acknowledgements.Select(Function(a) a.Message).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub AcknowledgeAllIsOfferedWhileUnackedEntriesExistAndNoneIsSelected()
        Using panel As New FormPanelAlarmsUnacked With {.UnackedEntriesExist = True}
            Assert.True(Ctl(Of Control)(panel, "lnkAckAll").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub MapItemsArePlacedByFractionAndDraggingIsClampedToTheMap()
        Using db As New AlarmsDatabase(), canvas As New PCanvas With {.Size = New Size(400, 300)}, ctl As New MapController
            ctl.AllowItemSelection = True
            ctl.AllowItemDragDrop = True
            ctl.MapControl = canvas
            ' Point holds fractions of the canvas: 0.5 × 400 = 200 and 0.25 × 300 = 75, which is
            ' the position asserted below.
            Dim item As New ConfigMapItemDataSet(db.Ids("0.5")) With {.Point = New PointF(0.5F, 0.25F)}
            Dim map As New ConfigMap
            map.Items.Add(item)
            ctl.MapConfig = map

            Dim node As PNode = canvas.Layer.ChildrenReference.Cast(Of PNode).Last(Function(n) n.Pickable AndAlso TypeOf n Is Nodes.PImage)   ' the background comes first
            Assert.Equal(New PointF(200, 75), node.LocalToParent(New PointF(node.X, node.Y)))

            ' OnMouseDown and the other handlers are protected members of Control, so reflection
            ' calls them on the canvas with a left-button event.
            Dim mouse = Sub(sName As String, x As Integer, y As Integer) GetType(Control).GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance) _
                .Invoke(canvas, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
            ' The press at (210, 85) is 10 px right of and below the item's corner, which selects
            ' the item and starts the drag.
            mouse("OnMouseDown", 210, 85)
            ' The drag to (5000, 5000) is clamped so the item's far corner stops at the canvas
            ' edge. Its fraction then becomes (400 − width) / 400 across and (300 − height) / 300
            ' down.
            mouse("OnMouseMove", 5000, 5000)
            mouse("OnMouseUp", 5000, 5000)
            Assert.Same(item, ctl.SelectedItem)
            Assert.Equal((400 - node.Width) / 400, item.Point.X, 3)
            Assert.Equal((300 - node.Height) / 300, item.Point.Y, 3)
            Assert.True(item.WasModified)
        End Using
    End Sub

    <Fact>
    Public Sub MapListLeavesOutAPrivateMapAddedForAnotherOwner()
        Using db As New AlarmsDatabase(), view As New FormViewMaps
            MapServices.Init()
            UserServices.CurrentUserID = -1   ' logged out: the unknown user, below Admin
            ' The view is shown before the maps are added, so its list has to follow the additions
            ' as they happen.
            view.Show()
            MapServices.Items.Add(New ConfigMap With {.Name = "Private", .OwnerID = UserServices.GodUserID, .IsPublic = False})
            MapServices.Items.Add(New ConfigMap With {.Name = "Public", .OwnerID = UserServices.GodUserID, .IsPublic = True})
            ' Only the public map is listed for the logged-out user.
            Assert.Equal({"Public"}, Ctl(Of ListView)(view, "lstConfigs").Items.Cast(Of ListViewItem).Select(Function(i) DirectCast(i.Tag, ConfigMap).Name).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub StatusRowLosesTheNoDataColoursOnceAReadingArrives()
        Using db As New AlarmsDatabase(), lv As New ListView
            Dim ctl As New RtStatusDataSetsListViewController With {.ListView = lv}
            Dim data As CurrentData = DataSetServices.CurrentData(db.Ids("TEMP"))
            data.UpdateStatus(DataCollectionTypes.Continuous, DataCollectionState.Stopped, String.Empty, 0)
            Assert.True(ctl.AddDataSet(data))
            Assert.Equal(data.StatusColors.Highlight, lv.Items(0).BackColor)   ' no reading: the no-data colours
            data.UpdateData(New DataPoint(20, AlarmsDatabase.T0, New Status(StatusBits.None)))
            ' Once a reading arrives, the row takes the list's own background colour.
            ctl.UpdateDataSetData(data)
            Assert.Equal(lv.BackColor, lv.Items(0).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub StatusFiltersChooseByLocationInstrumentTypeFamilyAndAlarmGroup()
        Using db As New AlarmsDatabase()
            Dim counts As CurrentData = DataSetServices.CurrentData(db.Ids("0.5"))
            Dim temp As CurrentData = DataSetServices.CurrentData(db.Ids("TEMP"))
            Dim filter As New RtStatusDataSetFilter()
            Assert.False(filter.IsFilteredIn(counts))                  ' not collected continuously
            ' Feed sets Continuous and Sampling, which the empty filter then lets through.
            db.Feed(db.Ids("0.5"), 1, AlarmsDatabase.T0)
            db.Feed(db.Ids("TEMP"), 20, AlarmsDatabase.T0)
            Assert.True(filter.IsFilteredIn(counts))

            filter.DataType = New DataType("5.0")                      ' any particle count passes
            Assert.True(filter.IsFilteredIn(counts))
            Assert.False(filter.IsFilteredIn(temp))
            filter.DataType = DataTypes.None
            ' Location 2 holds only the thermometer, and instrument 701 holds only the counts.
            filter.Location = LocationServices.Items(2)
            Assert.Equal({False, True}, {filter.IsFilteredIn(counts), filter.IsFilteredIn(temp)})
            filter.Location = Nothing
            filter.Instrument = InstrumentServices.Items(701)
            Assert.Equal({True, False}, {filter.IsFilteredIn(counts), filter.IsFilteredIn(temp)})

            ' "All" passes only data sets some alarm group owns; none exists yet.
            filter.Instrument = Nothing
            filter.AlarmGroup.ChangeToAll()
            Assert.False(filter.IsFilteredIn(counts))
            ' Changing to a Nothing group sets the filter type to None, which then filters nothing
            ' out.
            filter.AlarmGroup.ChangeToAlarmGroup(Nothing)
            Assert.Equal(RtStatusAlarmGroupFilter.FilterType.None, filter.AlarmGroup.Type)
            Assert.True(filter.IsFilteredIn(counts))
        End Using
    End Sub

    <Fact>
    Public Sub OpcItemNamesFollowLocationInstrumentChannelAndType()
        Using db As New AlarmsDatabase()
            Dim counts As New OpcDaItemNameGroupDataSet(db.Ids("0.5"))
            ' The path nests the location (ID padded to three digits), the instrument type with
            ' its ID padded to nine digits, and the data type. Particle counts add an Aggregates
            ' branch, which the temperature path below lacks.
            Assert.Equal("LMS/Inputs/Location 001/Instruments/APC (#000000701)/0.5/Aggregates/Cumulative Counts/Data", counts.InstrumentData)
            Assert.Equal("LMS/Inputs/Location 001/0.5/Aggregates/Cumulative Counts/Status/Alarm/Triggered", counts.LocationStatusAlarmTriggered)
            Dim temp As New OpcDaItemNameGroupDataSet(db.Ids("TEMP"))
            Assert.StartsWith("LMS/Inputs/Location 002/Instruments/TEMP (#000000702)/", temp.InstrumentData)
            Assert.DoesNotContain("Aggregates", temp.InstrumentData)
            ' A data set of an unknown instrument has no path: only the leaf is left.
            Assert.Equal("Data", New OpcDaItemNameGroupDataSet(New ConfigDataSet(-1, 999, 1, 1, New DataType("0.5"), UnitTypes.Count, False)).InstrumentData)
            ' ShortName is the location branch followed by the leaf "Short Location Name".
            Assert.Equal("LMS/Inputs/Location 002/Short Location Name", New OpcDaItemNameGroupLocation(2).ShortName)
        End Using
    End Sub

    <Fact>
    Public Sub LiveReadingReachesItsOpcDataItem()
        ' The config and handler OpcServerManager's shared constructor sets up once licensed on Windows.
        Dim cfgProp As PropertyInfo = GetType(OpcServerManager).GetProperty("s_cfgOpcServer", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim ev As EventInfo = GetType(DataSetServices).GetEvent("ReceivedCurrentData")
        Dim h As [Delegate] = [Delegate].CreateDelegate(ev.EventHandlerType, GetType(OpcServerManager).GetMethod("DataSetServices_ReceivedCurrentData", BindingFlags.NonPublic Or BindingFlags.Static))
        Using db As New AlarmsDatabase()
            Dim cfg As New Bribelio.DortaTra.Opc.ConfigOpcServer()
            ' With the config installed and the handler subscribed to ReceivedCurrentData, the
            ' reading fed below has to reach the config's DA items.
            cfgProp.SetValue(Nothing, cfg)
            ev.AddEventHandler(Nothing, h)
            Try
                db.Feed(db.Ids("0.5"), 42, AlarmsDatabase.T0)      ' a real-time (Continuous) reading
                ' The DA item is looked up by the same path name that the name group computes.
                Dim item As Bribelio.DortaTra.Opc.ConfigOpcDaItem = cfg.DA.Items(New OpcDaItemNameGroupDataSet(db.Ids("0.5")).InstrumentData)
                Assert.NotNull(item)
                Assert.Equal(42.0, CDbl(item.Data.Value))
            Finally
                ' Finally unsubscribes the handler and clears the config, so readings in later
                ' tests do not reach this config.
                ev.RemoveEventHandler(Nothing, h)
                cfgProp.SetValue(Nothing, Nothing)
            End Try
        End Using
    End Sub

End Class
