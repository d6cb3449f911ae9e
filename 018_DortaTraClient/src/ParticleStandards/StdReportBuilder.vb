Imports DortaTra.Core
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Instrumentation
Imports Bribelio.DortaTra.Service.ParticleStandards

Namespace ParticleStandards
''' <summary>
''' Builds a cleanroom standard report into a spreadsheet: a header, the room block, then for every
''' particle size a data header, one row per location and the statistics rows, and at the end the
''' instruments used. The rules of the report's standard (StdServices.StandardRules) give the
''' limits, units and classification. Builders for one standard override the sections.
''' </summary>
Public Class StdReportBuilder

#Region "     Variables"
    ''' <summary>
    ''' The spreadsheet the report is written into; BuildTable clears and rebuilds its ActiveSheet
    ''' on every call.
    ''' </summary>
    Protected m_ctrlTable As FarPoint.Win.Spread.FpSpread
    ''' <summary>
    ''' BuildTable sorts this config's Locations and ParticleSizes in place, so the caller's lists
    ''' are reordered.
    ''' </summary>
    Protected m_cfgReport As ConfigStdReport
    ''' <summary>Instruments whose samples were used; filled by the counts section.</summary>
    Protected m_colInstruments As Devices.InstrumentCollection
    ''' <summary>The room's class: the highest class of the particle sizes.</summary>
    Protected m_clsRoom As ClassLevel
    ''' <summary>
    ''' One text cell type instance is shared by every label cell in the report.
    ''' </summary>
    Protected m_ctHeader As New FarPoint.Win.Spread.CellType.TextCellType
    ''' <summary>
    ''' A one-pixel ControlDark border with only the last of its four side flags set; SetHeaderCell
    ''' applies it to every data header and statistics label cell.
    ''' </summary>
    Protected m_cellBorderHeader As New FarPoint.Win.LineBorder(SystemColors.ControlDark, 1, False, False, False, True)
#End Region

#Region "     Construction"
    ''' <summary>
    ''' Both the control and the config start as Nothing; set them through Control and Config before
    ''' calling Build, or it returns False.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub

    Public Sub New(ctrlTable As FarPoint.Win.Spread.FpSpread, cfgReport As ConfigStdReport)
        MyBase.New()
        m_ctrlTable = ctrlTable
        m_cfgReport = cfgReport
    End Sub
#End Region

#Region "     Properties"
    Public Property Control As FarPoint.Win.Spread.FpSpread
        Get
            Return m_ctrlTable
        End Get
        Set(value As FarPoint.Win.Spread.FpSpread)
            m_ctrlTable = value
        End Set
    End Property

    Public Property Config As ConfigStdReport
        Get
            Return m_cfgReport
        End Get
        Set(value As ConfigStdReport)
            m_cfgReport = value
        End Set
    End Property
#End Region

