Imports System.IO
Imports Bribelio.DortaTra.Opc

''' <summary>
''' The encrypted config file the client writes beside itself and reads back at start, and the
''' item events that queue updates for the server.
''' </summary>
Public Class OpcServerConfigTests

    ''' <summary>
    ''' The writer and reader use this one file, so each test deletes it when it is done.
    ''' </summary>
    Private Shared ReadOnly s_sFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Constants.OpcServerConfigFileName)

    <Fact>
    Public Sub WriterThenReaderKeepsItemsValuesQualitiesAndWholeSecondTimeStamps()
        ' The 637 ms show the truncation checked below.
        Dim dtStamp As New DateTime(2024, 3, 5, 14, 7, 9, 637)
        Dim cfg As New ConfigOpcServer
        cfg.DA.Name = "DortaTra OPC"
        cfg.DA.ServerClassID = Guid.NewGuid()
        ' Handles 3, 7, 8 and 9 are not consecutive, and the values cover Double, Integer, Boolean
        ' and a string holding < > &. Each kind must come back with its own type.
        cfg.DA.Items.Add(New ConfigOpcDaItem(3, "LMS/Inputs/Location 001/Data", New OpcDaItemData(12.25, dtStamp, OpcDaItemQualities.Good.NonSpecific)))
        cfg.DA.Items.Add(New ConfigOpcDaItem(7, "LMS/Inputs/Location 001/Status/Number", New OpcDaItemData(-4, dtStamp, OpcDaItemQualities.Bad.CommunicationFailure)))
        cfg.DA.Items.Add(New ConfigOpcDaItem(8, "LMS/Inputs/Location 001/Status/Alarm/Triggered", New OpcDaItemData(True, dtStamp, OpcDaItemQualities.Uncertain.SubNormal)))
        cfg.DA.Items.Add(New ConfigOpcDaItem(9, "LMS/Inputs/Location 001/Short Name", New OpcDaItemData("Room <A> & B", dtStamp, OpcDaItemQualities.Good.LocalOverride)))

        Assert.True(OpcServerConfigWriter.Write(cfg))
        Dim cfgRead As ConfigOpcServer = OpcServerConfigReader.Read()

        Assert.NotNull(cfgRead)
        ' ServerID is never set here, so whatever ConfigOpcServer gives itself must survive the
        ' file.
        Assert.Equal(cfg.ServerID, cfgRead.ServerID)
        Assert.Equal(cfg.DA.ServerClassID, cfgRead.DA.ServerClassID)
        Assert.Equal("DortaTra OPC", cfgRead.DA.Name)
        Dim original = cfg.DA.Items.Cast(Of ConfigOpcDaItem)().ToList()
        Dim read = cfgRead.DA.Items.Cast(Of ConfigOpcDaItem)().ToList()
        ' The names are compared as sequences, so the reader must also keep the order in which
        ' items were added.
        Assert.Equal(original.Select(Function(i) i.Name), read.Select(Function(i) i.Name))
        For i As Integer = 0 To original.Count - 1
            Assert.Equal(original(i).Handle, read(i).Handle)
            Assert.Equal(original(i).Data.Value, read(i).Data.Value)
            Assert.Same(original(i).Data.ValueType.GetType(), read(i).Data.ValueType.GetType())
            ' Quality is compared with Equals, which checks the whole value, not just its status
            ' bits.
            Assert.True(original(i).Data.Quality.Equals(read(i).Data.Quality))
            ' The writer keeps whole seconds only.
            Assert.Equal(New DateTime(2024, 3, 5, 14, 7, 9), read(i).Data.TimeStamp)
        Next
        ' The highest handle read back is 9, so the next unique handle is 10.
        Assert.Equal(10, cfgRead.DA.Items.CreateUniqueHandle())

        File.Delete(s_sFilePath)
        ' With the file gone, Read gives Nothing rather than throwing.
        Assert.Null(OpcServerConfigReader.Read())
    End Sub

    <Fact>
    Public Sub FailedWriteKeepsTheSavedConfig()
        Dim cfg As New ConfigOpcServer
        cfg.DA.Items.Add(New ConfigOpcDaItem(1, "A", New OpcDaItemData(1, DateTime.Now, OpcDaItemQualities.Good.NonSpecific)))
        Assert.True(OpcServerConfigWriter.Write(cfg))
        ' An item with no data stops the serialization partway.
        Dim cfgBroken As New ConfigOpcServer
        cfgBroken.DA.Items.Add(New ConfigOpcDaItem(2, "B", Nothing))

        ' Write reports the failure as False. The read that follows still finds the earlier
        ' config, so the failed write did not replace the saved file.
        Assert.False(OpcServerConfigWriter.Write(cfgBroken))
        Dim cfgRead As ConfigOpcServer = OpcServerConfigReader.Read()

        Assert.NotNull(cfgRead)
        Assert.Equal(cfg.ServerID, cfgRead.ServerID)
        Assert.Equal({"A"}, cfgRead.DA.Items.Cast(Of ConfigOpcDaItem)().Select(Function(i) i.Name))
        File.Delete(s_sFilePath)
    End Sub

    <Fact>
    Public Sub ItemsRaiseAddedAndUpdatedThroughTheServerConfigAndClonesStayApart()
        Dim cfg As New ConfigOpcServer
        Dim events As New List(Of String)
        ' ConfigOpcServer passes on its DA item events as AddedDaItem and UpdatedDaItem.
        AddHandler cfg.AddedDaItem, Sub(s, e) events.Add("added " & e.Config.Handle)
        AddHandler cfg.UpdatedDaItem, Sub(s, e) events.Add("updated " & e.Config.Handle)

        Dim stamp As DateTime = DateTime.Now
        ' On an empty collection CreateUniqueHandle gives 0 + 1 = 1.
        Dim item As New ConfigOpcDaItem(cfg.DA.Items.CreateUniqueHandle(), "A", New OpcDaItemData(1, stamp, OpcDaItemQualities.Good.NonSpecific))
        cfg.DA.Items.Add(item)
        ' The clone is taken before the update and is built with CopyFrom, which raises no events.
        ' Only two events are expected, and the clone keeps value 1.
        Dim cfgClone As ConfigOpcServer = DirectCast(cfg.Clone(), ConfigOpcServer)
        ' Setting Data raises UpdatedItem through the server the item was added to.
        item.Data = New OpcDaItemData(2, stamp, OpcDaItemQualities.Good.NonSpecific)

        Assert.Equal({"added 1", "updated 1"}, events)
        Assert.Same(item, cfg.DA.Items("A"))
        Assert.Null(cfg.DA.Items("B"))
        Assert.Equal(1, cfgClone.DA.Items("A").Data.Value)
        ' The only handle is 1, so the next one is 2.
        Assert.Equal(2, cfg.DA.Items.CreateUniqueHandle())
    End Sub

End Class
