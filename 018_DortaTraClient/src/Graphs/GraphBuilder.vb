' Draws time-series charts on a ZedGraph control from a graph configuration. Assigning Control
' applies the fixed styling once. Build requires both a control and a config, then BuildGraph
' works out the time window and loads, through one DataSetReader, every data set that any axis
' references. Only if all of them load does it add plots for the left and then the right axis,
' then the horizontal control lines, and finally set the x-axis range, label format and duration
' title. The plot counter is shared by both axis passes, so colors cycle across all plots on the
' chart, and logarithmic axes raise values below MinLogAxisValue to that floor.
Imports System.Windows.Forms
Imports System.Drawing
Imports DortaTra.Core
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Extensions
Imports Bribelio.DortaTra.Service.Graphs
Imports ZedGraph


Namespace Graphs
Public Class GraphBuilder

#Region " Class Data "

    Private m_ctrlGraph As ZedGraphControl
    Private m_cfgGraph As ConfigGraph
    ''' <summary>
    ''' Counts data-set plots added during one build and picks each plot's color. It is reset at the
    ''' start of every build, and control lines do not advance it.
    ''' </summary>
    Private m_iPlotCount As Integer

    ''' <summary>
    ''' Floor applied to samples and control-line values on logarithmic axes, because zero and
    ''' negative values have no logarithm and cannot be placed on such a scale.
    ''' </summary>
    Private Const MinLogAxisValue As Double = 1.0

#End Region


#Region " Constructors and Destructors "

    ''' <summary>
    ''' Leaves both the control and the config as Nothing, so Build returns False until both are
    ''' assigned.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub

    <CLSCompliant(False)>
    Public Sub New(ctrlGraph As ZedGraphControl, cfgGraph As ConfigGraph)
        ' Assigns through the property rather than the field so that the control styling in the
        ' setter runs.
        Me.Control = ctrlGraph
        m_cfgGraph = cfgGraph
    End Sub

#End Region


#Region " Accessors "

    <CLSCompliant(False)>
    Public Property Control As ZedGraphControl
        Get
            Return m_ctrlGraph
        End Get
        Set(newGraph As ZedGraphControl)
            ' Styling runs only when a different instance is assigned. Reassigning the same
            ' control, or assigning Nothing, changes no styling.
            If Not ReferenceEquals(m_ctrlGraph, newGraph) Then
                m_ctrlGraph = newGraph

                If Not (m_ctrlGraph Is Nothing) Then
                    With m_ctrlGraph

                        ' display info bar at mouse point
                        .IsShowPointValues = True
                        ' Hover tooltips show the culture's short date followed by a 24-hour time.
                        .PointDateFormat = Application.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm:ss"
                        .PointValueFormat = "0.000"

                        ' configure pane colors and border
                        .GraphPane.Chart.Fill = New Fill(Color.White, Color.LightGoldenrodYellow)
                        .MasterPane.Border.IsVisible = False
                        .GraphPane.Border.IsVisible = False

                        ' disable default ZedGraph context menu
                        .IsShowContextMenu = False

                        ' disable zooming
                        .IsEnableZoom = False
                        .IsEnableHPan = False
                        .IsEnableVPan = False

                        ' format X axis
                        With .GraphPane.XAxis
                            .Title.IsVisible = True
                            .MajorGrid.IsVisible = True
                            .MajorTic.IsInside = False
                            .MinorTic.IsInside = False
                            .MinorTic.IsOpposite = False
                            .Type = AxisType.Date
                            .Scale.FontSpec.Size = 8.0F
                            .Title.FontSpec.Size = 10.0F
                            .Title.FontSpec.IsBold = True
                            .MajorGrid.DashOn = 5
                            .MajorGrid.Color = Color.LightGray
                            ' Initial x range covering the last 24 hours. BuildGraph replaces it
                            ' with the configured window.
                            .Scale.Max = XDate.DateTimeToXLDate(DateTime.Now)
                            .Scale.Min = XDate.DateTimeToXLDate(DateTime.Now.Subtract(New TimeSpan(24, 0, 0)))
                        End With

                        ' format left Y axis
                        With .GraphPane.YAxis
                            .Title.IsVisible = False
                            .MajorGrid.IsVisible = True
                            .MajorTic.IsInside = False
                            .MinorTic.IsInside = False
                            .MinorTic.IsOpposite = False
                            .MajorGrid.DashOn = 5
                            .MajorGrid.Color = Color.LightGray
                            .Scale.MagAuto = False
                            .Scale.FontSpec.Size = 8.0F
                        End With

                        ' format right Y axis
                        With .GraphPane.Y2Axis
                            .Title.IsVisible = False
                            .MajorGrid.IsVisible = False
                            .MajorTic.IsInside = False
                            .MinorTic.IsInside = False
                            .MinorTic.IsOpposite = False
                            .MajorGrid.DashOn = 5
                            .MajorGrid.Color = Color.LightGray
                            .Scale.MagAuto = False
                            .Scale.FontSpec.Size = 8.0F
                        End With

                        ' format legend
                        With .GraphPane.Legend
                            .Position = LegendPos.Top
                            .Fill = New Fill(Color.LightGoldenrodYellow, Color.White)
                            .FontSpec.Size = 8.0F
                        End With

                        ' Recomputes the axis scales so the settings above take effect before the
                        ' first draw.
                        .AxisChange()
                    End With
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Setting a new config does not redraw anything; Build must be called afterwards.
    ''' </summary>
    Public Property Config As ConfigGraph
        Get
            Return m_cfgGraph
        End Get
        Set(newConfig As ConfigGraph)
            m_cfgGraph = newConfig
        End Set
    End Property