#Region "     Report Building"
    ''' <summary>Builds the report into the control; False when the control or config is missing.</summary>
    Public Function Build() As Boolean
        ' Callers use this single entry point, while derived builders can override BuildTable and
        ' the section methods it calls.
        Return BuildTable()
    End Function

    Protected Overridable Function BuildTable() As Boolean
        ' Nothing is written when a required part is missing; these checks come before
        ' SuspendLayout, so an early return never leaves layout suspended.
        If m_cfgReport Is Nothing OrElse m_ctrlTable Is Nothing OrElse m_cfgReport.Locations Is Nothing OrElse
            m_cfgReport.ParticleSizes Is Nothing Then
            Return False
        End If

        ' Paired with ResumeLayout at the end, so the many row and cell changes are laid out once.
        m_ctrlTable.SuspendLayout()
        ' Spans, rows and then all columns are removed so nothing from an earlier build survives.
        ' Then six fresh columns are created: location, samples, minimum volume, counts, average
        ' concentration and pass/fail.
        m_ctrlTable.ActiveSheet.ClearSpanCells()
        m_ctrlTable.ActiveSheet.RowCount = 0
        m_ctrlTable.ActiveSheet.ColumnCount = 0
        m_ctrlTable.ActiveSheet.ColumnCount = 6
        ' Per-build state: the counts section fills the instruments, and the statistics section
        ' raises the room class from Nothing.
        m_colInstruments = New Devices.InstrumentCollection
        m_clsRoom = Nothing

        BuildTableHeader()
        ' The row just after the header. The room block is inserted here only after all sizes are
        ' built, because the room class and overall result are known only then; the insert pushes
        ' the data rows down.
        Dim iRow = m_ctrlTable.ActiveSheet.RowCount

        ' The code below relies on this sort putting the largest particle size last.
        m_cfgReport.Locations.Sort()
        m_cfgReport.ParticleSizes.Sort()

        ' The largest size with a limit (else the largest size) sets the minimum sample volume for every size.
        Dim largestPS As New DataType
        ' This is the fallback when no size has a limit. For example, with sizes 0.5, 1.0 and 5.0
        ' and limits only for 0.5 and 1.0 (negative for 5.0), the loop ends with 1.0 as the size
        ' for the minimum volume.
        If m_cfgReport.ParticleSizes.Count > 0 Then
            largestPS = m_cfgReport.ParticleSizes.Item(m_cfgReport.ParticleSizes.Count - 1).ParticleSize
        End If
        ' When the standard has no rules, largestPS stays the last size, and each section method
        ' returns without writing.
        Dim rules = StdServices.StandardRules(m_cfgReport.StandardType)
        For Each cfgPS As ConfigStdReportParticleSize In m_cfgReport.ParticleSizes
            If rules IsNot Nothing AndAlso rules.ConcentrationLimit(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, cfgPS.ParticleSize) >= 0 Then largestPS = cfgPS.ParticleSize
        Next

        ' The room passes only if every size passes. bSizePassed starts True for each size, so a
        ' section that returns early counts as passed.
        Dim bPassed = True
        For Each cfgPS As ConfigStdReportParticleSize In m_cfgReport.ParticleSizes
            Dim bSizePassed = True
            BuildTableData(cfgPS.ParticleSize, largestPS, bSizePassed)
            If Not bSizePassed Then bPassed = False
        Next

        For Each col As FarPoint.Win.Spread.Column In m_ctrlTable.ActiveSheet.Columns
            ' Column 0 keeps its width. The others get 10% more than their preferred width, for
            ' example 80 becomes 88. Widths are measured before the room and instrument rows are
            ' added, so those rows do not affect them.
            If col IsNot Nothing AndAlso col.Index <> 0 Then col.Width = col.GetPreferredWidth() * 1.1F
        Next

        ' Insertion goes at the remembered row, above the data sections.
        BuildTableRoom(iRow, bPassed)
        ' The instrument list goes at the very end of the sheet.
        BuildTableInstruments(m_ctrlTable.ActiveSheet.RowCount)

        m_ctrlTable.ResumeLayout()
        Return True
    End Function

    ''' <summary>Adds a text row spanning the sheet and returns its first cell.</summary>
    Protected Function AddTextRow(ByVal iRow As Integer, ByVal strText As String) As FarPoint.Win.Spread.Cell
        ' Rows.Add inserts at iRow and shifts later rows down, which is how BuildTableRoom places
        ' its block mid-sheet; passing RowCount appends instead.
        m_ctrlTable.ActiveSheet.Rows.Add(iRow, 1)
        Dim cell As FarPoint.Win.Spread.Cell = m_ctrlTable.ActiveSheet.Cells(iRow, 0)
        cell.CellType = m_ctHeader
        cell.Locked = True
        cell.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
        ' The span uses the current column count, so this must run after BuildTable has set the
        ' six columns.
        cell.ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
        cell.Text = strText
        ' The cell is returned so callers can set its font or colour.
        Return cell
    End Function

    Protected Overridable Sub BuildTableHeader()
        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing Then Return
        Dim rules = StdServices.StandardRules(m_cfgReport.StandardType)
        ' Without rules no header rows are written at all.
        If rules Is Nothing Then Return

        With m_ctrlTable.ActiveSheet
            AddTextRow(.RowCount, rules.StandardName).Font = New Drawing.Font(m_ctrlTable.Font, FontStyle.Bold)
            ' The current time marks when the report was generated; the test date follows in its
            ' own row.
            AddTextRow(.RowCount, String.Format(Strings.StandardReportHeaderDate, Date.Now.ToString(rules.DateTimeFormat)))
            AddTextRow(.RowCount, String.Format(Strings.StandardReportHeaderTargetedClass, rules.ClassLevelHeaderName, m_cfgReport.ClassLevel.Name))
            Dim user = DortaTra.Database.Database.UserServices.CurrentUser
            ' The creator line appears only for a valid logged-in user when both signature
            ' properties are on; each property defaults to False when read.
            If user IsNot Nothing AndAlso user.UserID <> Global.Security.ConfigUser.InvalidUserID AndAlso DortaTra.Database.Properties.PropertyManager.Get("signature_show_line", False) AndAlso
                DortaTra.Database.Properties.PropertyManager.Get("signature_show_name", False) Then
                AddTextRow(.RowCount, String.Format(Strings.StandardReportHeaderCreatedBy, user.NameFull))
            End If
            AddTextRow(.RowCount, String.Format(Strings.StandardReportHeaderCreatedOn, m_cfgReport.TestDate.ToString(rules.DateTimeFormat)))
            AddTextRow(.RowCount, String.Format(Strings.StandardReportHeaderOperator, m_cfgReport.OperatorName))
            AddTextRow(.RowCount, String.Format(Strings.DataTableTimeRange, m_cfgReport.StartTime.ToString(rules.DateTimeFormat), m_cfgReport.EndTime.ToString(rules.DateTimeFormat)))
        End With
    End Sub

    ''' <summary>Inserts the room block at iRow: floor area, air flow, status and the room result.</summary>
    Protected Overridable Sub BuildTableRoom(iRow As Integer, breportClassificationPassed As Boolean)
        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing Then Return
        Dim rules = StdServices.StandardRules(m_cfgReport.StandardType)
        If rules Is Nothing Then Return
        ' A negative row means the block is appended at the end.
        If iRow < 0 Then iRow = m_ctrlTable.ActiveSheet.RowCount

        ' A blank separator row comes first. Each insert then advances iRow so the block stays in
        ' order while the data below moves down.
        AddTextRow(iRow, String.Empty)
        iRow += 1
        AddTextRow(iRow, Strings.StandardReportHeaderCleanroomInfo).Font = New Drawing.Font(m_ctrlTable.Font, FontStyle.Bold)
        iRow += 1
        ' The area is shown in the unit system of the standard's rules: square meters when metric,
        ' square feet otherwise. "0.##" shows up to two decimals, so 20 prints as "20" and 12.5 as
        ' "12.5".
        Dim unitArea As Units = If(rules.IsMetric, UnitTypes.MetersSquared, UnitTypes.FeetSquared)
        Dim dArea = DortaTra.Database.DataSets.UnitServices.Convert(m_cfgReport.RoomArea, m_cfgReport.RoomAreaUnits, unitArea)
        AddTextRow(iRow, String.Format(Strings.StandardReportCleanroomFloorArea, dArea.ToString("0.##"), unitArea.NameShort))
        iRow += 1
        AddTextRow(iRow, String.Format(Strings.StandardReportCleanroomAirFlow, rules.RoomAirFlowName(m_cfgReport.RoomAirFlow)))
        iRow += 1
        AddTextRow(iRow, String.Format(Strings.StandardReportCleanroomStatus, rules.RoomStatusHeaderName, rules.RoomStatusName(m_cfgReport.RoomStatus)))
        iRow += 1

        ' If no size with a limit set a class, the room cannot be classified.
        If m_clsRoom Is Nothing Then m_clsRoom = ClassLevel.CannotClassify
        Dim cell As FarPoint.Win.Spread.Cell
        ' Cannot-classify takes precedence over a failed result. A failed room shows Fail with the
        ' class, and a passed room shows Pass with the class; both non-passing cases are red.
        If ClassLevel.CannotClassify.CompareTo(m_clsRoom) = 0 Then
            cell = AddTextRow(iRow, String.Format(Strings.StandardReportCleanroomClassification, m_clsRoom.Name, String.Empty))
            cell.ForeColor = Color.Red
        ElseIf Not breportClassificationPassed Then
            cell = AddTextRow(iRow, String.Format(Strings.StandardReportCleanroomClassification, Strings.Fail, m_clsRoom.Name))
            cell.ForeColor = Color.Red
        Else
            cell = AddTextRow(iRow, String.Format(Strings.StandardReportCleanroomClassification, Strings.Pass, m_clsRoom.Name))
        End If
        ' All three result variants share the light grey background.
        cell.BackColor = SystemColors.ControlLight
    End Sub

    ''' <summary>One particle size: data header, location rows, reasons and statistics.</summary>
    Protected Overridable Sub BuildTableData(typeParticleSize As DataType, largestParticleSize As DataType, ByRef bParticleSizePassed As Boolean)
        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing Then Return
        Dim colExcludeStrings As New System.Collections.Specialized.StringCollection
        Dim colErrorStrings As New System.Collections.Specialized.StringCollection
        ' -1 means no location had an accepted sample; the counts section raises it to the highest
        ' location average.
        Dim dMaxAvgAllLocations As Double = -1D

        ' A blank spacer row goes before each particle size section.
        m_ctrlTable.ActiveSheet.RowCount += 1
        BuildTableDataHeader(typeParticleSize)
        ' The header has just added its two rows, so the location rows start here and end at
        ' iDataRowEnd.
        Dim iDataRowBegin = m_ctrlTable.ActiveSheet.RowCount
        BuildTableDataCounts(typeParticleSize, largestParticleSize, colExcludeStrings, colErrorStrings, dMaxAvgAllLocations)
        Dim iDataRowEnd = m_ctrlTable.ActiveSheet.RowCount - 1

        ' Exclusion reasons are listed in red below the location rows, before the errors that
        ' block classification.
        For Each strReason As String In colExcludeStrings
            AddTextRow(m_ctrlTable.ActiveSheet.RowCount, strReason).ForeColor = Color.Red
        Next
        For Each strReason As String In colErrorStrings
            AddTextRow(m_ctrlTable.ActiveSheet.RowCount, strReason).ForeColor = Color.Red
        Next

        ' The same error collection is passed on; any entry in it keeps this size unclassified.
        BuildTableDataStatistics(typeParticleSize, largestParticleSize, iDataRowBegin, iDataRowEnd, colErrorStrings, dMaxAvgAllLocations, bParticleSizePassed)
    End Sub

    Private Sub SetHeaderCell(ByVal iCol As Integer, ByVal strText As String)
        ' Always writes into the last row, so the caller must add the row first.
        With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iCol)
            .CellType = m_ctHeader
            .Locked = True
            .Border = m_cellBorderHeader
            .BackColor = SystemColors.Control
            .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
            .Text = strText
        End With
    End Sub

    Protected Overridable Sub BuildTableDataHeader(typeParticleSize As DataType)
        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing Then Return
        Dim rules = StdServices.StandardRules(m_cfgReport.StandardType)
        If rules Is Nothing Then Return

        With m_ctrlTable.ActiveSheet
            .RowCount += 1
            ' The size name row spans all columns and is bold; the next row holds the six column
            ' titles, in the order the counts section fills them.
            SetHeaderCell(0, typeParticleSize.Name)
            .Cells(.RowCount - 1, 0).ColumnSpan = .ColumnCount
            .Cells(.RowCount - 1, 0).Font = New Drawing.Font(m_ctrlTable.Font, FontStyle.Bold)
            .RowCount += 1
            SetHeaderCell(0, Strings.StandardReportHeaderDataLocation)
            SetHeaderCell(1, Strings.StandardReportHeaderDataSamples)
            SetHeaderCell(2, String.Format(Strings.StandardReportHeaderDataMinVolume, rules.SampleVolumeUnits.NameShort))
            SetHeaderCell(3, Strings.StandardReportHeaderParticleCounts)
            SetHeaderCell(4, String.Format(Strings.StandardReportHeaderDataAverageConcentration, rules.ConcentrationLimitTable.Units.NameShort))
            SetHeaderCell(5, Strings.StandardReportHeaderClassificationPassFail)
        End With
    End Sub

    ''' <summary>
    ''' One row per location: accepted samples, smallest accepted volume, average count, average
    ''' concentration and Pass/Fail against the limit. Samples flagged by the instrument, shorter
    ''' than the minimum time or smaller than the minimum volume are left out, and instruments below
    ''' the minimum flow rate are skipped; the reasons go to colExcludeStrings. What stops a
    ''' classification goes to colErrorStrings. The highest location average is returned.
    ''' </summary>
    Protected Overridable Sub BuildTableDataCounts(typeParticleSize As DataType, largestParticleSize As DataType,
                                                   colExcludeStrings As System.Collections.Specialized.StringCollection,
                                                   colErrorStrings As System.Collections.Specialized.StringCollection,
                                                   ByRef dMaxAvgAllLocations As Double)
        ' An early return here leaves both collections empty and the maximum average at -1.
        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing OrElse m_cfgReport.Locations Is Nothing Then Return
        Dim rules = StdServices.StandardRules(m_cfgReport.StandardType)
        If rules Is Nothing Then Return

        ' The flags gather over all locations, so each exclusion reason is listed once per size,
        ' not once per location.
        Dim bVolumeTooSmall = False, bTimeTooSmall = False, bFlowTooSmall = False, bTooFewSamples = False
        Dim bBadInstrument = False, bBadLaser = False, bBadFlow = False
        Dim iTotalCount = 0
        ' A negative limit means this size has no limit for the class and room status.
        Dim dConcLimit As Double = rules.ConcentrationLimit(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, typeParticleSize)
        ' Every size uses the minimum volume for the largest limited size, kept in cubic feet.
        ' Sample volumes are rounded by the same call to three places, so the comparison below
        ' uses equal precision.
        Dim dMinVolumeFt3 As Double = Math.RoundToDecimalPlace(rules.MinSampleVolume(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, largestParticleSize), 3)
        ' The area is always in square meters for the location and sample minimums, whatever unit
        ' is shown in the room block.
        Dim roomAreaMetersSq As Double = DortaTra.Database.DataSets.UnitServices.Convert(m_cfgReport.RoomArea, m_cfgReport.RoomAreaUnits, UnitTypes.MetersSquared)

        ' One reader serves all locations: the time range and size stay fixed and only LocationID
        ' changes before each Load.
        Dim reader As New StdReportDataReader
        reader.SetTimeRange(m_cfgReport.StartTime, m_cfgReport.EndTime)
        reader.ParticleSize = typeParticleSize

        For Each locationConfig As ConfigStdReportLocation In m_cfgReport.Locations
            ' A Nothing entry gets no row, but it still counts in Locations.Count for the
            ' minimum-location check.
            If locationConfig Is Nothing Then Continue For
            Dim iSamples = 0
            ' -1 marks that no accepted sample volume has been seen yet; the check below tests it
            ' against -0.5.
            Dim dTotalCount As Double = 0, dTotalConc As Double = 0, dMinSampleVolume As Double = -1D

            With m_ctrlTable.ActiveSheet
                ' The row is added before loading, so a location without data still appears with
                ' its name only.
                .RowCount += 1
                With .Cells(.RowCount - 1, 0)
                    .CellType = m_ctHeader
                    .Locked = True
                    .Text = locationConfig.LocationName
                End With
            End With

            reader.LocationID = locationConfig.LocationID
            reader.Load()
            If reader.HasData AndAlso reader.NormalizedParticleDataSets IsNot Nothing AndAlso
                reader.SampleVolumeDataSets IsNot Nothing AndAlso reader.SampleTimeDataSets IsNot Nothing Then
                ' All four set lists are read with the same reading index. Going backwards does
                ' not change the sums, only the order in which instruments are added.
                For iReading As Integer = reader.NormalizedParticleDataSets.Count - 1 To 0 Step -1
                    Dim dataSetCount As DataSet = reader.ParticleCountDataSets(iReading)
                    Dim dataSetPar As DataSet = reader.NormalizedParticleDataSets(iReading)
                    Dim dataSetTime As DataSet = reader.SampleTimeDataSets(iReading)
                    Dim dataSetVolume As DataSet = reader.SampleVolumeDataSets(iReading)
                    If dataSetCount Is Nothing OrElse dataSetPar Is Nothing OrElse dataSetTime Is Nothing OrElse dataSetVolume Is Nothing Then Continue For
                    If dataSetCount.Count < 1 OrElse dataSetPar.Count < 1 OrElse dataSetPar.Config Is Nothing Then Continue For
                    ' Readings whose instrument is unknown are skipped without any exclusion
                    ' reason.
                    Dim instrument As Devices.ConfigInstrument = DortaTra.Database.Instrumentation.Devices.InstrumentServices.Items(dataSetPar.Config.InstrumentID)
                    If instrument Is Nothing Then Continue For
                    ' A low flow rate drops the whole reading, not single samples.
                    If instrument.FlowRate < rules.MinFlowRate Then
                        bFlowTooSmall = True
                        Continue For
                    End If

                    Dim bUsed = False
                    ' The stored index of the normalized set also indexes the time, volume and
                    ' count sets, so those sets must line up point by point.
                    dataSetPar.StoredIndex.First()
                    While dataSetPar.StoredIndex.IsValid
                        Dim iIndex = dataSetPar.StoredIndex.Index
                        Dim sRev As Status = dataSetPar(iIndex).Status
                        Dim bSkip = False
                        ' A sample can set several flags; every flag is recorded, and any one of
                        ' them excludes the sample.
                        If sRev.IsServiceSet OrElse sRev.IsBadSamplerSet Then bBadInstrument = True : bSkip = True
                        If sRev.IsBadLaserSet Then bBadLaser = True : bSkip = True
                        If sRev.IsBadFlowSet Then bBadFlow = True : bSkip = True
                        If Not bSkip Then
                            Dim dTime = DortaTra.Database.DataSets.UnitServices.Convert(dataSetTime(iIndex).Value, dataSetTime.Units, UnitTypes.Seconds)
                            Dim dVolume = Math.RoundToDecimalPlace(DortaTra.Database.DataSets.UnitServices.Convert(dataSetVolume(iIndex).Value, dataSetVolume.Units, UnitTypes.FeetCubed), 3)
                            ' CInt rounds the seconds, so 59.6 becomes 60. A sample that is too
                            ' short is only reported as short, even if its volume is also too
                            ' small.
                            If CInt(dTime) < rules.MinSampleTime Then
                                bTimeTooSmall = True
                            ElseIf dVolume < dMinVolumeFt3 Then
                                bVolumeTooSmall = True
                            Else
                                ' Accepted volumes are shown in the rules' volume unit, and the
                                ' smallest is kept for the location row.
                                dVolume = DortaTra.Database.DataSets.UnitServices.Convert(dVolume, UnitTypes.FeetCubed, rules.SampleVolumeUnits)
                                If dMinSampleVolume < -0.5 OrElse dVolume < dMinSampleVolume Then dMinSampleVolume = dVolume
                                dTotalCount += dataSetCount(iIndex).Value
                                ' Concentrations are summed in the rules' unit and averaged per
                                ' location below.
                                dTotalConc += DortaTra.Database.DataSets.UnitServices.Convert(dataSetPar(iIndex).Value, dataSetPar.Units, rules.ConcentrationUnits)
                                iSamples += 1
                                bUsed = True
                            End If
                        End If
                        dataSetPar.StoredIndex.Next()
                    End While
                    ' An instrument is listed only when at least one of its samples was used. The
                    ' ID check stops duplicates across readings, locations and sizes, because the
                    ' collection lives for the whole build.
                    If bUsed AndAlso Not m_colInstruments.Contains(instrument.InstrumentID) Then m_colInstruments.Add(instrument)
                Next
            End If
            ' The room total counts only accepted samples and is checked against MinRoomSamples.
            iTotalCount += iSamples

            With m_ctrlTable.ActiveSheet
                Dim iRow = .RowCount - 1
                If iSamples > 0 Then
                    ' Example: samples 10, 20 and 30 give an average of 20. A limit of 25 shows
                    ' Pass, and a limit of 15 shows Fail in red. With a negative limit the result
                    ' cell stays empty, and a location with no accepted samples leaves columns 1
                    ' to 5 blank.
                    Dim dAvgConc = dTotalConc / iSamples
                    .Cells(iRow, 1).CellType = GetNumberCellType(0)
                    .Cells(iRow, 1).Value = iSamples
                    .Cells(iRow, 2).CellType = GetNumberCellType(1)
                    .Cells(iRow, 2).Value = dMinSampleVolume
                    .Cells(iRow, 3).CellType = GetNumberCellType(1)
                    .Cells(iRow, 3).Value = dTotalCount / iSamples
                    .Cells(iRow, 4).CellType = GetNumberCellType(1)
                    .Cells(iRow, 4).Value = dAvgConc
                    .Cells(iRow, 5).CellType = m_ctHeader
                    If dConcLimit >= dAvgConc Then
                        .Cells(iRow, 5).Text = Strings.Pass
                    ElseIf dConcLimit >= 0 Then
                        .Cells(iRow, 4).ForeColor = Color.Red
                        .Cells(iRow, 5).Text = Strings.Fail
                        .Cells(iRow, 5).ForeColor = Color.Red
                    End If
                    ' Only the worst location average is kept; the size result and classification
                    ' use it.
                    If dMaxAvgAllLocations < 0D OrElse dAvgConc > dMaxAvgAllLocations Then dMaxAvgAllLocations = dAvgConc
                End If
                .Cells(iRow, 0, iRow, 5).Locked = True
            End With
            ' Locations with zero accepted samples also trigger this flag.
            If iSamples < rules.MinLocationSamples(m_cfgReport.ClassLevel) Then bTooFewSamples = True
        Next

        If colExcludeStrings IsNot Nothing Then
            If bBadInstrument Then colExcludeStrings.Add(Strings.StandardReportExcludedSamplesWithBadInstruments)
            If bBadLaser Then colExcludeStrings.Add(Strings.StandardReportExcludedSamplesWithBadLaser)
            If bBadFlow Then colExcludeStrings.Add(Strings.StandardReportExcludedSamplesWithBadFlow)
            If bTimeTooSmall Then colExcludeStrings.Add(String.Format(Strings.StandardReportExcludedSamplesWithTooSmallSampleTimes, rules.MinSampleTime))
            If bVolumeTooSmall Then
                ' The minimum volume is converted back to the displayed unit and shown with up to
                ' three decimals.
                Dim dVolume = DortaTra.Database.DataSets.UnitServices.Convert(dMinVolumeFt3, UnitTypes.FeetCubed, rules.SampleVolumeUnits)
                colExcludeStrings.Add(String.Format(Strings.StandardReportExcludedSamplesWithTooSmallSampleVolumes, dVolume.ToString("0.###"), rules.SampleVolumeUnits.NameShort))
            End If
            If bFlowTooSmall Then colExcludeStrings.Add(String.Format(Strings.StandardReportExcludedSamplesWithTooSmallFlowRates, rules.MinFlowRate.ToString("0.00")))
        End If

        If colErrorStrings IsNot Nothing Then
            If dConcLimit < 0 Then
                ' EU GMP rules use grade wording instead of class wording.
                If TypeOf rules Is EU.StdRulesEuGmp Then
                    colErrorStrings.Add(Strings.StandardReportCantGradeParticleSizeNotSupported)
                Else
                    colErrorStrings.Add(Strings.StandardReportCantClassifyParticleSizeNotSupported)
                End If
            End If
            ' The minimum location and room sample counts come from class, air flow and floor
            ' area. The configured location count includes entries that were skipped.
            Dim nMinVal = rules.MinLocations(m_cfgReport.ClassLevel, m_cfgReport.RoomAirFlow, roomAreaMetersSq)
            If m_cfgReport.Locations.Count < nMinVal Then colErrorStrings.Add(String.Format(Strings.StandardReportCantClassifyNeedAtLeastXLocations, nMinVal))
            nMinVal = rules.MinRoomSamples(m_cfgReport.ClassLevel, m_cfgReport.RoomAirFlow, roomAreaMetersSq, m_cfgReport.Locations.Count)
            If iTotalCount < nMinVal Then colErrorStrings.Add(String.Format(Strings.StandardReportCantClassifyNeedAtLeastXSamplesInRoom, nMinVal))
            If bTooFewSamples Then colErrorStrings.Add(String.Format(Strings.StandardReportCantClassifyNeedAtLeastXSamplesPerLocation, rules.MinLocationSamples(m_cfgReport.ClassLevel)))
        End If
    End Sub

    ''' <summary>
    ''' The limit, classification and result rows of one size. The size fails when the highest
    ''' location average is above the limit; its class raises the room class.
    ''' </summary>
    Protected Overridable Sub BuildTableDataStatistics(typeParticleSize As DataType, largestParticleSize As DataType, iDataRowBegin As Integer, iDataRowEnd As Integer, colErrorStrings As System.Collections.Specialized.StringCollection, dMaxAvgAllLocations As Double, ByRef bParicleSizePassed As Boolean)
        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing Then Return
        Dim rules = StdServices.StandardRules(m_cfgReport.StandardType)
        If rules Is Nothing Then Return

        Dim dClassLimit As Double = rules.ConcentrationLimit(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, typeParticleSize)
        Dim bPassed = True
        Dim clsSize As ClassLevel = ClassLevel.CannotClassify
        ' Any error string keeps the size at CannotClassify. Otherwise the worst average is
        ' converted to particles per cubic meter before classifying.
        If colErrorStrings Is Nothing OrElse colErrorStrings.Count <= 0 Then
            clsSize = rules.Classify(m_cfgReport.RoomStatus, typeParticleSize, DortaTra.Database.DataSets.UnitServices.Convert(dMaxAvgAllLocations, rules.ConcentrationUnits, UnitTypes.ParticlesPerCubicMeter))
        End If
        ' Only sizes with a limit affect the room. A higher class (CompareTo above 0) replaces the
        ' room class, so the worst size sets it.
        If dClassLimit >= 0 AndAlso (m_clsRoom Is Nothing OrElse clsSize.CompareTo(m_clsRoom) > 0) Then m_clsRoom = clsSize
        ' The size fails when its worst location average is above the limit.
        If dMaxAvgAllLocations > dClassLimit Then bPassed = False

        Dim strLimit As String = If(TypeOf rules Is EU.StdRulesEuGmp, Strings.StandardReportStatisticGradeLimit, Strings.StandardReportStatisticClassLimit)
        With m_ctrlTable.ActiveSheet
            Dim iRow As Integer
            Dim dMinSampleVolume = DortaTra.Database.DataSets.UnitServices.Convert(rules.MinSampleVolume(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, largestParticleSize), UnitTypes.FeetCubed, rules.SampleVolumeUnits)
            ' Three statistic rows are appended. Each label spans the first five columns,
            ' right-aligned, and the value goes in the last column.
            For Each strLabel As String In New String() {String.Format(Strings.StandardReportStatisticMinSampleVolumeLimit, rules.SampleVolumeUnits.NameShort),
                                                         String.Format(strLimit, m_cfgReport.ClassLevel.Name),
                                                         Strings.StandardReportStatisticClassification}
                iRow = .RowCount
                .RowCount += 1
                SetHeaderCell(0, strLabel)
                .Cells(iRow, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                .Cells(iRow, 0).ColumnSpan = .ColumnCount - 1
                .Cells(iRow, .ColumnCount - 1).Locked = True
                .Cells(iRow, .ColumnCount - 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
            Next
            ' This moves back to the first of the three rows just added.
            iRow = .RowCount - 3
            ' Without a limit, both rows show text instead of numbers, and the limit row is red.
            If dClassLimit >= 0 Then
                .Cells(iRow, .ColumnCount - 1).CellType = GetNumberCellType(3)
                .Cells(iRow, .ColumnCount - 1).Value = dMinSampleVolume
                .Cells(iRow + 1, .ColumnCount - 1).CellType = GetNumberCellType(1)
                .Cells(iRow + 1, .ColumnCount - 1).Value = dClassLimit
            Else
                .Cells(iRow, .ColumnCount - 1).Text = Strings.StandardReportClassLimitNone
                .Cells(iRow + 1, .ColumnCount - 1).Text = Strings.Undefined
                .Cells(iRow + 1, .ColumnCount - 1).ForeColor = Color.Red
            End If
            With .Cells(iRow + 2, .ColumnCount - 1)
                ' Cannot-classify takes precedence over Fail, the same order as the room result.
                If ClassLevel.CannotClassify.CompareTo(clsSize) = 0 Then
                    .Text = clsSize.Name
                    .ForeColor = Color.Red
                ElseIf Not bPassed Then
                    .Text = Strings.Fail
                    .ForeColor = Color.Red
                Else
                    .Text = Strings.Pass
                End If
            End With
        End With
        ' The result is handed back through the ByRef argument so BuildTable can combine it into
        ' the room result.
        bParicleSizePassed = bPassed
    End Sub

    ''' <summary>Appends the instruments whose samples were used: name, model and serial number.</summary>
    Protected Overridable Sub BuildTableInstruments(iRow As Integer)
        ' With no used instruments, not even the blank separator row is added.
        If m_ctrlTable Is Nothing OrElse m_colInstruments Is Nothing OrElse m_colInstruments.Count = 0 Then Return
        ' A row outside the sheet falls back to appending.
        If iRow < 0 OrElse iRow > m_ctrlTable.ActiveSheet.RowCount Then iRow = m_ctrlTable.ActiveSheet.RowCount
        AddTextRow(iRow, String.Empty)
        iRow += 1
        For Each instrument As Devices.ConfigInstrument In m_colInstruments
            ' Each instrument shows as Name (Model, SerialNumber).
            AddTextRow(iRow, instrument.Name & " (" & instrument.Model & ", " & instrument.SerialNumber & ")")
            iRow += 1
        Next
    End Sub

    ''' <summary>A locked, right-aligned number cell type with the given decimal places.</summary>
    Protected Function GetNumberCellType(ByVal iDecimalPlaces As Integer) As FarPoint.Win.Spread.CellType.NumberCellType
        ' A new cell type is made per call; the report uses 0 places for sample counts, 1 for
        ' volumes, counts and concentrations, and 3 for the minimum volume limit.
        Dim ct As New FarPoint.Win.Spread.CellType.NumberCellType
        ct.DecimalPlaces = iDecimalPlaces
        Return ct
    End Function
#End Region

End Class
End Namespace
