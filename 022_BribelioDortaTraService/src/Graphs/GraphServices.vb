Option Strict On
Option Explicit On
Option Infer Off
Imports DortaTra.Core
Imports DortaTra.DataStructures
Imports DortaTra.Database
Imports DortaTra.Database.DataSets

Namespace Graphs

  Public Class GraphServices

    Private Sub New()
      ' prevent this class from being instantiated 
      ' all methods and properties are shared/static...
    End Sub

    ''' <summary>
    ''' Runs once before any shared member is first used. Every later user change or removal reaches
    ''' the cached graphs through these handlers.
    ''' </summary>
    Shared Sub New()
      AddHandler Database.UserServices.ModifiedUser, AddressOf UserServices_ModifiedUser
      AddHandler Database.UserServices.RemovedUser, AddressOf UserServices_RemovedUser
    End Sub

    Public Shared Sub [Init]()

      ' TEMPORARY CODE
      ' Add the new columns to the existing table (if necessary)
      If Not Database.DatabaseServices.DB.Main.HasColumn("graph", "right_axis_scale") Then
        ' ALTER TABLE ADD fills existing rows with NULL in the new column. This is why the readers
        ' check IsDBNull for right_axis_scale, right_data_set_list_id, line_style and line_width.
        Database.DatabaseServices.DB.Main.SqlExecute("ALTER TABLE graph ADD right_axis_scale BYTE")
      End If
      If Not Database.DatabaseServices.DB.Main.HasColumn("graph", "right_data_set_list_id") Then
        Database.DatabaseServices.DB.Main.SqlExecute("ALTER TABLE graph ADD right_data_set_list_id INTEGER")
      End If
      If Not Database.DatabaseServices.DB.Main.HasColumn("graph_line", "line_style") Then
        Database.DatabaseServices.DB.Main.SqlExecute("ALTER TABLE graph_line ADD line_style BYTE")
      End If
      If Not Database.DatabaseServices.DB.Main.HasColumn("graph_line", "line_width") Then
        Database.DatabaseServices.DB.Main.SqlExecute("ALTER TABLE graph_line ADD line_width BYTE")
      End If

      ' reset to a new/empty collection of items
      m_colGraphs = New GraphCollection

      ' build sql statement
      Dim sSql As String = "SELECT id, owner_id, is_public, name, " & _
                           "show_instrument, show_location, show_channel, " & _
                           "duration_type, static_start_time, static_end_time, " & _
                           "rolling_duration, left_axis_scale, right_axis_scale, data_set_list_id, right_data_set_list_id " & _
                           "FROM graph ORDER BY name"

      ' execute sql statement
      Dim datReader As System.Data.IDataReader = Database.DatabaseServices.DB.Main.SqlSelect(sSql)
      ' On a failed select, the cache stays as the empty collection assigned above, so Items is
      ' empty rather than stale.
      If datReader Is Nothing Then Exit Sub                ' simple error check

      ' Graphs are collected into a separate collection that has no handlers attached. Adding them
      ' to m_colGraphs directly would fire m_colGraphs_AddingItem and INSERT every loaded row
      ' again. Once the collection is assigned to m_colGraphs below, later additions go through
      ' the handlers.
      Dim colNewGraphs As GraphCollection
      Dim cfgGraph As ConfigGraph
      Dim cfgAxis As ConfigGraphAxis
      Dim cfgDataSetList As ConfigDataSetList

      ' add items to the book & release the reader when done
      colNewGraphs = New GraphCollection
      If colNewGraphs IsNot Nothing Then

        While datReader.Read
          cfgGraph = New ConfigGraph
          If cfgGraph IsNot Nothing AndAlso cfgGraph.Axes IsNot Nothing Then

            ' populate the new graph
            cfgGraph.GraphID = datReader.GetInt32(0)
            cfgGraph.OwnerID = datReader.GetInt32(1)
            ' The flags are stored as bytes, and any nonzero value reads as True.
            cfgGraph.IsPublic = datReader.GetByte(2) <> 0
            cfgGraph.Name = datReader.GetString(3)
            cfgGraph.ShowInstrument = datReader.GetByte(4) <> 0
            cfgGraph.ShowLocation = datReader.GetByte(5) <> 0
            cfgGraph.ShowChannel = datReader.GetByte(6) <> 0
            cfgGraph.DurationType = CType(datReader.GetByte(7), Graphs.DurationType)
            cfgGraph.StartTime = datReader.GetDateTime(8)
            cfgGraph.EndTime = datReader.GetDateTime(9)
            ' The duration is stored as whole seconds, e.g. 172800 gives a 2-day TimeSpan. Update
            ' and insert write CInt(TotalSeconds), so fractional seconds are rounded away.
            cfgGraph.RollingDuration = New TimeSpan(0, 0, datReader.GetInt32(10))

            ' 2014-04-03 (update build 89) - add right y axis of data to graph
            cfgAxis = cfgGraph.Axes(Graphs.AxisPosition.Left)
            If cfgAxis IsNot Nothing Then
              ' DataSetListServices must already be loaded, or the lookup misses and the axis
              ' keeps its default list. data_set_list_id is read without a NULL check, so every
              ' graph row needs one.
              cfgDataSetList = DataSetListServices.Items(datReader.GetInt32(13))
              If cfgDataSetList Is Nothing Then cfgDataSetList = cfgAxis.DataSetList
              ' Sorting is done before the list is attached to the axis, so the axis sees its
              ' items already ordered.
              If cfgDataSetList IsNot Nothing AndAlso cfgDataSetList.Items IsNot Nothing Then cfgDataSetList.Items.Sort()

              cfgAxis.DataSetList = cfgDataSetList
              cfgAxis.Scale = CType(datReader.GetByte(11), Graphs.AxisScale)

              ' Loaded axes are flagged unmodified so that their defaults and read values are not
              ' taken as user edits.
              cfgAxis.IsNew = False
              cfgAxis.WasModified = False ' 2012-06-02 (build 71)
            End If
            cfgAxis = cfgGraph.Axes(Graphs.AxisPosition.Right)
            If cfgAxis IsNot Nothing Then
              ' For rows that have NULL in the right-axis columns, the right axis keeps the
              ' defaults set by ConfigGraph.
              If (datReader.IsDBNull(14) = False) Then
                cfgDataSetList = DataSetListServices.Items(datReader.GetInt32(14))
                If cfgDataSetList Is Nothing Then cfgDataSetList = cfgAxis.DataSetList
                If cfgDataSetList IsNot Nothing AndAlso cfgDataSetList.Items IsNot Nothing Then cfgDataSetList.Items.Sort()
                cfgAxis.DataSetList = cfgDataSetList
              End If
              If (datReader.IsDBNull(12) = False) Then
                cfgAxis.Scale = CType(datReader.GetByte(12), Graphs.AxisScale)
              End If

              ' Even when both right-axis columns are NULL, the axis is flagged as loaded and
              ' unmodified.
              cfgAxis.IsNew = False
              cfgAxis.WasModified = False ' 2012-06-02 (build 71)
            End If

            ' load reference lines, now do this...
            LoadLines(cfgGraph)

            ' mark it as unmodified since we just added it
            cfgGraph.IsNew = False
            cfgGraph.WasModified = False

            ' add it to the collection 
            colNewGraphs.Add(cfgGraph)

          End If

        End While

      End If
      datReader.Close()
      datReader.Dispose()

      ' replace the current collection with the new collection
      m_colGraphs = colNewGraphs

    End Sub

    ''' <summary>
    ''' Returns False if the graph is not cached, has no axes, has a Nothing axis or list, or if the
    ''' SQL cannot be built. Also returns False when the UPDATE affects no rows, because the
    ''' function then ends without a Return. The data set lists are saved first so that both ListIDs
    ''' exist before being written into the graph row.
    ''' </summary>
    Public Shared Function Update(iGraphID As Integer) As Boolean

      Dim cfgGraph As ConfigGraph
      Dim cfgGraphAxis As ConfigGraphAxis
      Dim cfgDataSetList As ConfigDataSetList

      Dim sSql As String

      cfgGraph = m_colGraphs.Item(iGraphID)
      If cfgGraph Is Nothing Then
        Return False    ' can't update an item that doesn't exist
      ElseIf cfgGraph.Axes Is Nothing Then
        Return False    ' can't update an item that doesn't have axes... no axes -> can't have lines -> no d's (d'oh!)
      Else

        ' 2014-04-03 (update build 89) - add right y axis of data to graph
        ' before updating ourselves, make sure our DataSetList items are added and/or updated
        Try
          For Each cfgGraphAxis In cfgGraph.Axes
            ' These returns happen before anything of the graph row is written. An exception from
            ' the data set list save is logged, and the update stops without writing the graph row.
            If cfgGraphAxis Is Nothing Then Return False
            cfgDataSetList = cfgGraphAxis.DataSetList
            If cfgDataSetList Is Nothing Then Return False
            If Not DataSetListServices.Items.Contains(cfgDataSetList.ListID) Then
              DataSetListServices.Items.Add(cfgDataSetList)
            ElseIf cfgDataSetList.WasModified OrElse cfgDataSetList.RemovedItems.Count > 0 Then
              DataSetListServices.Update(cfgDataSetList.ListID)
            End If
          Next
        Catch ex As Exception
          Logging.DiagnosticServices.Log(ex)
          Return False
        End Try

        ' build the sql update statement
        Try
          ' A Nothing axis or DataSetList throws while the string is built. That exception is
          ' logged and no SQL runs.
          sSql = "UPDATE graph SET" & _
                 " owner_id = " & cfgGraph.OwnerID.ToString & "," & _
                 " is_public = " & Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgGraph.IsPublic) & "," & _
                 " name = " & Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgGraph.Name) & "," & _
                 " show_instrument = " & Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgGraph.ShowInstrument) & "," & _
                 " show_location = " & Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgGraph.ShowLocation) & "," & _
                 " show_channel = " & Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgGraph.ShowChannel) & "," & _
                 " duration_type = " & CInt(cfgGraph.DurationType).ToString & "," & _
                 " static_start_time = " & Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgGraph.StartTime) & "," & _
                 " static_end_time = " & Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgGraph.EndTime) & "," & _
                 " rolling_duration = " & CInt(cfgGraph.RollingDuration.TotalSeconds).ToString & "," & _
                 " left_axis_scale = " & CInt(cfgGraph.Axes(Graphs.AxisPosition.Left).Scale).ToString & "," & _
                 " right_axis_scale = " & CInt(cfgGraph.Axes(Graphs.AxisPosition.Right).Scale).ToString & "," & _
                 " data_set_list_id = " & cfgGraph.Axes(Graphs.AxisPosition.Left).DataSetList.ListID.ToString & "," & _
                 " right_data_set_list_id = " & cfgGraph.Axes(Graphs.AxisPosition.Right).DataSetList.ListID.ToString & _
                 " WHERE" & _
                 " id = " & cfgGraph.GraphID.ToString

        Catch ex As Exception
          Logging.DiagnosticServices.Log(ex)
          Return False
        End Try

        ' try to update the item to the database
        If Database.DatabaseServices.DB.Main.SqlExecute(sSql) > 0 Then

          ' save data set items (since we just saved the axis, we should have data set list ids to use as foreign keys
          SaveLines(cfgGraph)

          ' mark it as unmodified since we just saved it
          cfgGraph.IsNew = False
          ' The flags are cleared and ModifiedGraph is raised only when a row was actually
          ' updated. On failure the graph stays flagged as modified.
          cfgGraph.WasModified = False

          ' 2014-04-03 (update build 89) - add right y axis of data to graph
          ' also need to save the axes...
          For Each cfgGraphAxis In cfgGraph.Axes
            If cfgGraphAxis Is Nothing = False Then
              cfgGraphAxis.IsNew = False
              cfgGraphAxis.WasModified = False
            End If
          Next

          ' notify any listeners that we modified an item...
          RaiseEvent ModifiedGraph(Nothing, New EventArgsGraph(cfgGraph))
          ' ModifiedGraph passes Nothing as sender since the class is only shared.
          Return True

        End If

      End If

    End Function

    ''' <summary>
    ''' This is the live cache. Adding to it inserts into the database and removing from it deletes.
    ''' Init replaces the instance, so references taken before Init point at the old collection.
    ''' </summary>
    Public Shared ReadOnly Property Items() As GraphCollection
      Get
        Return m_colGraphs
      End Get
    End Property

    Public Shared Function BuildUniqueName(cfgGraph As ConfigGraph) As String

      If cfgGraph Is Nothing Then
        Return String.Empty
      Else
        Return BuildUniqueName(cfgGraph.Name, cfgGraph.OwnerID)
      End If

    End Function

    ''' <summary>
    ''' The result is owner full name, colon, space, graph name. For example, "Lab User" and "Flow"
    ''' give "Lab User: Flow". Returns an empty string for an unknown owner, a Nothing or empty
    ''' graph name, or an empty owner name.
    ''' </summary>
    Public Shared Function BuildUniqueName(sGraphName As String, iOwnerID As Integer) As String

      Dim cfgUserOwner As Security.ConfigUser
      Dim sOwnerName As String

      cfgUserOwner = Database.UserServices.Items.Item(iOwnerID)
      If cfgUserOwner Is Nothing Then
        Return String.Empty ' ignore invalid user id (user doesn't exist)
      ElseIf sGraphName Is Nothing Then
        Return String.Empty ' invalid name
      ElseIf sGraphName.Length <= 0 Then
        Return String.Empty ' invalid name
      Else
        sOwnerName = cfgUserOwner.NameFull
        If sOwnerName.Length <= 0 Then
          Return String.Empty ' invalid user name
        Else
          Return sOwnerName & ": " & sGraphName ' combine to form unique graph name
        End If
      End If

    End Function

    ''' <summary>
    ''' The comparison is case-insensitive and made on the full name. Two owners with the same
    ''' NameFull therefore cannot both use the same graph name. iIgnoreGraphID lets a graph keep its
    ''' own name when renamed.
    ''' </summary>
    Public Shared Function IsNameUnique(sGraphName As String, iOwnerID As Integer, iIgnoreGraphID As Integer) As Boolean

      ' If the owner is unknown or the name empty, sName is empty. It then matches any other graph
      ' whose full name also builds empty.
      Dim sName As String = BuildUniqueName(sGraphName, iOwnerID).ToLower
      For Each cfgGraph As ConfigGraph In Items
        If cfgGraph IsNot Nothing Then
          If iIgnoreGraphID <> cfgGraph.GraphID Then
            ' create fully qualified name for testing - includes owner name and graph name
            If BuildUniqueName(cfgGraph).ToLower.Equals(sName) Then
              Return False ' if we find a match, return failure...
            End If
          End If
        End If
      Next

      ' if we made it this far, no duplicates were found so the name is unique to this user
      Return True

    End Function

    ' add this code to convert the string into readable text
    Public Shared Function GetDurationTypeName(iType As DurationType) As String

      ' Unknown values return an empty string, which then appears as such in log messages.
      Select Case iType
        Case DurationType.Static : Return Strings.GraphDurationStatic
        Case DurationType.Rolling : Return Strings.GraphDurationRolling
        Case Else : Return String.Empty
      End Select

    End Function

    ' add this code to convert the string into readable text
    Public Shared Function GetAxisPositionName(iAxis As AxisPosition) As String

      Select Case iAxis
        Case AxisPosition.Left : Return Strings.GraphLeftYAxis
        Case AxisPosition.Right : Return Strings.GraphRightYAxis
        Case Else : Return String.Empty
      End Select

    End Function

    ' add this code to convert the string into readable text
    Public Shared Function GetAxisScaleName(iScale As AxisScale) As String

      Select Case iScale
        Case AxisScale.Linear : Return Strings.GraphAxisScaleLinear
        Case AxisScale.Log : Return Strings.GraphAxisScaleLog
        Case Else : Return String.Empty
      End Select

    End Function

    ' 2012-08-02 (build 76) - add line style support
    ' add this code to convert the string into readable text
    Public Shared Function GetLineStyleName(iLineStyle As System.Drawing.Drawing2D.DashStyle) As String

      Select Case iLineStyle
        Case Drawing.Drawing2D.DashStyle.Solid : Return Strings.GraphLineStyleSolid
        Case Drawing.Drawing2D.DashStyle.Dash : Return Strings.GraphLineStyleDashed
        Case Drawing.Drawing2D.DashStyle.Dot : Return Strings.GraphLineStyleDotted
        Case Drawing.Drawing2D.DashStyle.DashDot : Return Strings.GraphLineStyleDashDot
        Case Drawing.Drawing2D.DashStyle.DashDotDot : Return Strings.GraphLineStyleDashDotDot
        Case Else : Return String.Empty
      End Select

    End Function

    ''' <summary>
    ''' Writes one Modify log entry per changed setting. Nothing is logged if either graph is
    ''' Nothing, the ids differ, either owner is unknown, or the new name cannot be built.
    ''' </summary>
    Public Shared Sub LogChanges(cfgGraphNew As ConfigGraph, cfgGraphOld As ConfigGraph)

      Dim sMsg As String
      Dim sName As String
      Dim sFormat1 As String
      Dim sFormat2 As String
      Dim cfgUserOwner As Security.ConfigUser
      Dim cfgUserOld As Security.ConfigUser
      Dim cfgAxisNew As ConfigGraphAxis
      Dim cfgAxisOld As ConfigGraphAxis
      Dim cfgLineNew As ConfigGraphLine
      Dim cfgLineOld As ConfigGraphLine
      Dim cfgSetsNew As ConfigDataSetList
      Dim cfgSetsOld As ConfigDataSetList
      Dim cfgItemNew As ConfigDataSetListItem
      Dim cfgItemOld As ConfigDataSetListItem
      Dim iItem As Integer
      Dim iSetID As Integer
      Dim iSetOrder As Short
      Dim dateStartTime As DateTime
      Dim timeSpanOldDur As TimeSpan
      Dim timeSpanNewDur As TimeSpan
      Dim timeSpanOldDays As TimeSpan
      Dim timeSpanNewDays As TimeSpan
      Dim iDays As Integer

      ' check for invalid arguments
      If cfgGraphNew Is Nothing Then Exit Sub
      If cfgGraphOld Is Nothing Then Exit Sub
      If cfgGraphNew.GraphID <> cfgGraphOld.GraphID Then Exit Sub

      ' get owner objects
      cfgUserOwner = Database.UserServices.Items.Item(cfgGraphNew.OwnerID)
      cfgUserOld = Database.UserServices.Items.Item(cfgGraphOld.OwnerID)
      If cfgUserOwner Is Nothing Then Exit Sub
      If cfgUserOld Is Nothing Then Exit Sub

      ' get change name
      sName = BuildUniqueName(cfgGraphNew)
      If sName.Length <= 0 Then Exit Sub

      ' test each field for change
      If Not cfgGraphNew.Name.Equals(cfgGraphOld.Name) Then
        sFormat1 = Strings.LogGraphNameChanged
        sMsg = String.Format(sFormat1, BuildUniqueName(cfgGraphOld), sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      If cfgGraphNew.OwnerID <> cfgGraphOld.OwnerID Then
        sFormat1 = Strings.LogGraphOwnerChanged
        sMsg = String.Format(sFormat1, cfgUserOld.NameFull, cfgUserOwner.NameFull, sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      If cfgGraphNew.IsPublic <> cfgGraphOld.IsPublic Then
        sFormat1 = Strings.LogGraphPublicAccessChanged
        ' Passes 1 or -1 rather than the Boolean. How each one is shown is up to the format text
        ' in Strings.
        sMsg = String.Format(sFormat1, Eval.IIf(cfgGraphNew.IsPublic, 1, -1), sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      If cfgGraphNew.ShowInstrument <> cfgGraphOld.ShowInstrument Then
        sFormat1 = Strings.LogGraphShowInstrumentChanged
        sMsg = String.Format(sFormat1, Eval.IIf(cfgGraphNew.ShowInstrument, 1, -1), sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      If cfgGraphNew.ShowLocation <> cfgGraphOld.ShowLocation Then
        sFormat1 = Strings.LogGraphShowLocationChanged
        sMsg = String.Format(sFormat1, Eval.IIf(cfgGraphNew.ShowLocation, 1, -1), sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      If cfgGraphNew.ShowChannel <> cfgGraphOld.ShowChannel Then
        sFormat1 = Strings.LogGraphShowChannelChanged
        sMsg = String.Format(sFormat1, Eval.IIf(cfgGraphNew.ShowChannel, 1, -1), sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      If cfgGraphNew.DurationType <> cfgGraphOld.DurationType Then
        sFormat1 = Strings.LogGraphDurationTypeChanged
        sMsg = String.Format(sFormat1, GetDurationTypeName(cfgGraphOld.DurationType), GetDurationTypeName(cfgGraphNew.DurationType), sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      ' dateStartTime is reused below for the end time.
      dateStartTime = cfgGraphNew.StartTime
      If dateStartTime.Equals(cfgGraphOld.StartTime) = False Then
        ' The culture's short date is combined with fixed 24-hour time plus seconds, whatever the
        ' culture's own time pattern is.
        sFormat1 = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & _
                   " HH:mm:ss"
        sFormat2 = Strings.LogGraphStartTimeChanged
        sMsg = String.Format(sFormat2, cfgGraphOld.StartTime.ToString(sFormat1), cfgGraphNew.StartTime.ToString(sFormat1), sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      dateStartTime = cfgGraphNew.EndTime
      If dateStartTime.Equals(cfgGraphOld.EndTime) = False Then
        sFormat1 = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & _
                   " HH:mm:ss"
        sFormat2 = Strings.LogGraphEndTimeChanged
        sMsg = String.Format(sFormat2, cfgGraphOld.EndTime.ToString(sFormat1), cfgGraphNew.EndTime.ToString(sFormat1), sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      If System.TimeSpan.Equals(cfgGraphNew.RollingDuration, cfgGraphOld.RollingDuration) = False Then
        ' 2013-09-26 (update build 84) - support durations > 24 hours (such as 2 day rolling durations)
        ' format string if more than 24 hours (days zero based)
        timeSpanOldDays = New TimeSpan(cfgGraphOld.RollingDuration.Days, 0, 0, 0)
        timeSpanNewDays = New TimeSpan(cfgGraphNew.RollingDuration.Days, 0, 0, 0)
        timeSpanOldDur = cfgGraphOld.RollingDuration.Subtract(timeSpanOldDays)
        timeSpanNewDur = cfgGraphNew.RollingDuration.Subtract(timeSpanNewDays)
        iDays = cfgGraphOld.RollingDuration.Days
        sFormat1 = Strings.LogGraphRollingDurationChanged
        sMsg = String.Format(sFormat1, iDays.ToString("0"), timeSpanOldDur.ToString, cfgGraphNew.RollingDuration.Days.ToString("0"), timeSpanNewDur.ToString, sName)
        Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
      End If
      For Each cfgAxisNew In cfgGraphNew.Axes
        If cfgAxisNew IsNot Nothing Then
          ' Axes are matched by Position, not by their order in the collection.
          cfgAxisOld = cfgGraphOld.Axes(cfgAxisNew.Position)
          If cfgAxisOld IsNot Nothing Then


            ' 2014-04-03 (update build 89) - add right y axis of data to graph
            If cfgAxisNew.Scale <> cfgAxisOld.Scale Then
              sFormat1 = Strings.LogGraphAxisScaleChanged
              sMsg = String.Format(sFormat1, GetAxisPositionName(cfgAxisNew.Position), GetAxisScaleName(cfgAxisOld.Scale), GetAxisScaleName(cfgAxisNew.Scale), sName)
              Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
            End If

            ' 2014-04-03 (update build 89) - add right y axis of data to graph
            cfgSetsNew = cfgAxisNew.DataSetList
            cfgSetsOld = cfgAxisOld.DataSetList
            ' Data set additions, removals and moves are only logged when both lists and their
            ' Items exist.
            If cfgSetsNew IsNot Nothing AndAlso cfgSetsOld IsNot Nothing AndAlso cfgSetsNew.Items IsNot Nothing AndAlso cfgSetsOld.Items IsNot Nothing Then

              ' find added datasets (in new list but not present in old list)
              For iItem = 0 To cfgSetsNew.Items.Count - 1
                cfgItemNew = cfgSetsNew.Items.Item(iItem)
                If cfgItemNew IsNot Nothing Then
                  iSetID = cfgItemNew.DataSetID
                  cfgItemOld = cfgSetsOld.Items.GetByDataSetID(iSetID)
                  If cfgItemOld Is Nothing Then
                    sFormat1 = Strings.LogGraphAddedDataSet
                    ' DataOrder is zero-based and logged one-based, so order 0 appears as 1.
                    sMsg = String.Format(sFormat1, DataSetServices.Items(cfgItemNew.DataSetID), GetAxisPositionName(cfgAxisNew.Position), (cfgItemNew.DataOrder + 1S).ToString, sName)
                    Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
                  End If
                End If
              Next

              ' find removed datasets (in old list but not present in new list)
              For iItem = 0 To cfgSetsOld.Items.Count - 1
                cfgItemOld = cfgSetsOld.Items.Item(iItem)
                If cfgItemOld IsNot Nothing Then
                  iSetID = cfgItemOld.DataSetID
                  cfgItemNew = cfgSetsNew.Items.GetByDataSetID(iSetID)
                  If cfgItemNew Is Nothing Then
                    sFormat1 = Strings.LogGraphRemovedDataSet
                    sMsg = String.Format(sFormat1, DataSetServices.Items(cfgItemOld.DataSetID), GetAxisPositionName(cfgAxisNew.Position), sName)
                    Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
                  End If
                End If
              Next


              ' find items that exist in both lists...
              For iItem = 0 To cfgSetsNew.Items.Count - 1
                cfgItemNew = cfgSetsNew.Items.Item(iItem)
                If cfgItemNew IsNot Nothing Then
                  iSetID = cfgItemNew.DataSetID
                  iSetOrder = cfgItemNew.DataOrder
                  cfgItemOld = cfgSetsOld.Items.GetByDataSetID(iSetID)
                  If cfgItemOld IsNot Nothing Then
                    If iSetOrder <> cfgItemOld.DataOrder Then
                      sFormat1 = Strings.LogGraphMovedDataSet
                      sMsg = String.Format(sFormat1, GetAxisPositionName(cfgAxisNew.Position), DataSetServices.Items(iSetID), cfgItemOld.DataOrder + 1S, iSetOrder + 1S, sName)
                      Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
                    End If
                  End If
                End If
              Next
            End If

            ' test reference lines...
            For Each cfgLineNew In cfgAxisNew.ControlLines
              If cfgLineNew IsNot Nothing Then
                ' Lines are matched by LineType within the same axis. A line with no counterpart
                ' of that type in the old axis produces no entry.
                cfgLineOld = cfgAxisOld.ControlLines.Item(cfgLineNew.LineType)
                If cfgLineOld IsNot Nothing Then
                  If cfgLineNew.Visible <> cfgLineOld.Visible Then
                    sFormat1 = Strings.LogGraphLineEnableChanged
                    sMsg = String.Format(sFormat1, Eval.IIf(cfgLineNew.Visible, 1, -1), GetAxisPositionName(cfgAxisNew.Position), cfgLineNew.Name, sName)
                    Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
                  End If
                  If cfgLineNew.LineValue <> cfgLineOld.LineValue Then
                    sFormat1 = Strings.LogGraphLineValueChanged
                    sMsg = String.Format(sFormat1, GetAxisPositionName(cfgAxisNew.Position), cfgLineNew.Name, cfgLineOld.LineValue, cfgLineNew.LineValue, sName)
                    Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
                  End If
                  If cfgLineNew.LineStyle <> cfgLineOld.LineStyle Then
                    sFormat1 = Strings.LogGraphLineStyleChanged
                    sMsg = String.Format(sFormat1, GetAxisPositionName(cfgAxisNew.Position), cfgLineNew.Name, GetLineStyleName(cfgLineOld.LineStyle), GetLineStyleName(cfgLineNew.LineStyle), sName)
                    Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
                  End If
                  If cfgLineNew.LineWidth <> cfgLineOld.LineWidth Then
                    sFormat1 = Strings.LogGraphLineWidthChanged
                    sMsg = String.Format(sFormat1, GetAxisPositionName(cfgAxisNew.Position), cfgLineNew.Name, cfgLineOld.LineWidth.ToString, cfgLineNew.LineWidth.ToString, sName)
                    Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
                  End If
                End If
              End If
            Next


          End If
        End If
      Next

    End Sub

    ''' <summary>
    ''' Clears the lines on every axis first so a reload does not duplicate them. An exception while
    ''' reading a row is logged, that row is skipped, and the loop continues.
    ''' </summary>
    Private Shared Function LoadLines(cfgGraph As ConfigGraph) As Boolean

      Dim cfgLine As ConfigGraphLine
      Dim cfgAxis As ConfigGraphAxis

      ' validate
      If cfgGraph Is Nothing Then Return False
      If cfgGraph.Axes Is Nothing Then Return False

      ' reset all summary reference lines
      For Each cfgAxis In cfgGraph.Axes
        If cfgAxis IsNot Nothing AndAlso cfgAxis.ControlLines IsNot Nothing Then
          cfgAxis.ControlLines.Clear()
        End If
      Next

      ' build sql statement
      Dim sSql As String = "SELECT id, enable, axis, type, line_style, line_width, line_value, param1 FROM graph_line WHERE graph_id = " & cfgGraph.GraphID.ToString

      ' execute sql statement
      Dim datReader As System.Data.IDataReader = Database.DatabaseServices.DB.Main.SqlSelect(sSql)
      If datReader Is Nothing Then Return False    ' simple error check

      While datReader.Read
        Try
          cfgLine = New ConfigGraphLine
          If cfgLine IsNot Nothing Then

            cfgLine.ID = datReader.GetInt32(0)
            cfgLine.GraphID = cfgGraph.GraphID
            cfgLine.Visible = datReader.GetByte(1) <> 0
            cfgLine.Axis = CType(datReader.GetByte(2), Graphs.AxisPosition)
            cfgLine.LineType = CType(datReader.GetInt16(3), Graphs.ControlLineType)

            ' 2012-08-07 (build 77) - line style only copied if not null
            ' 2012-08-02 (build 76) - add line style support with default values for current lines
            If datReader.IsDBNull(4) = False Then
              cfgLine.LineStyle = CType(datReader.GetByte(4), Drawing.Drawing2D.DashStyle)
            End If
            ' 2012-08-07 (build 77) - line style only copied if not null
            If datReader.IsDBNull(5) = False Then
              cfgLine.LineWidth = datReader.GetByte(5)
            End If

            cfgLine.LineValue = datReader.GetDouble(6)
            cfgLine.Param1 = datReader.GetString(7).Trim

            cfgAxis = cfgGraph.Axes(cfgLine.Axis)
            If cfgAxis IsNot Nothing AndAlso cfgAxis.ControlLines IsNot Nothing Then
              cfgAxis.ControlLines.Add(cfgLine)
            End If

            ' mark it as unmodified since we just added it
            cfgLine.IsNew = False
            cfgLine.WasModified = False

          End If
        Catch ex As Exception
          Logging.DiagnosticServices.Log(ex)
        End Try
      End While

      datReader.Close()
      datReader.Dispose()
      Return True

    End Function

    ''' <summary>
    ''' Deletes database lines no longer on any axis, then inserts the new lines and updates the
    ''' modified ones. Unchanged lines are not written.
    ''' </summary>
    Private Shared Function SaveLines(cfgGraph As ConfigGraph) As Boolean

      Dim cfgAxis As ConfigGraphAxis
      Dim cfgLine As ConfigGraphLine
      Dim sSql As String
      Dim datReader As System.Data.IDataReader
      Dim iLineID As Integer
      Dim bFound As Boolean

      ' validate
      If cfgGraph Is Nothing Then Return False
      If cfgGraph.Axes Is Nothing Then Return False

      ' first, purge any lines from the database that don't exist anymore
      sSql = "SELECT id FROM graph_line WHERE graph_id = " & cfgGraph.GraphID.ToString
      datReader = Database.DatabaseServices.DB.Main.SqlSelect(sSql)
      If datReader IsNot Nothing Then
        While datReader.Read
          ' check each id in the database to make sure it still exists in this graph
          iLineID = datReader.GetInt32(0)
          bFound = False
          For Each cfgAxis In cfgGraph.Axes
            If cfgAxis IsNot Nothing AndAlso cfgAxis.ControlLines IsNot Nothing Then
              If True = cfgAxis.ControlLines.Contains(iLineID) Then
                bFound = True
                Exit For
              End If
            End If
          Next
          ' if it still exists, don't do anything, if it isn't found, delete it...
          If bFound = False Then
            sSql = "DELETE FROM graph_line WHERE id = " & iLineID.ToString
            Database.DatabaseServices.DB.Main.SqlExecute(sSql)
          End If
        End While
        datReader.Close()
        datReader.Dispose()
      End If

      ' loop through each line to save them
      For Each cfgAxis In cfgGraph.Axes
        If cfgAxis IsNot Nothing AndAlso cfgAxis.ControlLines IsNot Nothing Then
          For Each cfgLine In cfgAxis.ControlLines
            If cfgLine IsNot Nothing Then
              ' Inserts and updates write the line's own GraphID, so it must already equal the
              ' graph's id.
              If cfgLine.IsNew = True Then
                ' insert line...
                sSql = "INSERT INTO graph_line " & _
                       "(graph_id, enable, axis, type, line_style, line_width, line_value, param1) " & _
                       "VALUES (" & _
                       cfgLine.GraphID.ToString & ", " & _
                       Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgLine.Visible) & ", " & _
                       CInt(cfgLine.Axis).ToString & ", " & _
                       CInt(cfgLine.LineType).ToString & ", " & _
                       CInt(cfgLine.LineStyle).ToString & ", " & _
                       cfgLine.LineWidth.ToString & ", " & _
                       Database.DatabaseServices.DB.Main.Convert.FloatToSql(cfgLine.LineValue) & ", " & _
                       Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgLine.Param1) & ")"
                Database.DatabaseServices.DB.Main.SqlExecute(sSql)
                ' The new row's id is read back by graph, type and axis, so each axis may hold
                ' only one line of a given type. Stale rows were purged above, so this lookup
                ' returns the new row and not a removed line of the same type.
                sSql = "SELECT id FROM graph_line WHERE graph_id = " & cfgLine.GraphID.ToString & " AND type = " & CInt(cfgLine.LineType).ToString & " AND axis = " & CInt(cfgLine.Axis).ToString
                datReader = Database.DatabaseServices.DB.Main.SqlSelect(sSql)
                If datReader IsNot Nothing Then
                  If datReader.Read Then
                    cfgLine.ID = datReader.GetInt32(0)
                  End If
                  datReader.Close()
                  datReader.Dispose()
                End If
              ElseIf cfgLine.WasModified = True Then
                ' update line...
                sSql = "UPDATE graph_line SET" & _
                       " graph_id = " & cfgLine.GraphID.ToString & "," & _
                       " enable = " & Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgLine.Visible) & "," & _
                       " axis = " & CInt(cfgLine.Axis).ToString & "," & _
                       " type = " & CInt(cfgLine.LineType).ToString & "," & _
                       " line_style = " & CInt(cfgLine.LineStyle).ToString & "," & _
                       " line_width = " & cfgLine.LineWidth.ToString & "," & _
                       " line_value = " & Database.DatabaseServices.DB.Main.Convert.FloatToSql(cfgLine.LineValue) & "," & _
                       " param1 = " & Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgLine.Param1) & _
                       " WHERE" & _
                       " id = " & cfgLine.ID.ToString
                Database.DatabaseServices.DB.Main.SqlExecute(sSql)
              End If

              ' mark it as unmodified since we just saved it
              cfgLine.IsNew = False
              cfgLine.WasModified = False

            End If
          Next
        End If
      Next

      Return True

    End Function

    ''' <summary>
    ''' Because this field is WithEvents, the Handles clauses follow whatever instance it holds.
    ''' Each assignment in Init moves the database-writing handlers onto that new collection. The
    ''' initial instance means Items is never Nothing before Init runs.
    ''' </summary>
    Private Shared WithEvents m_colGraphs As GraphCollection = New GraphCollection

    Public Shared Event AddedGraph As EventHandler(Of EventArgsGraph)
    ''' <summary>
    ''' Adding a graph to Items is what inserts it into the database. The data set lists are saved
    ''' first so their ListIDs can be stored as foreign keys.
    ''' </summary>
    Private Shared Sub m_colGraphs_AddingItem(sender As Object, e As EventArgsGraph) Handles m_colGraphs.AddingItem

      Dim cfgGraph As ConfigGraph
      Dim cfgAxis As ConfigGraphAxis
      Dim cfgDataSetList As ConfigDataSetList
      Dim sSql As String
      Dim datReader As System.Data.IDataReader

      ' validate
      If e Is Nothing Then Exit Sub
      cfgGraph = e.Graph
      If cfgGraph Is Nothing Then Exit Sub
      If cfgGraph.Axes Is Nothing Then Exit Sub

      ' 2014-04-03 (update build 89) - add right y axis of data to graph
      ' before inserting ourselves, make sure our DataSetList items are added and/or updated
      Try
        For Each cfgAxis In cfgGraph.Axes
          If cfgAxis IsNot Nothing Then
            cfgDataSetList = cfgAxis.DataSetList
            If cfgDataSetList IsNot Nothing Then
              If Not DataSetListServices.Items.Contains(cfgDataSetList.ListID) Then
                DataSetListServices.Items.Add(cfgDataSetList)
              ElseIf cfgDataSetList.WasModified OrElse cfgDataSetList.RemovedItems.Count > 0 Then
                DataSetListServices.Update(cfgDataSetList.ListID)
              End If
            End If
          End If
        Next
      Catch ex As Exception
        Logging.DiagnosticServices.Log(ex)
      End Try

      ' process the values before adding to the database...
      ' build the sql insert statement
      Try
        sSql = "INSERT INTO graph (" & _
               "owner_id, " & _
               "is_public, " & _
               "name, " & _
               "show_instrument, " & _
               "show_location, " & _
               "show_channel, " & _
               "duration_type, " & _
               "static_start_time, " & _
               "static_end_time, " & _
               "rolling_duration, " & _
               "left_axis_scale, " & _
               "right_axis_scale, " & _
               "data_set_list_id, " & _
               "right_data_set_list_id) " & _
               "VALUES (" & _
               cfgGraph.OwnerID.ToString & ", " & _
               Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgGraph.IsPublic) & ", " & _
               Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgGraph.Name) & ", " & _
               Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgGraph.ShowInstrument) & ", " & _
               Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgGraph.ShowLocation) & ", " & _
               Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgGraph.ShowChannel) & ", " & _
               CInt(cfgGraph.DurationType).ToString & ", " & _
               Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgGraph.StartTime) & ", " & _
               Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgGraph.EndTime) & ", " & _
               CInt(cfgGraph.RollingDuration.TotalSeconds).ToString & ", " & _
               CInt(cfgGraph.Axes(Graphs.AxisPosition.Left).Scale).ToString & ", " & _
               CInt(cfgGraph.Axes(Graphs.AxisPosition.Right).Scale).ToString & ", " & _
               cfgGraph.Axes(Graphs.AxisPosition.Left).DataSetList.ListID.ToString & ", " & _
               cfgGraph.Axes(Graphs.AxisPosition.Right).DataSetList.ListID.ToString & ")"
      Catch ex As Exception
        Logging.DiagnosticServices.Log(ex)
        ' When the insert SQL cannot be built, the graph is not written and its flags stay set.
        Exit Sub
      End Try

      ' try to add the item to the database
      If Database.DatabaseServices.DB.Main.SqlExecute(sSql) > 0 Then

        ' query newly added row to get id value (hack since we want to avoid separate method/property in IDataReader interface)
        sSql = "SELECT id FROM graph WHERE owner_id = " & cfgGraph.OwnerID.ToString & " AND name = " & Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgGraph.Name)
        datReader = Database.DatabaseServices.DB.Main.SqlSelect(sSql)
        If datReader IsNot Nothing Then
          If datReader.Read Then
            cfgGraph.GraphID = datReader.GetInt32(0)
          End If
          datReader.Close()
          datReader.Dispose()
        End If

        ' save data set items (since we just saved the axis, we should have data set list ids to use as foreign keys
        SaveLines(cfgGraph)

        ' mark it as unmodified since we just saved it
        cfgGraph.IsNew = False
        cfgGraph.WasModified = False

        ' 2014-04-03 (update build 89) - add right y axis of data to graph
        ' also need to save the axes...
        For Each cfgAxis In cfgGraph.Axes
          If cfgAxis Is Nothing = False Then
            cfgAxis.IsNew = False
            cfgAxis.WasModified = False
          End If
        Next

      End If

    End Sub
    ''' <summary>
    ''' Forwards the collection event to shared listeners. The sender is Nothing because this class
    ''' has no instance.
    ''' </summary>
    Private Shared Sub m_colGraphs_AddedItem(sender As Object, e As EventArgsGraph) Handles m_colGraphs.AddedItem
      RaiseEvent AddedGraph(Nothing, e)
    End Sub

    ' notifies all listeners when a graph has been modified
    Public Shared Event ModifiedGraph As EventHandler(Of EventArgsGraph)

    ' notifies all listeners when a graph has been removed
    Public Shared Event RemovedGraph As EventHandler(Of EventArgsGraph)
    ''' <summary>
    ''' The data set lists belong to the graph, so they are removed with it. Lines are deleted by
    ''' graph_id, which covers lines not yet loaded into memory.
    ''' </summary>
    Private Shared Sub m_colGraphs_RemovedItem(sender As Object, e As EventArgsGraph) Handles m_colGraphs.RemovedItem

      Dim cfgGraph As ConfigGraph
      Dim cfgAxis As ConfigGraphAxis
      Dim sSql As String

      If e Is Nothing Then Exit Sub

      ' 2014-04-03 (update build 89) - add right y axis of data to graph
      ' before removing ourselves, make sure our DataSetList items are also removed
      cfgGraph = e.Graph
      If cfgGraph Is Nothing = False Then

        ' before removing ourselves, make sure our DataSetList items are also removed
        If cfgGraph.Axes Is Nothing = False Then
          For Each cfgAxis In cfgGraph.Axes
            If cfgAxis Is Nothing = False AndAlso cfgAxis.DataSetList IsNot Nothing Then
              DataSetListServices.Items.Remove(cfgAxis.DataSetList.ListID)
            End If
          Next
        End If

        ' delete from graph database
        sSql = "DELETE FROM graph WHERE id = " & cfgGraph.GraphID.ToString
        Database.DatabaseServices.DB.Main.SqlExecute(sSql)

        ' delete from graph_line table
        sSql = "DELETE FROM graph_line WHERE graph_id = " & cfgGraph.GraphID.ToString
        Database.DatabaseServices.DB.Main.SqlExecute(sSql)

        ' notify other components
        RaiseEvent RemovedGraph(Nothing, e)

      End If

    End Sub

    ''' <summary>
    ''' An owner's NameFull is part of every name built by BuildUniqueName. ModifiedGraph is
    ''' therefore raised for all graphs, not only those the user owns.
    ''' </summary>
    Private Shared Sub UserServices_ModifiedUser(sender As Object, e As Security.EventArgsUser)

      ' This routine forces the modified graph event to be triggered so any view currently showing data will have the opportunity to adjust.
      If e IsNot Nothing AndAlso e.User IsNot Nothing Then
        For Each cfgGraph As ConfigGraph In Items
          If cfgGraph IsNot Nothing Then
            ' notify any listeners that we modified an item...
            RaiseEvent ModifiedGraph(Nothing, New EventArgsGraph(cfgGraph))
          End If
        Next
      End If

    End Sub

    ''' <summary>
    ''' RemoveByOwner drops each of the user's graphs from Items. m_colGraphs_RemovedItem then
    ''' deletes their rows and data set lists.
    ''' </summary>
    Private Shared Sub UserServices_RemovedUser(sender As Object, e As Security.EventArgsUser)
      ' When deleting a user, other services must also be updated
      If e IsNot Nothing AndAlso e.User IsNot Nothing Then
        Items.RemoveByOwner(e.User.UserID)
      End If
    End Sub

  End Class

End Namespace