#End Region


#Region " Public Interface "

    ''' <summary>
    ''' Returns False without touching the chart when the control or the config is missing.
    ''' Otherwise it returns the result of BuildGraph.
    ''' </summary>
    Public Function Build() As Boolean
        If (m_ctrlGraph Is Nothing) OrElse (m_cfgGraph Is Nothing) Then
            Return False
        End If

        Return Me.BuildGraph()
    End Function

#End Region


#Region " Utility "

    Private Function BuildGraph() As Boolean
        Dim dataReader As New DataSetReader

        If (m_ctrlGraph Is Nothing) OrElse (m_cfgGraph Is Nothing) OrElse (dataReader Is Nothing) Then
            Return False
        End If

        Dim blnOK As Boolean

        Dim dtStart As DateTime
        Dim dtEnd As DateTime

        ' A rolling window ends at the current time. For example, a 24-hour RollingDuration
        ' evaluated at 10:00 starts at 10:00 the previous day. Other duration types use the fixed
        ' start and end times from the config.
        If (m_cfgGraph.DurationType = DurationType.Rolling) Then
            dtEnd = DateTime.Now()
            dtStart = dtEnd.Subtract(m_cfgGraph.RollingDuration)
        Else
            dtStart = m_cfgGraph.StartTime
            dtEnd = m_cfgGraph.EndTime
        End If

        ' Curves are cleared before any loading, so a failed load returns False with the chart
        ' left holding no curves.
        m_ctrlGraph.GraphPane.CurveList.Clear()

        ' Every data set on every axis is loaded before anything is drawn. The first failure stops
        ' the loop, whether Load returns False or the reader then yields no set. The inner Exit
        ' For leaves the data-set loop and the check at 196 leaves the axis loop.
        blnOK = dataReader.SetTimeRange(dtStart, dtEnd)
        If (blnOK) Then
            For Each axis As ConfigGraphAxis In m_cfgGraph.Axes
                If (Not axis Is Nothing) AndAlso (Not axis.DataSetList Is Nothing) Then
                    For Each dsItem As ConfigDataSetListItem In axis.DataSetList.Items
                        If dsItem IsNot Nothing Then
                            blnOK = dataReader.Load(dsItem.DataSetID)
                            If Not blnOK Then Exit For

                            If dataReader.get_DataSet(dsItem.DataSetID) Is Nothing Then
                                blnOK = False
                                Exit For
                            End If
                        End If
                    Next
                End If
                If Not blnOK Then Exit For
            Next
        End If

        If Not blnOK Then Return False

        ' Restarting the counter makes each rebuild assign colors from the start of the palette
        ' again.
        m_iPlotCount = 0

        ' Left is processed before Right, so left-axis plots take the first palette colors. The
        ' Boolean results of these calls are not checked.
        BuildGraphAxis(dataReader, AxisPosition.Left)
        BuildGraphAxis(dataReader, AxisPosition.Right)

        ' Control lines are added after all data plots, so they come later in the curve list and
        ' the legend.
        BuildGraphControlLines(AxisPosition.Left, dtStart, dtEnd)
        BuildGraphControlLines(AxisPosition.Right, dtStart, dtEnd)

        m_ctrlGraph.GraphPane.Title.Text = m_cfgGraph.Name

        With m_ctrlGraph.GraphPane.XAxis
            .Scale.Min = XDate.DateTimeToXLDate(dtStart)
            .Scale.Max = XDate.DateTimeToXLDate(dtEnd)
            ' The format is chosen from the window length, and FormatAuto is turned off so
            ' ZedGraph keeps that format instead of choosing its own.
            .Scale.Format = GetTimeAxisFormatFrom(dtStart, dtEnd)
            .Scale.FormatAuto = False
            .Scale.MinorStepAuto = True
            .Title.Text = GetDurationTextFrom(dtStart, dtEnd)
        End With

        m_ctrlGraph.AxisChange()
        m_ctrlGraph.Refresh()

        Return True
    End Function


    ''' <summary>
    ''' Maps the configured axis to YAxis for Left or Y2Axis for Right and sets it to linear or log
    ''' with auto-scaled limits. It then turns each listed data set into a curve of (XL date, value)
    ''' points by walking the set's stored index from First while it stays valid. Data sets the
    ''' reader did not return are skipped without drawing anything.
    ''' </summary>
    Private Function BuildGraphAxis(dataReader As DataSetReader, axis As AxisPosition) As Boolean
        If (m_ctrlGraph Is Nothing) OrElse (m_cfgGraph Is Nothing) OrElse (dataReader Is Nothing) Then
            Return False
        End If

        ' Config axes are indexed by AxisPosition. A missing entry leaves that ZedGraph axis
        ' untouched.
        Dim cfgAxis As ConfigGraphAxis = m_cfgGraph.Axes(axis)
        If cfgAxis Is Nothing Then Return False

        Dim gaAxis As Axis
        If (axis = AxisPosition.Left) Then
            gaAxis = m_ctrlGraph.GraphPane.YAxis
        Else
            gaAxis = m_ctrlGraph.GraphPane.Y2Axis
        End If
        If (gaAxis Is Nothing) Then Return False

        If cfgAxis.Scale = AxisScale.Linear Then
            gaAxis.Type = AxisType.Linear
        Else
            gaAxis.Type = AxisType.Log
        End If
        ' The axis is made visible whenever its config exists, even if it lists no data sets.
        gaAxis.IsVisible = True

        With gaAxis
            .Title.IsVisible = False
            ' Only the left axis draws a major grid.
            .MajorGrid.IsVisible = (axis = AxisPosition.Left)
            .MajorTic.IsInside = False
            .MinorTic.IsInside = False
            .MinorTic.IsOpposite = False
            .Scale.MaxAuto = True
            .Scale.MinAuto = True
            .MajorGrid.DashOn = 5
            .MajorGrid.Color = Color.LightGray
            .Scale.FontSpec.Size = 8.0F
            .Scale.MagAuto = False
        End With

        If (Not cfgAxis.DataSetList Is Nothing) Then
            Dim dsPlot As DataSet

            For Each dsListItem As ConfigDataSetListItem In cfgAxis.DataSetList.Items
                If dsListItem Is Nothing Then Continue For

                Dim dataSetID As Integer = dsListItem.DataSetID
                dsPlot = dataReader.get_DataSet(dataSetID)

                ' initialize point pair list
                Dim ppl As New PointPairList

                If (dsPlot IsNot Nothing) AndAlso (Not dsPlot.Config Is Nothing) AndAlso (Not ppl Is Nothing) Then
                    Dim dblSample As Double
                    dsPlot.StoredIndex.First()
                    Do While dsPlot.StoredIndex.IsValid
                        dblSample = dsPlot(dsPlot.StoredIndex.Index).Value
                        ' On a logarithmic axis a sample of 0.2 is plotted as 1.0. Linear axes
                        ' keep the raw value.
                        If (cfgAxis.Scale = AxisScale.Logarithmic) AndAlso (dblSample < MinLogAxisValue) Then dblSample = MinLogAxisValue

                        ppl.Add(XDate.DateTimeToXLDate(dsPlot(dsPlot.StoredIndex.Index).TimeStamp), dblSample)
                        dsPlot.StoredIndex.Next()
                    Loop

                    Dim sName As String = MakePlotName(axis, dsPlot)
                    sName = AttachAxisNameToLegendLabel(axis, sName)
                    ' The color comes from the running count across both axes. For example, the
                    ' twelfth plot has count 11, and 11 Mod 10 = 1 gives Black.
                    Dim liPlot As LineItem = m_ctrlGraph.GraphPane.AddCurve(sName, ppl, GetPlotColor(m_iPlotCount), SymbolType.None)
                    If liPlot IsNot Nothing Then
                        ' A single point cannot form a line, so it is drawn as a small solid
                        ' square instead.
                        If ppl.Count = 1 Then
                            liPlot.Line.IsVisible = False
                            liPlot.Symbol.IsVisible = True
                            liPlot.Symbol.IsAntiAlias = True
                            liPlot.Symbol.Type = SymbolType.Square
                            liPlot.Symbol.Fill.Type = FillType.Solid
                            liPlot.Symbol.Size = 2.0F
                        Else
                            liPlot.Line.IsAntiAlias = True
                            liPlot.Line.Width = 2.0F
                        End If

                        ' Curves for the right axis must be flagged to scale against Y2, otherwise
                        ' they are plotted against the left axis.
                        If (axis = AxisPosition.Right) Then liPlot.IsY2Axis = True

                        ' The curve's Tag carries a DataSet constructed from the plotted set's
                        ' config and given the same Units, so code holding only the curve can
                        ' reach them.
                        liPlot.Tag = New DataSet(dsPlot.Config)
                        CType(liPlot.Tag, DortaTra.DataStructures.DataSets.DataSet).Units = dsPlot.Units
                    End If

                    ' The counter advances for every set that reached this branch, even if
                    ' AddCurve returned Nothing. Skipped sets do not use up a color.
                    m_iPlotCount += 1
                End If
            Next
        End If

        Return True
    End Function


    ''' <summary>
    ''' Returns early when start is after end. Each visible control line becomes a two-point curve
    ''' at its LineValue from the window start to the window end, so it spans the whole x range as a
    ''' horizontal line.
    ''' </summary>
    Private Sub BuildGraphControlLines(axis As AxisPosition, dtStart As DateTime, dtEnd As DateTime)
        If (m_ctrlGraph Is Nothing) OrElse (m_cfgGraph Is Nothing) OrElse (DateTime.Compare(dtStart, dtEnd) > 0) Then
            Return
        End If

        Dim configAxis As ConfigGraphAxis = m_cfgGraph.Axes(axis)
        If (Not configAxis Is Nothing) AndAlso (Not configAxis.ControlLines Is Nothing) Then
            For Each cl As ConfigGraphLine In configAxis.ControlLines
                If (Not cl Is Nothing) AndAlso (cl.Visible) Then
                    Dim ppl As New PointPairList()

                    If (Not ppl Is Nothing) Then
                        Dim dblLineValue As Double = cl.LineValue
                        ' The same logarithmic floor as for samples, so a threshold of 0 on a log
                        ' axis is drawn at 1.0.
                        If configAxis.Scale = AxisScale.Logarithmic AndAlso dblLineValue < MinLogAxisValue Then dblLineValue = MinLogAxisValue

                        ppl.Add(XDate.DateTimeToXLDate(dtStart), dblLineValue)
                        ppl.Add(XDate.DateTimeToXLDate(dtEnd), dblLineValue)

                        Dim clr As Color
                        ' Warning lines are khaki, the target line is green, and any other
                        ' line type is red.
                        Select Case cl.LineType
                            Case ControlLineType.YellowLow, ControlLineType.YellowHigh
                                clr = Color.Khaki
                            Case ControlLineType.GreenNormal
                                clr = Color.Green
                            Case Else
                                clr = Color.Red
                        End Select

                        Dim crLine As LineItem = m_ctrlGraph.GraphPane.AddCurve(AttachAxisNameToLegendLabel(axis, cl.Name), ppl, clr, SymbolType.None)

                        If (Not crLine Is Nothing) Then
                            ' Style and width come from the line's config and override the
                            ' defaults set by AddCurve.
                            crLine.Line.Style = cl.LineStyle
                            crLine.Line.Width = cl.LineWidth

                            If axis = AxisPosition.Right Then crLine.IsY2Axis = True
                        End If
                    End If
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Cycles through ten colors. Case Else is reached only for a negative index, since VB Mod
    ''' keeps the sign of the dividend.
    ''' </summary>
    Private Function GetPlotColor(iPlotIndex As Integer) As Color
        Select Case (iPlotIndex Mod 10)
            Case 0
                Return Color.Blue
            Case 1
                Return Color.Black
            Case 2
                Return Color.Green
            Case 3
                Return Color.Red
            Case 4
                Return Color.DarkViolet
            Case 5
                Return Color.LightGreen
            Case 6
                Return Color.Orange
            Case 7
                Return Color.Purple
            Case 8
                Return Color.DarkGray
            Case 9
                Return Color.LightBlue
            Case Else
                Return Color.Black
        End Select
    End Function


    ''' <summary>
    ''' Builds the legend text from the data set's config name, using the graph's show-instrument,
    ''' show-location and show-channel flags. Returns an empty string when the graph config, the set
    ''' or the set's config is missing.
    ''' </summary>
    Private Function MakePlotName(axis As AxisPosition, dsPlot As DataSet) As String
        If m_cfgGraph Is Nothing Then Return String.Empty
        If dsPlot Is Nothing Then Return String.Empty
        If dsPlot.Config Is Nothing Then Return String.Empty

        Dim sName As String = dsPlot.Config.Name(m_cfgGraph.ShowInstrument, m_cfgGraph.ShowLocation, m_cfgGraph.ShowChannel, True)
        ' Units are appended in parentheses through the resource format only when a short unit
        ' name exists and the data type is not a particle count.
        If dsPlot.Units.NameShort.Length > 0 Then
            If Not dsPlot.Config.DataType.IsParticleCount Then
                sName += " " + String.Format(Strings.UnitsInParenthesis, dsPlot.Units.NameShort)
            End If
        End If

        Return sName
    End Function


    ''' <summary>
    ''' Prefixes are added only when the right axis lists at least one data set, and then both left
    ''' and right labels get their axis prefix. Graphs that use only the left axis keep plain
    ''' labels. A Nothing label becomes an empty string.
    ''' </summary>
    Private Function AttachAxisNameToLegendLabel(axis As AxisPosition, sLabel As String) As String
        If sLabel Is Nothing Then Return String.Empty

        Dim gaAxis As ConfigGraphAxis = Me.m_cfgGraph.Axes(AxisPosition.Right)
        If gaAxis IsNot Nothing AndAlso gaAxis.DataSetList IsNot Nothing AndAlso gaAxis.DataSetList.Items.Count > 0 Then
            Dim sPrefix As String
            If (axis = AxisPosition.Left) Then
                sPrefix = Strings.GraphLegendLeftYAxisPrefix
            Else
                sPrefix = Strings.GraphLegendRightYAxisPrefix
            End If
            sLabel = sPrefix + " " + sLabel
        End If

        Return sLabel
    End Function


    ''' <summary>
    ''' Chooses the x-axis label format from the window length, with each boundary inclusive: up to
    ''' 1 hour gives seconds, up to 1 day gives hours and minutes, and up to 7 days adds the day
    ''' name. Longer windows use the standard "M" month-day pattern. A 24-hour rolling window is
    ''' exactly one day and gets "HH:mm".
    ''' </summary>
    Public Shared Function GetTimeAxisFormatFrom(dtStart As DateTime, dtEnd As DateTime) As String
        Dim tsDuration As TimeSpan = dtEnd.Subtract(dtStart)

        If TimeSpan.Compare(tsDuration, New TimeSpan(1, 0, 0)) <= 0 Then
            Return "HH:mm:ss"
        End If

        If TimeSpan.Compare(tsDuration, New TimeSpan(1, 0, 0, 0)) <= 0 Then
            Return "HH:mm"
        End If

        If TimeSpan.Compare(tsDuration, New TimeSpan(7, 0, 0, 0)) <= 0 Then
            Return "ddd HH:mm"
        End If

        Return "M"
    End Function


    ''' <summary>
    ''' Produces the x-axis title from the start and end timestamps, the whole number of days, and
    ''' the remaining time of day, all passed to the resource format string.
    ''' </summary>
    Public Shared Function GetDurationTextFrom(dtStart As DateTime, dtEnd As DateTime) As String
        Dim sDateFormat As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm:ss"

        Dim tsDuration As TimeSpan = dtEnd.Subtract(dtStart)
        Dim iDays As Integer = tsDuration.Days
        ' Rebuilding the span from hours, minutes and seconds alone drops the days and any
        ' fraction of a second. For example, 2 days 3 h 15 m 0.5 s gives iDays 2 and "03:15:00".
        tsDuration = New TimeSpan(tsDuration.Hours, tsDuration.Minutes, tsDuration.Seconds)

        Return String.Format(Strings.GraphXAxisDuration, dtStart.ToString(sDateFormat), dtEnd.ToString(sDateFormat), iDays.ToString(), tsDuration.ToString())
    End Function

#End Region

End Class
End Namespace
