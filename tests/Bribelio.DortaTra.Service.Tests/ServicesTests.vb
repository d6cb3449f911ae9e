Imports System.IO
Imports System.Reflection
Imports Bribelio.DortaTra.Service.DataTables
Imports Bribelio.DortaTra.Service.Graphs
Imports Bribelio.DortaTra.Service.Maps
Imports Bribelio.DortaTra.Service.ParticleStandards
Imports DortaTra.Database.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.DataStructures.DataSets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A temporary copy of the new main database (empty_main.db3 from the build), opened as the
''' client does, with the user and data-set-list services loaded.
''' </summary>
Public Class DatabaseFixture
    Implements IDisposable

    ''' <summary>
    ''' Each fixture gets its own folder under the temp path, named by a new GUID in "N" form (32
    ''' hex digits, no hyphens), so folders left by an earlier run cannot clash with the copy made
    ''' below.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "dortatra-service-tests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Set by the constructor from the users whose logins are "admin" and "user"; either stays 0
    ''' when its login is missing.
    ''' </summary>
    Public ReadOnly AdminID As Integer
    Public ReadOnly UserID As Integer

    ''' <summary>
    ''' The steps run in a fixed order. The database is copied and opened first, the shared services
    ''' are initialised after that, and the user IDs are read from UserServices.Items only after
    ''' UserServices.Init.
    ''' </summary>
    Public Sub New()
        ' The xunit host has no entry assembly to take the program version from.
        GetType(Global.Deployment.DeploymentServices).GetField("s_appVersion", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, New Version(8, 5, 0))
        ' File.Copy does not create missing folders, so the folder has to exist first.
        Directory.CreateDirectory(Folder)
        Dim sMain As String = Path.Combine(Folder, "main.db3")
        ' The tests write to this copy, which leaves the build's empty database unchanged for
        ' later runs.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "empty_main.db3"), sMain)
        ' A failed open stops the fixture with the file path in the message, so no test runs
        ' against a closed database.
        If Not DatabaseServices.OpenMain(sMain) Then Throw New InvalidOperationException("OpenMain failed on " & sMain)
        Global.DortaTra.Database.Properties.PropertyManager.Init()
        UserServices.Init()
        Global.DortaTra.Database.Instrumentation.Devices.InstrumentServices.Init()
        Global.DortaTra.Database.Locations.LocationServices.Init()
        DataSetServices.Init()
        DataSetListServices.Init()
        ' The two logins are compared case-sensitively.
        For Each cfgUser As Security.ConfigUser In UserServices.Items
            If cfgUser.NameLogin = "admin" Then AdminID = cfgUser.UserID
            If cfgUser.NameLogin = "user" Then UserID = cfgUser.UserID
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DatabaseServices.CloseMain()
        ' Closing alone can leave pooled SQLite connections holding main.db3 open; clearing the
        ' pools releases them so the folder delete can remove the file.
        System.Data.SQLite.SQLiteConnection.ClearAllPools()
        ' An IOException, such as a file that is still locked, is swallowed so teardown does not
        ' fail and the folder stays in the temp path; other exception types still propagate.
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

''' <summary>
''' xunit creates one DatabaseFixture for the "Database" collection, shares it with every class
''' tagged with that name and disposes it after the last test.
''' </summary>
<CollectionDefinition("Database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class

''' <summary>
''' Joining the collection hands this class the shared fixture, so each test sees whatever earlier
''' tests left in the same database.
''' </summary>
<Collection("Database")>
Public Class ServicesTests

    Private ReadOnly m_db As DatabaseFixture

    ''' <summary>
    ''' xunit passes in the collection's single fixture instance.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
        m_db = db
    End Sub

    ''' <summary>
    ''' Runs a one-value query such as SELECT COUNT(*) and returns the first column of the first row
    ''' as Int32; the reader is disposed when the Using block ends.
    ''' </summary>
    Private Shared Function Count(sSql As String) As Integer
        Using r As IDataReader = DatabaseServices.DB.Main.SqlSelect(sSql)
            r.Read()
            Return r.GetInt32(0)
        End Using
    End Function

    ''' <summary>
    ''' Builds a list in argument order. Each item gets -1 for its first two IDs, then the data set
    ''' ID and its index as a Short, so NewList(11, 12) yields items for 11 at index 0 and 12 at
    ''' index 1.
    ''' </summary>
    Private Shared Function NewList(ParamArray aDataSetIDs As Integer()) As ConfigDataSetList
        Dim cfgList As New ConfigDataSetList()
        For i As Integer = 0 To aDataSetIDs.Length - 1
            cfgList.Items.Add(New ConfigDataSetListItem(-1, -1, aDataSetIDs(i), CShort(i), String.Empty, String.Empty))
        Next
        Return cfgList
    End Function

    <Fact>
    Public Sub GraphsAreStoredReloadedUpdatedAndDeletedUnderUniqueNames()
        ' Loads the graph service from the shared database before use.
        GraphServices.Init()
        Dim cfg As New ConfigGraph With {.OwnerID = m_db.AdminID, .Name = "Pumps", .DurationType = Graphs.DurationType.Static}
        cfg.Axes(AxisPosition.Left).DataSetList = NewList(11, 12)
        cfg.Axes(AxisPosition.Right).Scale = AxisScale.Logarithmic
        ' Add stores the graph and assigns its new database ID to cfg.
        Assert.True(GraphServices.Items.Add(cfg))
        Assert.True(cfg.GraphID > 0)
        ' The unique name puts the owner's display name, here "Administrator", in front of the
        ' graph name.
        Assert.Equal("Administrator: Pumps", GraphServices.BuildUniqueName(cfg))
        ' Name checks ignore case and apply per owner. "PUMPS" clashes for the admin when -1 is
        ' the excluded ID, passes when the graph's own ID is excluded, and passes for another
        ' owner.
        Assert.False(GraphServices.IsNameUnique("PUMPS", m_db.AdminID, -1))
        Assert.True(GraphServices.IsNameUnique("PUMPS", m_db.AdminID, cfg.GraphID))
        Assert.True(GraphServices.IsNameUnique("Pumps", m_db.UserID, -1))

        ' Exit For leaves cfgLine on the left axis's AlarmHigh line, which is then edited in
        ' place.
        Dim cfgLine As ConfigGraphLine = Nothing
        For Each cfgLine In cfg.Axes(AxisPosition.Left).ControlLines
            If cfgLine.LineType = ControlLineType.AlarmHigh Then Exit For
        Next
        cfgLine.Visible = True
        cfgLine.LineValue = 42.5
        cfg.Name = "Pumps 2"
        cfg.RollingDuration = TimeSpan.FromSeconds(30)
        ' Update writes the cached graph with this ID back to the database.
        Assert.True(GraphServices.Update(cfg.GraphID))

        ' Re-initialising reloads from the database, so the asserts below read stored values and
        ' not the objects edited above.
        GraphServices.Init()
        Dim cfgBack As ConfigGraph = GraphServices.Items(cfg.GraphID)
        Assert.Equal("Pumps 2", cfgBack.Name)
        Assert.Equal(Graphs.DurationType.Static, cfgBack.DurationType)
        Assert.Equal(TimeSpan.FromSeconds(60), cfgBack.RollingDuration)
        Assert.Equal(AxisScale.Log, cfgBack.Axes(AxisPosition.Right).Scale)
        ' Both data sets from NewList(11, 12) come back on the left axis.
        Assert.Equal(2, cfgBack.Axes(AxisPosition.Left).DataSetList.Items.Count)
        Assert.Equal(5, cfgBack.Axes(AxisPosition.Left).ControlLines.Count)
        Dim dValue As Double = -1
        For Each cfgBackLine As ConfigGraphLine In cfgBack.Axes(AxisPosition.Left).ControlLines
            If cfgBackLine.LineType = ControlLineType.RedHigh AndAlso cfgBackLine.Visible Then dValue = cfgBackLine.LineValue
        Next
        Assert.Equal(42.5, dValue)

        ' Removing a graph deletes its row and every graph_line row that references it; the two
        ' counts check both tables.
        Assert.True(GraphServices.Items.Remove(cfg.GraphID))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM graph WHERE id = " & cfg.GraphID))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM graph_line WHERE graph_id = " & cfg.GraphID))
    End Sub

    <Fact>
    Public Sub DataTablesAreStoredReloadedUpdatedAndDeletedUnderUniqueNames()
        DataTableServices.Init()
        ' New TimeSpan(1, 1, 1, 1) is 1 day, 1 h, 1 min and 1 s, that is 90061 s, and it must
        ' survive the round trip unchanged.
        Dim cfg As New ConfigDataTable With {.OwnerID = m_db.UserID, .Name = "Room 1", .ShowChannel = True, .RollingDuration = New TimeSpan(1, 1, 1, 1)}
        cfg.DataSetList = NewList(21, 22, 23)
        ' Add assigns a positive DataTableID and clears IsNew.
        Assert.True(DataTableServices.Items.Add(cfg))
        Assert.True(cfg.DataTableID > 0)
        Assert.False(cfg.IsNew)
        ' As with graphs, names compare without case and only within one owner.
        Assert.False(DataTableServices.IsNameUnique("room 1", m_db.UserID, -1))
        Assert.True(DataTableServices.IsNameUnique("room 1", m_db.AdminID, -1))
        Assert.Equal(String.Empty, DataTableServices.BuildUniqueName("Room 1", -5))

        ' A clone taken before an edit keeps the old data set list.
        Dim cfgOld As ConfigDataTable = DirectCast(cfg.Clone(), ConfigDataTable)
        cfg.DataSetList.Items.RemoveAt(0)
        Assert.Equal(3, cfgOld.DataSetList.Items.Count)
        cfg.DurationType = DataTables.DurationType.Static
        cfg.IsPublic = True
        ' Update stores the shortened two-item list together with the new duration type and the
        ' public flag.
        Assert.True(DataTableServices.Update(cfg.DataTableID))

        DataTableServices.Init()
        Dim cfgBack As ConfigDataTable = DataTableServices.Items(cfg.DataTableID)
        Assert.Equal("Room 1", cfgBack.Name)
        ' ShowInstrument was never set, and it comes back False.
        Assert.True(cfgBack.IsPublic AndAlso cfgBack.ShowChannel AndAlso Not cfgBack.ShowInstrument)
        Assert.Equal(DataTables.DurationType.Static, cfgBack.DurationType)
        Assert.Equal(New TimeSpan(1, 1, 1, 1), cfgBack.RollingDuration)
        Assert.Equal(2, cfgBack.DataSetList.Items.Count)
        ' A freshly loaded table reports no unsaved changes.
        Assert.False(cfgBack.WasModified)

        Assert.True(DataTableServices.Items.Remove(cfg.DataTableID))
        ' Once the table is removed its ID is unknown, so Update returns False instead of writing.
        Assert.False(DataTableServices.Update(cfg.DataTableID))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM data_table WHERE id = " & cfg.DataTableID))
    End Sub

    <Fact>
    Public Sub MapsAndTheirItemsAreStoredReloadedUpdatedAndDeleted()
        MapServices.Init()
        Dim cfg As New ConfigMap With {.OwnerID = m_db.AdminID, .Name = "Floor", .BackgroundFileName = "floor.png"}
        ' Positions are fractions of the map, so 0.25 and 0.75 place the item a quarter of the way
        ' across and three quarters of the way down.
        Dim itemSet As New ConfigMapItemDataSet(31) With {.PositionX = 0.25, .PositionY = 0.75}
        Dim itemCam As New ConfigMapItemWebCam("Door", "http://127.0.0.1/cam")
        cfg.Items.Add(itemSet)
        cfg.Items.Add(itemCam)
        Assert.True(MapServices.Items.Add(cfg))
        Assert.True(cfg.MapID > 0)
        ' Data set items and webcam items share the map_item table.
        Assert.Equal(2, Count("SELECT COUNT(*) FROM map_item WHERE map_id = " & cfg.MapID))
        Assert.False(MapServices.IsNameUnique("FLOOR", m_db.AdminID, -1))
        ' Excluding the map's own ID lets its current name count as free, as with graphs.
        Assert.True(MapServices.IsNameUnique("FLOOR", m_db.AdminID, cfg.MapID))

        ' Items are removed by their ID; Update must then delete the camera's row and store the
        ' new position.
        cfg.Items.Remove(itemCam.ID)
        itemSet.PositionX = 0.5
        cfg.Name = "Floor 2"
        Assert.True(MapServices.Update(cfg.MapID))

        MapServices.Init()
        Dim cfgBack As ConfigMap = MapServices.Items(cfg.MapID)
        Assert.Equal("Floor 2", cfgBack.Name)
        Assert.Equal("floor.png", cfgBack.BackgroundFileName)
        Assert.Equal(1, cfgBack.Items.Count)
        ' GetFromCollection finds the item by its data set ID, 31.
        Dim itemBack As ConfigMapItemDataSet = ConfigMapItemDataSet.GetFromCollection(cfgBack.Items, 31)
        Assert.Equal(0.5, itemBack.PositionX)
        Assert.Equal(0.75, itemBack.PositionY)

        ' Removing the map deletes the map row and all of its map_item rows.
        Assert.True(MapServices.Items.Remove(cfg.MapID))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM map WHERE id = " & cfg.MapID))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM map_item WHERE map_id = " & cfg.MapID))
    End Sub

    <Fact>
    Public Sub StandardReportsAreStoredReloadedUpdatedAndDeleted()
        StdReportServices.Init()
        ' StandardType is stored as text, and on load it decides which standard's class level type
        ' is rebuilt.
        Dim cfg As New ConfigStdReport With {.OwnerID = m_db.AdminID, .Name = "Suite A", .StandardType = "ISO 14644-1",
                                            .RoomArea = 12.5, .RoomAirFlow = RoomAirFlow.Nonunidirectional, .RoomStatus = RoomStatus.Operational}
        cfg.ClassLevel = ISO.ClassLevelIso14644_1.Class7
        ' The report refers to locations 3 and 4, which are kept as child rows.
        cfg.Locations.Add(New ConfigStdReportLocation With {.LocationID = 3})
        cfg.Locations.Add(New ConfigStdReportLocation With {.LocationID = 4})
        cfg.ParticleSizes.Add(New ConfigStdReportParticleSize With {.ParticleSize = DataType.CreateAirborneParticleCountType(0.5)})
        Assert.True(StdReportServices.Items.Add(cfg))
        Assert.True(cfg.StdReportID > 0)
        Assert.False(StdReportServices.IsNameUnique("suite a", m_db.AdminID, -1))

        ' Location 3 is looked up by its ID and removed, which leaves only location 4.
        cfg.Locations.Remove(cfg.Locations.GetByLocationID(3))
        cfg.ParticleSizes.Add(New ConfigStdReportParticleSize With {.ParticleSize = DataType.CreateAirborneParticleCountType(5.0)})
        cfg.ClassLevel = ISO.ClassLevelIso14644_1.Class8
        Assert.True(StdReportServices.Update(cfg.StdReportID))

        StdReportServices.Init()
        Dim cfgBack As ConfigStdReport = StdReportServices.Items(cfg.StdReportID)
        Assert.Equal("Suite A", cfgBack.Name)
        Assert.Equal(12.5, cfgBack.RoomArea)
        Assert.Equal(RoomStatus.Operational, cfgBack.RoomStatus)
        Assert.Equal(RoomAirFlow.Nonunidirectional, cfgBack.RoomAirFlow)
        ' The stored class text comes back as an ISO level, and a CompareTo result of 0 means it
        ' equals Class8.
        Assert.IsType(Of ISO.ClassLevelIso14644_1)(cfgBack.ClassLevel)
        Assert.Equal(0, cfgBack.ClassLevel.CompareTo(ISO.ClassLevelIso14644_1.Class8))
        Assert.Equal(1, cfgBack.Locations.Count)
        Assert.NotNull(cfgBack.Locations.GetByLocationID(4))
        ' The original 0.5 µm size and the added 5.0 µm size are both reloaded.
        Assert.Equal(2, cfgBack.ParticleSizes.Count)

        ' Removal also clears the report's location rows and particle-size rows.
        Assert.True(StdReportServices.Items.Remove(cfg.StdReportID))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM particle_std_report_location WHERE std_report_id = " & cfg.StdReportID))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM particle_std_report_particle_size WHERE std_report_id = " & cfg.StdReportID))
    End Sub

    <Fact>
    Public Sub ReportDataReaderLoadsCountsSampleTimesAndVolumesOfTheLocation()
        Const iInstrument As Integer = 601, iLocation As Integer = 30
        Dim t1 As New Date(2024, 3, 1, 10, 0, 0)
        ' The instrument has to exist before data sets are written for it; it is registered with a
        ' flow of 1.0 in cubic feet per minute.
        Global.DortaTra.Database.Instrumentation.Devices.InstrumentServices.Items.Add(
            New Global.DortaTra.DataStructures.Instrumentation.Devices.ConfigInstrument(iInstrument, "APC", "Report APC", t1, 1.0F, UnitTypes.CubicFeetPerMinute))
        ' Counts, concentrations (as an instrument reporting them stores them) and sample times;
        ' the sample volume is derived.
        For Each sType As String In {"0.5", "C0.5", "STIM"}
            ' STIM gets the values 1 and 2 in minutes, and the two count types get 70 and 50; each
            ' type has points at t1 and at t1 + 2 min.
            Dim writer As New DataSetWriter With {.InstrumentID = iInstrument, .LocationID = iLocation, .InstrumentChannel = 1,
                                                  .DataType = New DataType(sType), .Units = If(sType = "STIM", UnitTypes.Minutes, UnitTypes.Count)}
            writer.WriteDataPoint(New DataPoint(If(sType = "STIM", 1, 70), t1, New Status(StatusBits.None)))
            writer.WriteDataPoint(New DataPoint(If(sType = "STIM", 2, 50), t1.AddMinutes(2), New Status(StatusBits.None)))
        Next
        ' A current-data entry declares the SVOL data set in ft³ without writing any point to it.
        DataSetServices.CurrentData.Add(New CurrentData(New ConfigDataSet(-1, iInstrument, iLocation, 1, New DataType("SVOL"), UnitTypes.FeetCubed, True)))

        Dim rdr As New StdReportDataReader With {.LocationID = iLocation, .ParticleSize = DataType.CreateAirborneParticleCountType(0.5)}
        ' Load returns False while no time range has been set.
        Assert.False(rdr.Load())
        ' The range from t1 − 1 min to t1 + 3 min covers both points.
        Assert.True(rdr.SetTimeRange(t1.AddMinutes(-1), t1.AddMinutes(3)))
        Assert.True(rdr.Load())
        Assert.True(rdr.HasData())
        ' Index 0 is the point at t1 and index 1 is the point at t1 + 2 min.
        Assert.Equal(70.0, rdr.NormalizedParticleDataSets(0)(0).Value)
        Assert.Equal(50.0, rdr.ParticleCountDataSets(0)(1).Value)
        Dim dsTime As DataSet = rdr.SampleTimeDataSets(0)
        ' The sample time is converted to minutes and compared to six decimals, because this test
        ' does not fix the units it is stored in.
        Assert.Equal(2.0, UnitServices.Convert(dsTime(1).Value, dsTime.Units, UnitTypes.Minutes), 6)
        ' The second volume is 2.0, which matches 2 min at the instrument's 1.0 ft³/min.
        Assert.Equal(2.0, rdr.SampleVolumeDataSets(0)(1).Value)
        ' A new location drops the counts with the other collections.
        rdr.LocationID = iLocation + 1
        Assert.Empty(rdr.ParticleCountDataSets)
        ' Location 31 has no data in the range, so Load returns False.
        Assert.False(rdr.Load())
    End Sub

End Class
