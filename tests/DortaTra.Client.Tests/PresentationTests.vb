Imports System.IO
Imports System.Drawing
Imports System.Drawing.Printing
Imports Bribelio.DortaTra.Service.Graphs
Imports Bribelio.DortaTra.Service.DataTables
Imports Bribelio.DortaTra.Service.ParticleStandards
Imports DortaTra.Client.DataTables
Imports DortaTra.Client.Graphs
Imports DortaTra.Client.ParticleStandards
Imports DortaTra.Client.Printing
Imports DortaTra.Database.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.Database.Locations
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports FarPoint.Win.Spread
Imports ZedGraph

''' <summary>
''' A temporary copy of the new main database opened as the client opens it, with two particle
''' counters (Room A clean, Room B dirty, one bad-flow sample each) written through DataSetWriter
''' as the collection writes them, one reading a minute for an hour.
''' </summary>
Public Class PresentationDatabase
    Inherits ClientDatabase

    ''' <summary>
    ''' Every written time and every report, graph and table window in the tests is measured from
    ''' this fixed start.
    ''' </summary>
    Public Shared ReadOnly T0 As New DateTime(2024, 5, 6, 8, 0, 0)
    ''' <summary>
    ''' Keys are the data type plus the room letter, e.g. "0.5A", "5.0B", "STIMA", and "TEMP" for
    ''' the temperature set.
    ''' </summary>
    Public ReadOnly Ids As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Services are initialised and the current user is set before any location, instrument or data
    ''' set is added.
    ''' </summary>
    Public Sub New()
        MyBase.New("presentation")
        GraphServices.Init()
        DataTableServices.Init()
        StdReportServices.Init()
        UserServices.CurrentUserID = UserServices.GodUserID

        ' k = 0 gives instrument 601 at location 1 named "Room A"; k = 1 gives 602 at location 2
        ' named "Room B".
        For k As Integer = 0 To 1
            Dim inst As Integer = 601 + k, loc As Integer = 1 + k
            LocationServices.Items(loc).NameLong = "Room " & ChrW(65 + k)
            ' Both counters are registered with a flow of 1.0 cubic feet per minute.
            InstrumentServices.Items.Add(New ConfigInstrument(inst, "APC", "APC " & (k + 1), T0, 1.0F, UnitTypes.CubicFeetPerMinute))
            For Each sType As String In {"0.5", "5.0", "STIM"}
                Dim w As New DataSetWriter With {.InstrumentID = inst, .LocationID = loc, .InstrumentChannel = 1,
                    .DataType = New DataType(sType), .Units = If(sType = "STIM", UnitTypes.Minutes, UnitTypes.Count)}
                For i As Integer = 0 To 59
                    ' Room A: 50/ft3 (1766/m3, ISO class 5); Room B: 200/ft3 (7063/m3, class 6).
                    Dim v As Double = If(sType = "STIM", 1, If(k = 0, 50, 200) / If(sType = "5.0", 20, 1))
                    ' Sixty points at minutes 0 to 59; only the point at minute 30 carries
                    ' BadFlow.
                    w.WriteDataPoint(New DortaTra.DataStructures.DataSets.DataPoint(v, T0.AddMinutes(i), New Status(If(i = 30, StatusBits.BadFlow, StatusBits.None))))
                Next
                ' The writer's current data object is the set it just wrote, so its DataSetID is
                ' what tests look up by key.
                Ids(sType & ChrW(65 + k)) = w.GetOrCreateCurrentDataObject().Config.DataSetID
            Next
            ' SVOL, C0.5 and C5.0 are added only as current-data entries with DataSetID -1; no
            ' points are written for them.
            For Each v In {Tuple.Create("SVOL", UnitTypes.FeetCubed), Tuple.Create("C0.5", UnitTypes.ParticlesPerCubicFoot), Tuple.Create("C5.0", UnitTypes.ParticlesPerCubicFoot)}
                DataSetServices.CurrentData.Add(New CurrentData(New ConfigDataSet(-1, inst, loc, 1, New DataType(v.Item1), v.Item2, True)))
            Next
        Next
        ' A temperature every two minutes from minute 1, -20 C then 20 C (-4 F, 68 F as shown): the
        ' first half at the counts' times, the second half 30 s after them.
        Dim wt As New DataSetWriter With {.InstrumentID = 603, .LocationID = 1, .InstrumentChannel = 1, .DataType = New DataType("TEMP"), .Units = UnitTypes.Celsius}
        ' The temperature instrument 603 is registered with a flow of 0.
        InstrumentServices.Items.Add(New ConfigInstrument(603, "TEMP", "Thermo", T0, 0.0F, UnitTypes.CubicFeetPerMinute))
        ' i runs 1, 3, ..., 59, giving 30 points: i = 1 to 29 (15 points) at exact minutes and i =
        ' 31 to 59 (15 points) at 30 seconds past.
        For i As Integer = 1 To 59 Step 2
            wt.WriteDataPoint(New DortaTra.DataStructures.DataSets.DataPoint(If(i < 30, -20.0, 20.0), T0.AddMinutes(i).AddSeconds(If(i < 30, 0, 30)), New Status(StatusBits.None)))
        Next
        ' Stored under "TEMP" with no room suffix.
        Ids("TEMP") = wt.GetOrCreateCurrentDataObject().Config.DataSetID
    End Sub

    ''' <summary>
    ''' Items keep the argument order, with each item's order set to its index as a Short; no ids
    ''' gives an empty list.
    ''' </summary>
    Public Shared Function List(ParamArray ids() As Integer) As ConfigDataSetList
        Dim lst As New ConfigDataSetList
        For i As Integer = 0 To ids.Length - 1
            ' The list id, -1 and the two Nothing arguments are the same for every item; only the
            ' data set id and order vary.
            lst.Items.Add(New ConfigDataSetListItem(lst.ListID, -1, ids(i), CShort(i), Nothing, Nothing))
        Next
        Return lst
    End Function
End Class

''' <summary>
''' All tests share one PresentationDatabase, and the setup tests add graphs to it that stay for the
''' tests that follow.
''' </summary>
Public Class PresentationTests
    Implements IClassFixture(Of PresentationDatabase)

    Private ReadOnly m_db As PresentationDatabase
    Private Shared ReadOnly T0 As DateTime = PresentationDatabase.T0

    Public Sub New(db As PresentationDatabase)
        m_db = db
    End Sub

    ''' <summary>
    ''' Each call returns a new static one-hour graph from T0, with TEMP and 0.5B on the left axis
    ''' and 5.0A on the right.
    ''' </summary>
    Private Function NewGraph() As ConfigGraph
        Dim cfg As New ConfigGraph With {.Name = "Trend", .OwnerID = UserServices.GodUserID, .DurationType = Bribelio.DortaTra.Service.Graphs.DurationType.Static,
                                         .StartTime = T0, .EndTime = T0.AddHours(1)}
        cfg.Axes(AxisPosition.Left).DataSetList = PresentationDatabase.List(m_db.Ids("TEMP"), m_db.Ids("0.5B"))
        cfg.Axes(AxisPosition.Right).DataSetList = PresentationDatabase.List(m_db.Ids("5.0A"))
        Return cfg
    End Function

    <Fact>
    Public Sub GraphBuilderPlotsStoredDataOnBothAxesClampsTheLogAxisAndFollowsTheWindow()
        Dim cfg As ConfigGraph = NewGraph()
        ' With a log left axis, values at or below zero must be moved onto the axis before
        ' drawing.
        cfg.Axes(AxisPosition.Left).Scale = AxisScale.Logarithmic
        Dim line As ConfigGraphLine = cfg.Axes(AxisPosition.Left).ControlLines.Cast(Of ConfigGraphLine)().First(Function(l) l.LineType = ControlLineType.AlarmHigh)
        line.Visible = True
        ' A visible alarm line at 0 is drawn as the fourth curve and, on the log axis, is clamped
        ' like the temperature.
        line.LineValue = 0.0

        Using ctl As New ZedGraphControl
            ' Build returns True only when it succeeds.
            Assert.True(New GraphBuilder(ctl, cfg).Build())
            Dim curves = ctl.GraphPane.CurveList
            ' Two data sets on the left, one on the right, then the visible control line.
            Assert.Equal(4, curves.Count)
            Assert.StartsWith(Core.Strings.GraphLegendLeftYAxisPrefix, curves(0).Label.Text)
            Assert.True(curves(2).IsY2Axis)
            ' Curve 1 is 0.5B: 60 stored points at minutes 0 to 59, the bad-flow sample included.
            Assert.Equal(60, curves(1).Points.Count)
            Assert.Equal(AxisType.Log, ctl.GraphPane.YAxis.Type)
            ' A temperature of -4 F and a limit of 0 are drawn at 1 on the log axis.
            Assert.Equal(1.0, curves(0).Points(0).Y)
            ' Point 29 is the last temperature (i = 59, 20 C), shown as 68 F.
            Assert.Equal(68.0, curves(0).Points(29).Y, 6)
            Assert.Equal(1.0, curves(3).Points(0).Y)
            ' The X axis holds OLE dates, so the window ends convert through XDate before
            ' comparing.
            Assert.Equal(XDate.DateTimeToXLDate(T0), ctl.GraphPane.XAxis.Scale.Min, 6)
            Assert.Equal(XDate.DateTimeToXLDate(T0.AddHours(1)), ctl.GraphPane.XAxis.Scale.Max, 6)

            ' A rolling window ends now: no stored point falls in the last hour.
            cfg.DurationType = Bribelio.DortaTra.Service.Graphs.DurationType.Rolling
            ' A one-hour rolling window ends at the current time, far after T0, so no stored point
            ' falls in it.
            cfg.RollingDuration = TimeSpan.FromHours(1)
            Assert.True(New GraphBuilder(ctl, cfg).Build())
            Assert.Equal(0, ctl.GraphPane.CurveList(1).Points.Count)
            ' The axis end is within the last minute before the assertion runs.
            Assert.InRange(XDate.XLDateToDateTime(ctl.GraphPane.XAxis.Scale.Max), DateTime.Now.AddMinutes(-1), DateTime.Now)
        End Using
        ' The axis label format follows the span.
        Assert.NotEqual(GraphBuilder.GetTimeAxisFormatFrom(T0, T0.AddMinutes(30)), GraphBuilder.GetTimeAxisFormatFrom(T0, T0.AddDays(20)))
    End Sub

    <Fact>
    Public Sub GraphBuilderFailsWhenALeftDataSetIsMissingThoughTheRightOneLoads()
        Dim cfg As ConfigGraph = NewGraph()
        ' Id 99999 has no data set, so the left axis fails to load even though the right axis's
        ' 5.0A exists.
        cfg.Axes(AxisPosition.Left).DataSetList = PresentationDatabase.List(99999)
        Using ctl As New ZedGraphControl
            Assert.False(New GraphBuilder(ctl, cfg).Build())
            ' A failed build leaves the pane with no curves at all, not only the right-axis ones.
            Assert.Empty(ctl.GraphPane.CurveList)
        End Using
    End Sub

    <Fact>
    Public Sub SetupGraphRefusesControlLinesOutOfOrderAndStoresThemOnceInOrder()
        Dim cfg As ConfigGraph = NewGraph()
        ' The graph is stored first so SetupGraph can find it by GraphID.
        Assert.True(GraphServices.Items.Add(cfg))
        Dim warned As Integer = 0
        WhenShown("FormSetupGraph", Sub(f)
                                        ' A warning of 150 above an alarm of 100 is the
                                        ' out-of-order case the dialog refuses with a message box.
                                        Ctl(Of CheckBox)(f, "chkLineAlarmHigh").Checked = True
                                        Ctl(Of TextBox)(f, "txtLineAlarmHigh").Text = "100"
                                        Ctl(Of CheckBox)(f, "chkLineWarningHigh").Checked = True
                                        Ctl(Of TextBox)(f, "txtLineWarningHigh").Text = "150"
                                        ' Registered before OK so the box is handled when it
                                        ' appears; the handler fixes the warning to 80 and presses
                                        ' OK again, which closes the dialog with OK.
                                        WhenShown("MessageBoxForm", Sub(m)
                                                                        warned += 1
                                                                        m.Close()
                                                                        ' Still open: put the warning below the alarm and confirm.
                                                                        Assert.True(f.Visible)
                                                                        Ctl(Of TextBox)(f, "txtLineWarningHigh").Text = "80"
                                                                        Ctl(Of Button)(f, "btnOK").PerformClick()
                                                                    End Sub)
                                        Ctl(Of Button)(f, "btnOK").PerformClick()
                                    End Sub)
        ' SetupGraph returns the setup dialog's result; one warning means the second OK was
        ' accepted without another box.
        Assert.Equal(DialogResult.OK, GraphWindowServices.SetupGraph(cfg.GraphID))
        Assert.Equal(1, warned)

        ' Stored: a fresh load from the database has both lines visible with their values.
        GraphServices.Init()
        Dim lines = GraphServices.Items(cfg.GraphID).Axes(AxisPosition.Left).ControlLines.Cast(Of ConfigGraphLine)()
        ' Single fails on duplicates, so each line type is stored exactly once and visible.
        Assert.Equal(100.0, lines.Single(Function(l) l.LineType = ControlLineType.AlarmHigh AndAlso l.Visible).LineValue)
        Assert.Equal(80.0, lines.Single(Function(l) l.LineType = ControlLineType.WarnHigh AndAlso l.Visible).LineValue)
    End Sub

    <Fact>
    Public Sub SetupGraphOkKeepsAStoredControlLineValueWithTwoDecimals()
        ' A separate graph with a two-decimal alarm line stored before the dialog opens.
        Dim cfg As ConfigGraph = NewGraph()
        cfg.Name = "Limits"
        Dim line As ConfigGraphLine = cfg.Axes(AxisPosition.Left).ControlLines.Cast(Of ConfigGraphLine)().First(Function(l) l.LineType = ControlLineType.AlarmHigh)
        line.Visible = True
        line.LineValue = 12.34
        Assert.True(GraphServices.Items.Add(cfg))
        ' OK is pressed with no edits, so any change to the value comes from the dialog itself.
        WhenShown("FormSetupGraph", Sub(f) Ctl(Of Button)(f, "btnOK").PerformClick())
        Assert.Equal(DialogResult.OK, GraphWindowServices.SetupGraph(cfg.GraphID))
        ' Compared exactly on the caller's line object, so 12.34 must come back unchanged.
        Assert.Equal(12.34, line.LineValue)
    End Sub

    <Fact>
    Public Sub DataTableMergesTimestampsAndAddsStatisticsAndStatusRows()
        ' The table covers Room A's 0.5 um counts and the temperatures over the static hour.
        Dim cfg As New ConfigDataTable With {.Name = "Rooms", .DurationType = Bribelio.DortaTra.Service.DataTables.DurationType.Static,
                                             .StartTime = T0, .EndTime = T0.AddHours(1),
                                             .DataSetList = PresentationDatabase.List(m_db.Ids("0.5A"), m_db.Ids("TEMP"))}
        Using spread As New FpSpread
            ' One sheet is added so the builder has an active sheet to fill.
            spread.Sheets.AddRange(New SheetView() {New SheetView})
            Assert.True(New DataTableBuilder(spread, cfg).Build())
            Dim sheet As SheetView = spread.ActiveSheet
            Dim text = Function(r As Integer, c As Integer) sheet.Cells(r, c).Text
            ' Finds the first row whose first cell equals the label; First throws if no row has
            ' it.
            Dim rowOf = Function(label As String) Enumerable.Range(0, sheet.RowCount).First(Function(r) text(r, 0) = label)
            Dim iAvg As Integer = rowOf(Core.Strings.DataTableStatisticAverage)
            ' One row per distinct time: 60 counts, 15 temperatures on them, 15 between them.
            Dim dataRows = Enumerable.Range(0, iAvg).Where(Function(r) DateTime.TryParse(text(r, 0), Nothing)).ToDictionary(Function(r) DateTime.Parse(text(r, 0)))
            Assert.Equal(75, dataRows.Count)
            ' At T0 there is a count but no temperature, since the first temperature is at minute
            ' 1.
            Assert.Equal("", text(dataRows(T0), 2))
            Assert.NotEqual("", text(dataRows(T0.AddMinutes(1)), 2))
            ' At 31:30 only the temperature has a value, so the count column is blank.
            Assert.Equal("", text(dataRows(T0.AddMinutes(31).AddSeconds(30)), 1))
            Assert.NotEqual("", text(dataRows(T0.AddMinutes(31).AddSeconds(30)), 2))
            ' Average, maximum, minimum and standard deviation per column, then the status OR.
            Assert.Equal(50.0, Double.Parse(text(iAvg, 1)))
            ' 15 values of -4 and 15 of 68 average (15 * -4 + 15 * 68) / 30 = 32.
            Assert.Equal(32.0, Double.Parse(text(iAvg, 2)), 1)
            Assert.Equal(68.0, Double.Parse(text(iAvg + 1, 2)), 1)
            Assert.Equal(-4.0, Double.Parse(text(iAvg + 2, 2)), 1)
            Assert.Equal(0.0, Double.Parse(text(iAvg + 3, 1)))
            ' Each temperature is 36 from the mean; with n - 1, sqrt(30 * 36^2 / 29) = 36.6, while
            ' the constant counts give 0.
            Assert.Equal(36.6, Double.Parse(text(iAvg + 3, 2)), 1)
            Dim iStatus As Integer = rowOf(Core.Strings.DataTableStatisticBadFlow)
            ' The count column's one bad-flow sample makes its status True; the temperature column
            ' shows the not-applicable text.
            Assert.Equal(Boolean.TrueString, text(iStatus, 1))
            Assert.Equal(Core.Strings.NotApplicableAbbreviation, text(iStatus, 2))
        End Using
    End Sub

    ''' <summary>
    ''' Reports cover locations 1 and 2 at rest in 4 m2, with the class level matched by its
    ''' ToString text and one particle size per string.
    ''' </summary>
    Private Function NewReport(standard As StdRules, classLevel As String, ParamArray sizes() As String) As ConfigStdReport
        Dim cfg As New ConfigStdReport With {.Name = standard.StandardName, .OwnerID = UserServices.GodUserID,
            .StartTime = T0, .EndTime = T0.AddHours(1), .StandardType = standard.StandardTypeString,
            .ClassLevel = standard.ConcentrationLimitTable.ClassLevels.Cast(Of ClassLevel)().First(Function(c) c.ToString() = classLevel),
            .RoomArea = 4, .RoomAreaUnits = UnitTypes.MetersSquared, .RoomStatus = RoomStatus.AtRest, .OperatorName = "Tester"}
        For Each loc As Integer In {1, 2}
            cfg.Locations.Add(New ConfigStdReportLocation With {.LocationID = loc})
        Next
        For Each size As String In sizes
            cfg.ParticleSizes.Add(New ConfigStdReportParticleSize With {.ParticleSize = New DataType(size)})
        Next
        Return cfg
    End Function

    ''' <summary>Builds as FormViewStdReport.BuildReport does and returns the sheet's rows as text.</summary>
    Private Shared Function Run(cfg As ConfigStdReport) As List(Of String)
        Using spread As New FpSpread
            spread.Sheets.AddRange(New SheetView() {New SheetView})
            Dim builder As StdReportBuilder = If(cfg.StandardType = Core.Strings.ParticleStandardTypeIso14644_1_2015, New ReportBuilder14644_2015, New StdReportBuilder)
            builder.Control = spread
            builder.Config = cfg
            Assert.True(builder.Build())
            Dim sheet As SheetView = spread.ActiveSheet
            Return Enumerable.Range(0, sheet.RowCount).Select(Function(r) String.Join("|", Enumerable.Range(0, sheet.ColumnCount).Select(Function(c) sheet.Cells(r, c).Text))).ToList()
        End Using
    End Function

    <Fact>
    Public Sub StandardReportsPassTheCleanRoomFailTheDirtyOneAndClassifyTheRoom()
        ' ISO 14644-1:2015, class 5 (0.5 um limit 3520/m3): 59 good samples a room, the bad-flow one dropped.
        Dim rows As List(Of String) = Run(NewReport(New ISO.StdRulesIso14644_1_2015, "5", "0.5", "5.0"))
        ' A room's row is found by its name as the first cell.
        Dim roomA As String = rows.First(Function(r) r.StartsWith("Room A|"))
        Dim roomB As String = rows.First(Function(r) r.StartsWith("Room B|"))
        ' 59 samples: 60 per room minus the bad-flow one.
        Assert.StartsWith("Room A|59|", roomA)
        ' Room A's 1766/m3 is below the 3520/m3 limit and passes; Room B's 7063/m3 exceeds it and
        ' fails.
        Assert.EndsWith("|" & Core.Strings.Pass, roomA)
        Assert.EndsWith("|" & Core.Strings.Fail, roomB)
        ' With a failing room the classification line reads Fail with an empty class.
        Assert.Contains(rows, Function(r) r.StartsWith(String.Format(Core.Strings.StandardReportCleanroomClassification, Core.Strings.Fail, "")))

        ' ISO 14644-1 (1999), class 6 (0.5 um limit 35200/m3): both rooms pass.
        rows = Run(NewReport(New ISO.StdRulesIso14644_1, "6", "0.5"))
        Assert.EndsWith("|" & Core.Strings.Pass, rows.First(Function(r) r.StartsWith("Room A|")))
        Assert.EndsWith("|" & Core.Strings.Pass, rows.First(Function(r) r.StartsWith("Room B|")))
    End Sub

    <Fact>
    Public Sub StandardReportsClassifyFed209eFeetInItsUnitAndTakeTheMinimumVolumeFromASizeWithALimit()
        ' Fed 209E (ft): the highest location mean, Room B's 200/ft3, is class 1,000.
        Dim rows As List(Of String) = Run(NewReport(New Federal.StdRulesFederal209eFeet, "1,000", "0.5"))
        ' The classification text is followed by five empty cells in its row.
        Assert.Contains(String.Format(Core.Strings.StandardReportCleanroomClassification, Core.Strings.Pass, "1,000") & "|||||", rows)
        ' EU GMP 2003, grade A, 0.5 and 1.0 um: 1.0 um has no limit, so the 0.5 um minimum volume
        ' (20 / 3500 m3 = 5.714 L) stands in its volume row.
        rows = Run(NewReport(New EU.StdRulesEuGmpAnnex1_2003, "A", "0.5", "1.0"))
        ' 20 / 3500 m3 = 0.005714 m3 = 5.714 L, shown in the size row's last cell.
        Assert.Contains(String.Format(Core.Strings.StandardReportStatisticMinSampleVolumeLimit, UnitTypes.Liters.NameShort) & "|||||5.714", rows)
    End Sub

    <Fact>
    Public Sub SpreadsheetPrintDocumentPagesTwoHundredRowsWithTheHeaderOnEveryPage()
        ' Only the first column has text; the other two stay empty.
        Dim sheet As New SheetView With {.RowCount = 200, .ColumnCount = 3}
        For r As Integer = 0 To 199
            sheet.Cells(r, 0).Text = "Row " & r
        Next
        sheet.PrintInfo.ShowColumnHeader = PrintHeader.Show
        Using doc As New SpreadsheetPrintDocument With {.Spreadsheet = sheet, .DocumentName = "Rows"}
            ' 850 x 1100 hundredths of an inch with 75 margins leaves 1100 - 150 = 950 of
            ' printable height.
            doc.DefaultPageSettings.PaperSize = New PaperSize("Test", 850, 1100)
            doc.DefaultPageSettings.Margins = New Margins(75, 75, 75, 75)
            ' Each page holds whole rows of the font's height plus padding, below the header and
            ' above the two footer lines (name and page; date).
            Dim rowHeight As Single = doc.Font.GetHeight(100.0!) + 6
            Dim footer As Single = 2 * doc.Font.GetHeight(100.0!) + 6
            ' Worked: a height of 14 gives rowHeight 20 and footer 34, so floor((950 - 34 - 20) /
            ' 20) = 44 rows and ceiling(200 / 44) = 5 pages.
            Dim perPage As Integer = CInt(System.Math.Floor((950 - footer - rowHeight) / rowHeight))
            Dim expected As Integer = CInt(System.Math.Ceiling(200 / perPage))
            Assert.Equal(expected, doc.PageCount)

            ' Printed through a preview controller, as the preview form prints: as many pages.
            Dim preview As New PreviewPrintController
            ' The preview controller keeps each printed page as an image, so its page count must
            ' match PageCount.
            doc.PrintController = preview
            doc.Print()
            Assert.Equal(expected, preview.GetPreviewPageInfo().Length)

            ' Without the header, more rows fit on a page.
            sheet.PrintInfo.ShowColumnHeader = PrintHeader.Hide
            ' Hiding the header frees its row's height, so the page count can only stay the same
            ' or drop.
            Assert.True(doc.PageCount <= expected)
        End Using
    End Sub

    <Fact>
    Public Sub EveryPrintPreviewOfOneDocumentShowsItsPage()
        ' A small empty sheet; the test only needs a page to be drawn.
        Dim sheet As New SheetView With {.RowCount = 3, .ColumnCount = 2}
        Using doc As New SpreadsheetPrintDocument With {.Spreadsheet = sheet, .DocumentName = "Rows"}
            ' The views keep one document and show it in a new preview window each time: each shows the (white) page.
            For i As Integer = 1 To 2
                Using frm As New FormPrintPreviewSpreadsheet With {.Document = doc}
                    frm.Show()
                    ' DoEvents lets the shown form paint its preview before it is captured.
                    Application.DoEvents()
                    ' Single requires exactly one preview control among the form's direct
                    ' children.
                    Dim ctl As Control = frm.Controls.OfType(Of PrintPreviewControl)().Single()
                    Using bmp As New Bitmap(ctl.Width, ctl.Height)
                        ctl.DrawToBitmap(bmp, New Rectangle(Point.Empty, ctl.Size))
                        Dim white As Integer = 0
                        ' Every fourth pixel in each direction is sampled; any pure white one
                        ' counts as the page being shown.
                        For x As Integer = 0 To bmp.Width - 1 Step 4
                            For y As Integer = 0 To bmp.Height - 1 Step 4
                                If bmp.GetPixel(x, y).ToArgb() = Color.White.ToArgb() Then white += 1
                            Next
                        Next
                        Assert.True(white > 0)
                    End Using
                End Using
            Next
        End Using
    End Sub
End Class
