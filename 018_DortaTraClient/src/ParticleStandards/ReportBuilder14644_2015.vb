Imports DortaTra.Core
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Instrumentation
Imports DortaTra.Database
Imports DortaTra.Database.Radiation

Namespace ParticleStandards
Public Class ReportBuilder14644_2015
    Inherits StdReportBuilder

#Region "     Variables"
    Protected m_imageCell As New FarPoint.Win.Spread.CellType.TextCellType

    ''' <summary>
    ''' Put into the concentration limit by BuildTableDataCounts for class type "5" with size "5.0".
    ''' BuildTableDataStatistics writes the literal 29 into its descriptor row for the same case, so
    ''' the two values have to change together.
    ''' </summary>
    Private Const MDescriptorLimit = 29

#End Region

#Region "     Construction/Destruction"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Passes Nothing for both the sheet and the configuration. Each override begins by testing
        ' m_ctrlTable and m_cfgReport for Nothing, and while either is missing it returns without
        ' writing (BuildTable returns False).
        Me.New(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ctrlTable As FarPoint.Win.Spread.FpSpread, cfgReport As Bribelio.DortaTra.Service.ParticleStandards.ConfigStdReport)
        ' The sheet and the report configuration go to StdReportBuilder. This class keeps no
        ' construction state of its own beyond its field initializers.
        MyBase.New(ctrlTable, cfgReport)

    End Sub

#End Region

#Region "     Report Building"

    ''' <summary>
    ''' Build particle report table
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function BuildTable() As Boolean

        ' Rebuilds the sheet from scratch in a fixed order: header, particle-size tables, column
        ' widths, cleanroom block, instruments. The order matters because the cleanroom rows are
        ' inserted at iRow, the first row after the header, and the room result uses the pass flag
        ' gathered in the size loop. A missing configuration, sheet, location list or size list
        ' returns False and leaves the sheet as it was.
        If m_cfgReport Is Nothing OrElse m_ctrlTable Is Nothing OrElse m_cfgReport.Locations Is Nothing OrElse
            m_cfgReport.ParticleSizes Is Nothing Then
            Return False
        End If

        ' Layout stays suspended for the whole rebuild and resumes only at the end, so the many
        ' row and span changes are laid out once. There is no Return between here and
        ' ResumeLayout.
        m_ctrlTable.SuspendLayout()
        ' Merged ranges are cleared before the rows are dropped, so header spans from an earlier
        ' build do not carry into the new layout.
        m_ctrlTable.ActiveSheet.ClearSpanCells()
        m_ctrlTable.ActiveSheet.RowCount = 0
        ' Dropping to zero columns before setting six discards the previous columns. Every build
        ' therefore starts from freshly created columns whose widths are set again further down.
        m_ctrlTable.ActiveSheet.ColumnCount = 0
        ' The six columns are location, samples, minimum volume, particle counts, average
        ' concentration and pass/fail, matching BuildTableDataHeader. The header rows use
        ' ColumnCount as their span, so this must be set before BuildTableHeader runs.
        m_ctrlTable.ActiveSheet.ColumnCount = 6
        ' A new collection for every build. BuildTableDataCounts adds each instrument that
        ' supplied at least one accepted sample, before BuildTableInstruments is called.
        m_colInstruments = New Devices.InstrumentCollection
        ' Reset so the room class starts undetermined. BuildTableDataStatistics only raises it to
        ' a higher class, and BuildTableRoom shows CannotClassify while it is still Nothing.
        m_clsRoom = Nothing

        ' Build Header
        BuildTableHeader()

        ' Get last row of table header
        Dim iRow = m_ctrlTable.ActiveSheet.RowCount

        'sort the locations by Name
        m_cfgReport.Locations.Sort()

        'sort
        m_cfgReport.ParticleSizes.Sort()

        'get the largest particle size
        Dim largestPS As New DataType
        ' With an empty size list, largestPS stays a new default DataType and the loop below
        ' builds no size tables.
        If m_cfgReport.ParticleSizes.Count > 0 Then
            ' After Sort, the last entry is taken as the largest size. It goes with every size to
            ' BuildTableData; BuildTableDataCounts and BuildTableDataStatistics use their
            ' largestParticleSize parameter to look up the minimum sample volume, so that one size
            ' sets the volume limit for all sizes.
            largestPS = m_cfgReport.ParticleSizes.Item(m_cfgReport.ParticleSizes.Count - 1).ParticleSize
            'handle ISO Class 5 GMP
            If largestPS.TypeString = "5.0" AndAlso m_cfgReport.ClassLevel.Name = "5" Then
                ' For class name "5", the "5.0" size is not used as the largest and the next entry
                ' down is taken instead. For example, sorted sizes 0.5 and 5.0 give 0.5, while
                ' "5.0" as the only size stays 5.0.
                If m_cfgReport.ParticleSizes.Count > 1 Then
                    largestPS = m_cfgReport.ParticleSizes.Item(m_cfgReport.ParticleSizes.Count - 2).ParticleSize
                End If
            End If
        Else
            'just leave empty
        End If

        ' Passed to BuildTableData for each size and read again after the call.
        Dim bFirstPS = True
        ' Room-level result shown by BuildTableRoom. It stays True only while bFirstPS is still
        ' True after every BuildTableData call.
        Dim bPassed = True
        For Each cfgPS As Bribelio.DortaTra.Service.ParticleStandards.ConfigStdReportParticleSize In m_cfgReport.ParticleSizes
            'build report table columns
            BuildTableData(cfgPS.ParticleSize, largestPS, bFirstPS)
            ' Once bFirstPS comes back False, bPassed is latched False, and later sizes cannot set
            ' it back to True.
            If bFirstPS = False Then
                bPassed = False
            End If
        Next

        'set column widths
        For Each col As FarPoint.Win.Spread.Column In m_ctrlTable.ActiveSheet.Columns
            ' Nothing entries in the column collection are skipped.
            If col IsNot Nothing Then
                ' Column 0 holds the location names, which BuildTableDataCounts already widens to
                ' at least 140 pixels, so it is left out here.
                If col.Index <> 0 Then
                    ' Every other column gets 10% more than its preferred content width; for
                    ' example, 80 pixels becomes 88.
                    col.Width = col.GetPreferredWidth() * 1.1F
                End If
            End If
        Next

        ' Build cleanroom
        BuildTableRoom(iRow, bPassed)

        ' Build instruments
        BuildTableInstruments(iRow)

        ' Allow control to perform layout logic
        m_ctrlTable.ResumeLayout()

        ' True means the table was rebuilt; it says nothing about whether the room passed.
        Return True

    End Function

    ''' <summary>
    ''' Build report table header
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub BuildTableHeader()

        ' Writes the header rows one below the other: standard name, build date, targeted class,
        ' optional creator, test date, operator and time range. Each row is appended at the bottom
        ' and merged across every column. Nothing is written when the sheet, configuration or
        ' rules are missing.
        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing Then
            Return
        End If

        ' The rules object for the configured standard type supplies the names and the date format
        ' used in these rows.
        Dim rules = Bribelio.DortaTra.Service.ParticleStandards.StdServices.StandardRules(m_cfgReport.StandardType)
        If rules Is Nothing Then
            Return
        End If

        With m_ctrlTable.ActiveSheet

            ' Report Name
            ' ../6Columns(Merged)
            .RowCount += 1
            ' Each row is added by raising RowCount and then filling the new last row at column 0.
            ' Its span is the ColumnCount set by BuildTable before this method runs.
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, 0)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
                ' Only the title row uses a bold copy of the control font.
                .Font = New Drawing.Font(m_ctrlTable.Font, FontStyle.Bold)
                .Text = rules.StandardName
            End With


            ' Report date
            ' ../6 Columns (Merged)
            .RowCount += 1
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, 0)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
                Dim strFormat = Strings.StandardReportHeaderDate
                ' Uses Date.Now, so this row shows when the report was built. The later date row
                ' shows the configured test date.
                .Text = String.Format(strFormat, Date.Now.ToString(rules.DateTimeFormat))
            End With


            ' Study Target
            ' ../6 Columns (Merged)
            .RowCount += 1
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, 0)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
                Dim strFormat = Strings.StandardReportHeaderTargetedClass
                ' The class label text comes from the rules, so its wording follows the standard
                ' while the value is the configured class name.
                .Text = String.Format(strFormat, rules.ClassLevelHeaderName, m_cfgReport.ClassLevel.Name)
            End With

            'check signature
            If DortaTra.Database.Properties.PropertyManager.Get("signature_show_line", False) AndAlso DortaTra.Database.Properties.PropertyManager.Get("signature_show_name", False) Then
                ' User
                ' ../6 Columns (Merged)
                .RowCount += 1
                ' This row is added only when both signature properties are True. Both Get calls
                ' pass False as the fallback, so without those properties the header is one row
                ' shorter.
                With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, 0)
                    .CellType = m_ctHeader
                    .Locked = True
                    .Border = m_cellBorderHeader
                    .BackColor = SystemColors.Control
                    .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
                    Dim strFormat = Strings.StandardReportHeaderCreatedBy
                    ' The name comes from the current user of UserServices, not from the report
                    ' configuration.
                    .Text = String.Format(strFormat, DortaTra.Database.Database.UserServices.CurrentUser.NameFull)
                End With
            End If


            ' Date
            ' ../6 Columns (Merged)
            .RowCount += 1
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, 0)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
                Dim strFormat = Strings.StandardReportHeaderCreatedOn
                ' The configured TestDate, in the same format as the build-date row.
                .Text = String.Format(strFormat, m_cfgReport.TestDate.ToString(rules.DateTimeFormat))
            End With


            ' Operator
            ' ../6 Columns (Merged)
            .RowCount += 1
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, 0)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
                ' The operator name is taken as stored in the configuration.
                .Text = String.Format(Strings.StandardReportHeaderOperator, m_cfgReport.OperatorName)
            End With

            ' Time range
            ' ../6 Columns (Merged)
            .RowCount += 1
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, 0)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
                Dim strFormat As String = rules.DateTimeFormat
                ' strFormat first holds the rules' date format and is then replaced by the
                ' finished text, with both the start and end times rendered in that format.
                strFormat = String.Format(DortaTra.Core.Strings.DataTableTimeRange, m_cfgReport.StartTime.ToString(strFormat), m_cfgReport.EndTime.ToString(strFormat))
                .Text = strFormat
            End With

        End With

    End Sub

    ''' <summary>
    ''' Build room portion of report table
    ''' </summary>
    ''' <param name="iRow"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub BuildTableRoom(iRow As Integer, breportClassificationPassed As Boolean)
        ' Inserts the cleanroom block at iRow instead of appending it, so it lands between the
        ' header and the particle-size tables. The block is a spacer row, a bold title, then floor
        ' area, air flow, status and the classification result, each spanning every column.
        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing OrElse m_colInstruments Is Nothing Then
            Return
        End If

        Dim rules = Bribelio.DortaTra.Service.ParticleStandards.StdServices.StandardRules(m_cfgReport.StandardType)
        If rules Is Nothing Then
            Return
        End If

        ' Build Room
        If iRow < 0 Then
            ' A negative iRow is replaced by RowCount + 1; for example, a sheet with 20 rows gives
            ' 21.
            iRow = m_ctrlTable.ActiveSheet.RowCount + 1
        End If


        ' Blank Row
        m_ctrlTable.ActiveSheet.Rows.Add(iRow, 1)
        ' Rows.Add inserts one row at iRow and pushes existing rows down. Each following row is
        ' inserted at the incremented iRow so the block keeps its order.
        With m_ctrlTable.ActiveSheet.Cells(iRow, 0)
            .Locked = True
            .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
        End With
        ' The spacer row carries no text; it is only locked and merged.
        iRow += 1

        ' Room header
        m_ctrlTable.ActiveSheet.Rows.Add(iRow, 1)
        With m_ctrlTable.ActiveSheet.Cells(iRow, 0)
            .CellType = m_ctHeader
            .Locked = True
            .Border = m_cellBorderHeader
            .BackColor = SystemColors.Control
            .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
            .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
            .Font = New Drawing.Font(m_ctrlTable.Font, FontStyle.Bold)
            .Text = Strings.StandardReportHeaderCleanroomInfo
        End With

        iRow += 1

        ' Area
        m_ctrlTable.ActiveSheet.Rows.Add(iRow, 1)
        With m_ctrlTable.ActiveSheet.Cells(iRow, 0)

            Dim unit As Units
            ' The area is shown in square metres for metric rules and in square feet otherwise,
            ' whatever unit it was entered in.
            If rules.IsMetric Then
                unit = UnitTypes.MetersSquared
            Else
                unit = UnitTypes.FeetSquared
            End If


            ' RoomArea is converted from its stored RoomAreaUnits; for example, 10 m² under
            ' non-metric rules is about 107.639 ft².
            Dim dValue = DortaTra.Database.DataSets.UnitServices.Convert(m_cfgReport.RoomArea, m_cfgReport.RoomAreaUnits, unit)

            Dim strText As String = ""
            strText = Strings.StandardReportCleanroomFloorArea
            ' Three decimal places are always shown; for example, 12.5 appears as 12.500.
            strText = String.Format(strText, dValue.ToString("0.000"), unit.NameShort)

            .Locked = True
            .BackColor = SystemColors.ControlLight
            .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
            .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
            .Text = strText

        End With
        iRow += 1

        ' Flow
        m_ctrlTable.ActiveSheet.Rows.Add(iRow, 1)
        With m_ctrlTable.ActiveSheet.Cells(iRow, 0)

            Dim strText As String = ""
            strText = Strings.StandardReportCleanroomAirFlow
            ' The air-flow name is looked up through the rules, so the text follows the selected
            ' standard.
            strText = String.Format(strText, rules.RoomAirFlowName(m_cfgReport.RoomAirFlow))

            .Locked = True
            .BackColor = SystemColors.ControlLight
            .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
            .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
            .Text = strText

        End With
        iRow += 1

        ' Status
        m_ctrlTable.ActiveSheet.Rows.Add(iRow, 1)
        With m_ctrlTable.ActiveSheet.Cells(iRow, 0)

            Dim strText As String = ""
            strText = Strings.StandardReportCleanroomStatus
            ' Both the status heading and the status name come from the rules, giving the
            ' standard's own wording for the room state.
            strText = String.Format(strText, rules.RoomStatusHeaderName, rules.RoomStatusName(m_cfgReport.RoomStatus))

            .Locked = True
            .BackColor = SystemColors.ControlLight
            .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
            .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
            .Text = strText

        End With
        iRow += 1

        ' Classification
        m_ctrlTable.ActiveSheet.Rows.Add(iRow, 1)
        With m_ctrlTable.ActiveSheet.Cells(iRow, 0)

            Dim strText As String = ""
            Dim strReportClass As String = ""

            ' If no particle size set m_clsRoom, the room is treated as CannotClassify.
            If m_clsRoom Is Nothing Then
                m_clsRoom = Bribelio.DortaTra.Service.ParticleStandards.ClassLevel.CannotClassify
            End If

            ' When the room could not be classified, the class name is shown in red in place of
            ' Pass/Fail. Otherwise the text follows breportClassificationPassed, which BuildTable
            ' derives from the size loop.
            If (Bribelio.DortaTra.Service.ParticleStandards.ClassLevel.CannotClassify.CompareTo(m_clsRoom) = 0) Then
                'this is a cannot classify of the room sizes skip the Pass Fail indicator
                strText = String.Format(Strings.StandardReportCleanroomClassification, m_clsRoom.Name, strReportClass)
                .Text = strText
                .ForeColor = Color.Red
            Else
                If breportClassificationPassed = False Then
                    ' Fail is shown in red; Pass keeps the default colour.
                    strText = String.Format(Strings.StandardReportCleanroomClassification, Strings.Fail, strReportClass)
                    .Text = strText
                    .ForeColor = Color.Red
                Else
                    strText = String.Format(Strings.StandardReportCleanroomClassification, Strings.Pass, strReportClass)
                    .Text = strText
                End If
            End If
            .Locked = True
            .BackColor = SystemColors.ControlLight
            .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
            .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
        End With
        iRow += 1

    End Sub

    ''' <summary>
    ''' Build data report table header
    ''' </summary>
    ''' <param name="typeParticleSize"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub BuildTableDataHeader(typeParticleSize As DataType)
        ' Appends two rows for one particle size: a bold size title spanning every column, then
        ' the column headings, with iColStart stepping from column 0 upward.
        Dim iColStart As Integer = 0
        Dim strName As String

        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing Then
            Return
        End If

        ' Without rules the headings are not written.
        Dim rules = Bribelio.DortaTra.Service.ParticleStandards.StdServices.StandardRules(m_cfgReport.StandardType)
        If rules Is Nothing Then
            Return
        End If

        'If it is a ISO 14644 Class 5 GMP, then the average is over a larger particle size from FS 209E, skip that average size
        Dim bClass5GMP14644 = (m_cfgReport.ClassLevel.Type = "5" AndAlso typeParticleSize.TypeString = "5.0")

        ' For class type "5" with size "5.0", the average-concentration heading spans two columns
        ' and no pass/fail heading is written. This matches BuildTableDataCounts, which spans the
        ' average cell and skips the status cell in the same case.
        With m_ctrlTable.ActiveSheet

            ' Particle Size
            .RowCount += 1
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, 0)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
                .Font = New Drawing.Font(m_ctrlTable.Font, FontStyle.Bold)
                .Text = typeParticleSize.Name
            End With

            ' Data location
            .RowCount += 1
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iColStart)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .Text = Strings.StandardReportHeaderDataLocation
            End With
            iColStart += 1

            ' Data samples
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iColStart)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .Text = Strings.StandardReportHeaderDataSamples
            End With
            iColStart += 1

            ' Data min volume
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iColStart)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                Dim strFormat As String = Strings.StandardReportHeaderDataMinVolume
                ' The heading carries the rules' sample-volume unit, the same unit
                ' BuildTableDataCounts converts minimum volumes into.
                .Text = String.Format(strFormat, rules.SampleVolumeUnits.NameShort)
            End With
            iColStart += 1

            ' Data particle counts
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iColStart)
                .CellType = m_ctHeader
                .Locked = True
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center

                strName = Strings.StandardReportHeaderParticleCounts

                .Text = strName
            End With
            iColStart += 1

            ' Data average concentration
            With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iColStart)
                .CellType = m_ctHeader
                .Locked = True
                If bClass5GMP14644 Then
                    .ColumnSpan = 2
                End If
                .Border = m_cellBorderHeader
                .BackColor = SystemColors.Control
                .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                strName = Strings.StandardReportHeaderDataAverageConcentration
                ' The unit name comes from the rules' concentration limit table.
                .Text = String.Format(strName, rules.ConcentrationLimitTable.Units.NameShort)
            End With

            'skip the pass fail header if the class limits is not defined (ie this is a ISO class 5 GMP Report)
            If bClass5GMP14644 = False Then
                ' The sixth heading is written only when this size is not the class-5 / "5.0"
                ' case.
                iColStart += 1
                With m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iColStart)
                    .CellType = m_ctHeader
                    .Locked = True
                    .Border = m_cellBorderHeader
                    .BackColor = SystemColors.Control
                    .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    .Text = Strings.StandardReportHeaderClassificationPassFail
                End With
            End If

        End With
    End Sub

    ''' <summary>
    ''' Build data report table particle counts
    ''' </summary>
    ''' <param name="typeParticleSize">The particle data size</param>
    ''' <param name="colExcludeStrings">Exclude strings collection</param>
    ''' <remarks></remarks>
    Protected Overrides Sub BuildTableDataCounts(typeParticleSize As DataType, largestParticleSize As DataType,
                                                 colExcludeStrings As System.Collections.Specialized.StringCollection,
                                                 colErrorStrings As System.Collections.Specialized.StringCollection,
                                                 ByRef dMaxAvgAllLocations As Double)
        ' Writes one row per location for one particle size and records why samples were dropped
        ' or why the room cannot be classified. For each location the reader is loaded, each
        ' reading's points are filtered by status, sample time and volume, and accepted points add
        ' to the count and concentration sums. The averages are written after all of that
        ' location's readings. dMaxAvgAllLocations is only ever raised, and a negative value
        ' counts as unset.
        Dim bExcludeData = False

        'used to check against the limits of what we can hand
        Dim bVolumeTooSmall = False
        Dim bTimeTooSmall = False
        ' Set when any location ends with fewer samples than MinLocationSamples; it becomes a
        ' single message at the end.
        Dim breason50 = False

        ' These flags accumulate over all locations and readings. Each one adds a single
        ' explanation after the loop, however many points it affected.
        Dim bFlowTooSmall = False
        Dim breasonXX = False
        Dim breasonBadLaser = False
        Dim breasonBadFlow = False

        Dim reportDataReader As Bribelio.DortaTra.Service.ParticleStandards.StdReportDataReader
        Dim dReading As Double

        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing OrElse m_cfgReport.Locations Is Nothing Then
            Return
        End If

        Dim rules = Bribelio.DortaTra.Service.ParticleStandards.StdServices.StandardRules(m_cfgReport.StandardType)
        If rules Is Nothing Then
            Return
        End If

        'if this is a ISO class 5 GMP, then the average is always PASS
        bExcludeData = (m_cfgReport.ClassLevel.Type = "5" AndAlso typeParticleSize.TypeString = "5.0")

        ' Accepted samples summed over every location, for the MinRoomSamples check at the end.
        Dim iTotalCount = 0 ' Total sample count for room
        ' -1 marks that no volume has been recorded yet. The test against -0.5 below lets the
        ' first accepted volume replace it.
        Dim dMinSampleVolume As Double = -1D 'set to undefined
        Dim dMinConcLimit As Double ' Concentration limit
        ' In the excluded case MDescriptorLimit replaces the rules lookup. The limit then plays no
        ' part in colouring or pass/fail, because both checks require Not bExcludeData.
        If Not bExcludeData Then
            dMinConcLimit = rules.ConcentrationLimit(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, typeParticleSize)
        Else
            dMinConcLimit = MDescriptorLimit
        End If

        Dim roomAreaMetersSq As Double

        roomAreaMetersSq = m_cfgReport.RoomArea
        ' The area is converted to square metres because MinLocations and MinRoomSamples below
        ' receive it in that unit.
        roomAreaMetersSq = DortaTra.Database.DataSets.UnitServices.Convert(roomAreaMetersSq, m_cfgReport.RoomAreaUnits, UnitTypes.MetersSquared)

        ' One reader serves every location. The time range and particle size are fixed here; only
        ' LocationID changes per location.
        reportDataReader = New Bribelio.DortaTra.Service.ParticleStandards.StdReportDataReader
        If reportDataReader Is Nothing Then
            Return
        End If

        reportDataReader.SetTimeRange(m_cfgReport.StartTime, m_cfgReport.EndTime)
        reportDataReader.ParticleSize = typeParticleSize

        Dim dRunningTotal As Double
        Dim iSamples As Integer
        Dim dAvgConc As Double
        Dim bfolderGood As Boolean
        Dim dataSetCount As DataSet
        Dim dataSetPar As DataSet
        Dim dataSetSampleTime As DataSet
        Dim dataPoint As DataPoint

        Dim instrument As Devices.ConfigInstrument

        Dim dMinVolumelimitFt3 As Double
        Dim locationConfig As Bribelio.DortaTra.Service.ParticleStandards.ConfigStdReportLocation
        Dim cell As FarPoint.Win.Spread.Cell
        Dim sheetview As FarPoint.Win.Spread.SheetView
        Dim iCol As Integer
        Dim bSkipRecord As Boolean
        Dim sRev As Status

        ' Nothing entries are skipped completely: no row and no per-location sample check.
        For Each locationConfig In m_cfgReport.Locations
            If locationConfig Is Nothing Then
                Continue For
            End If

            'local variable initialization
            Dim dAccumulatedTimes As Double

            ' The per-location sums are reset for each location so the averages stay per location.
            ' iTotalCount is deliberately not reset.
            dRunningTotal = 0
            dAvgConc = 0
            dAccumulatedTimes = 0

            iSamples = 0
            dMinSampleVolume = -1D 'set to undefined

            sheetview = m_ctrlTable.ActiveSheet
            ' The location row is appended at the bottom, below the headings written by
            ' BuildTableDataHeader.
            sheetview.RowCount += 1

            iCol = 0
            cell = m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iCol)
            cell.CellType = m_ctHeader
            cell.Locked = True
            cell.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
            cell.Text = locationConfig.LocationName

            'get the preferred width or 140 pixels
            Dim nWidth As Integer = m_ctrlTable.ActiveSheet.GetPreferredCellSize(cell.Row.Index, cell.Column.Index).Width
            ' The location column is at least 140 pixels wide and is widened only when that
            ' exceeds its current width. For example, a preferred width of 90 becomes 140, and a
            ' 120-pixel column is set to 154 (140 × 1.1).
            nWidth = System.Math.Max(nWidth, 140)
            If nWidth > cell.Column.Width Then
                cell.Column.Width = nWidth * 1.1F
            End If
            cell = Nothing

            reportDataReader.LocationID = locationConfig.LocationID

            ' Loads the data for the current LocationID within the configured time range and size.
            reportDataReader.Load()

            ' With no data, or with any of the three dataset lists missing, the row keeps only the
            ' location name. The per-location sample check below still runs, with iSamples at 0.
            If reportDataReader.HasData = True AndAlso reportDataReader.NormalizedParticleDataSets IsNot Nothing AndAlso
                reportDataReader.SampleVolumeDataSets IsNot Nothing AndAlso reportDataReader.SampleTimeDataSets IsNot Nothing Then

                'now loop through the dataSet Readings
                For iReading As Integer = (reportDataReader.NormalizedParticleDataSets.Count - 1) To 0 Step -1
                    ' Readings are visited from last to first. The count, normalized, time and
                    ' volume lists share the index iReading, and within a reading all four are
                    ' read at the same stored index, so they must stay aligned.
                    dataSetCount = reportDataReader.ParticleCountDataSets(iReading)
                    dataSetPar = reportDataReader.NormalizedParticleDataSets(iReading)

                    If dataSetCount Is Nothing OrElse dataSetPar Is Nothing Then
                        Continue For
                    End If

                    ' Empty datasets contribute nothing and are skipped.
                    If dataSetCount.Count < 1 OrElse dataSetPar.Count < 1 Then
                        Continue For
                    End If

                    'assume the datasetReader will log serial number changes so the last entry will be valid through posterity, so check the serial number and baud rate
                    If dataSetPar.Config Is Nothing Then
                        Continue For
                    End If

                    'get the instrument at this point
                    instrument = DortaTra.Database.Instrumentation.Devices.InstrumentServices.Items(dataSetPar.Config.InstrumentID)

                    ' A reading whose instrument ID is not found in InstrumentServices is skipped
                    ' without any exclusion message.
                    If instrument Is Nothing Then
                        Continue For
                    End If

                    'check the flow rate for this instrument
                    If instrument.FlowRate < rules.MinFlowRate Then
                        ' A flow rate below the rules' minimum drops the whole reading and
                        ' triggers the flow-rate exclusion message.
                        bFlowTooSmall = True
                        Continue For
                    End If

                    ' Records whether this reading contributed any accepted point, which decides
                    ' whether its instrument is listed.
                    bfolderGood = False
                    ' StoredIndex is positioned at the first point and advanced only at the end of
                    ' the loop body. Every path must reach that Next call, which is why the loop
                    ' contains no Continue.
                    dataSetPar.StoredIndex.First()


                    'for each particle size look for start time
                    While dataSetPar.StoredIndex.IsValid
                        bSkipRecord = False
                        dataPoint = dataSetPar(dataSetPar.StoredIndex.Index)
                        'look at the status of the reading
                        sRev = dataPoint.Status

                        ' Any of these status flags marks the point as skipped. Several can be set
                        ' at once, and each adds its own message later.
                        If sRev.IsServiceSet = True OrElse sRev.IsBadSamplerSet Then
                            'if the bad sampler bit is set
                            breasonXX = True
                            bSkipRecord = True
                        End If

                        If sRev.IsBadLaserSet = True Then
                            breasonBadLaser = True
                            bSkipRecord = True
                        End If

                        If sRev.IsBadFlowSet = True Then
                            breasonBadFlow = True
                            bSkipRecord = True
                        End If

                        If bSkipRecord = False Then

                            'check the sample time of the reading
                            dataSetSampleTime = reportDataReader.SampleTimeDataSets(iReading)
                            If dataSetSampleTime IsNot Nothing Then
                                ' The sample time is read at the same stored index from this
                                ' reading's time dataset, then converted to seconds.
                                dataPoint = dataSetSampleTime(dataSetPar.StoredIndex.Index)
                                dReading = dataPoint.Value

                                'convert the sample time to seconds
                                dReading = DortaTra.Database.DataSets.UnitServices.Convert(dReading, dataSetSampleTime.Units, UnitTypes.Seconds)

                                'check the sample time
                                If CInt(dReading) < rules.MinSampleTime Then
                                    ' CInt rounds to the nearest whole second (ties to even)
                                    ' before the comparison, so 59.6 s counts as 60 against a 60 s
                                    ' minimum.
                                    bTimeTooSmall = True

                                Else

                                    'read the sample volume
                                    dataSetSampleTime = reportDataReader.SampleVolumeDataSets(iReading)
                                    ' dataSetSampleTime is reused here for the volume dataset of
                                    ' the same reading.
                                    If dataSetSampleTime IsNot Nothing Then
                                        dataPoint = dataSetSampleTime(dataSetPar.StoredIndex.Index)
                                        dReading = dataPoint.Value
                                        'normalize the volume to feet3 for the comparison
                                        dReading = DortaTra.Database.DataSets.UnitServices.Convert(dReading, dataSetSampleTime.Units, UnitTypes.FeetCubed)

                                        'get the minimum sample volume for the class level and the largest particle size
                                        dMinVolumelimitFt3 = rules.MinSampleVolume(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, largestParticleSize)

                                        ' The reading and the limit, both in ft³, are rounded to
                                        ' three places by the same helper before comparison. The
                                        ' limit is looked up for the largest size, not the current
                                        ' one.
                                        dReading = Math.RoundToDecimalPlace(dReading, 3)
                                        dMinVolumelimitFt3 = Math.RoundToDecimalPlace(dMinVolumelimitFt3, 3)

                                        ' In the excluded case the volume check is skipped, so
                                        ' every volume that passed the time check is accepted.
                                        If dReading < dMinVolumelimitFt3 AndAlso Not bExcludeData Then
                                            bVolumeTooSmall = True
                                        Else

                                            dAccumulatedTimes += dReading

                                            'convert volume to the report sample volume units
                                            dReading = DortaTra.Database.DataSets.UnitServices.Convert(dReading, UnitTypes.FeetCubed, rules.SampleVolumeUnits)

                                            'set the dMinSampleVolume or (-1 if not set yet, else)
                                            If dMinSampleVolume < -0.5 OrElse dReading < dMinSampleVolume Then
                                                ' Keeps the smallest accepted volume in report
                                                ' units; for example, volumes 2.83 and 1.42 leave
                                                ' 1.42.
                                                dMinSampleVolume = dReading
                                            End If

                                            'look at the count
                                            'sum the particle size total count
                                            dataSetSampleTime = reportDataReader.ParticleCountDataSets(iReading)
                                            ' Counts and concentration are added, and the sample
                                            ' counted, only when the count dataset is present.
                                            If dataSetSampleTime IsNot Nothing Then

                                                dataPoint = dataSetSampleTime(dataSetPar.StoredIndex.Index)
                                                dReading = dataPoint.Value

                                                ' The raw count is summed here and divided by
                                                ' iSamples when the row is written.
                                                dRunningTotal += dReading

                                                'sum the concentration total value
                                                dataPoint = dataSetPar(dataSetPar.StoredIndex.Index)
                                                dReading = dataPoint.Value

                                                ' Concentration is converted into
                                                ' rules.ConcentrationUnits before summing, so the
                                                ' average uses the same units as the limit.
                                                dReading = DortaTra.Database.DataSets.UnitServices.Convert(dReading, dataSetPar.Units, rules.ConcentrationUnits)
                                                dAvgConc += dReading

                                                dataPoint = dataSetCount(dataSetPar.StoredIndex.Index)
                                                dReading = dataPoint.Value

                                                ' iSamples counts only points that passed every
                                                ' check above.
                                                iSamples += 1
                                                bfolderGood = True

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If

                        ' Runs on every iteration, including skipped points, so the loop always
                        ' reaches the end of the dataset.
                        dataSetPar.StoredIndex.Next()
                    End While

                    'add to m_colInstruments if not there already
                    If bfolderGood AndAlso (m_colInstruments IsNot Nothing) Then
                        ' Each InstrumentID is listed once, even when it appears in several
                        ' readings or locations.
                        If m_colInstruments.Contains(instrument.InstrumentID) = False Then
                            m_colInstruments.Add(instrument)
                        End If
                    End If
                Next

                ' Carry the count over to the total count
                iTotalCount += iSamples

                ' Number of samples
                iCol += 1
                ' Cells are written left to right by stepping iCol from 0, matching the heading
                ' columns.
                cell = m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iCol)
                cell.CellType = GetNumberCellType(0)
                cell.Locked = True
                cell.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                ' With zero samples the cell is left empty rather than showing 0. The following
                ' cells do the same.
                If iSamples > 0 Then
                    cell.Value = iSamples
                End If
                cell = Nothing


                ' Minimum volume
                iCol += 1
                cell = m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iCol)
                Dim nDecimals = rules.SampleVolumeUnits.DecimalPlaces(DataTypes.SampleVolume)
                cell.CellType = GetNumberCellType(1)
                cell.Locked = True
                cell.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                If iSamples > 0 Then
                    cell.Value = dMinSampleVolume
                End If
                cell = Nothing

                ' Average particle counts
                iCol += 1
                cell = m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iCol)
                cell.CellType = GetNumberCellType(1)
                cell.Locked = True
                cell.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                If iSamples > 0 Then
                    ' Average count is the total divided by the samples; for example, 300 over 3
                    ' samples gives 100.
                    dReading = dRunningTotal / iSamples

                    cell.Value = dReading
                End If
                cell = Nothing

                ' Average concentration
                iCol += 1
                cell = m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iCol)
                cell.CellType = GetNumberCellType(1)
                cell.Locked = True
                If bExcludeData Then
                    ' In the excluded case the average cell spans two columns, taking the place of
                    ' the missing status column.
                    cell.ColumnSpan = 2
                End If
                cell.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                ' Average concentration is the summed concentration divided by the samples. It
                ' turns red only when a non-negative limit is exceeded; for example, against 3520
                ' an average of 3600 is red and 3000 is not. A negative limit never colours the
                ' cell.
                If iSamples > 0 And instrument IsNot Nothing Then
                    dReading = dAvgConc / iSamples
                    cell.Value = dReading
                    If Not bExcludeData Then
                        If dMinConcLimit >= 0 AndAlso dReading > dMinConcLimit Then
                            cell.ForeColor = Color.Red
                        End If
                    End If
                End If
                cell = Nothing

                'Status
                If Not bExcludeData Then
                    iCol += 1
                    cell = m_ctrlTable.ActiveSheet.Cells(m_ctrlTable.ActiveSheet.RowCount - 1, iCol)
                    cell.CellType = m_ctHeader
                    cell.Locked = True

                    cell.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    If iSamples > 0 Then
                        ' Passes when the limit is at least dReading, so a value equal to the
                        ' limit passes. dReading was set to the average concentration when the
                        ' cell above was written.
                        If dMinConcLimit >= dReading Then
                            cell.Text = Strings.Pass
                        Else
                            cell.Text = Strings.Fail
                            cell.ForeColor = Color.Red
                        End If
                    End If
                    cell = Nothing
                End If

                'get the location max
                If iSamples > 0 AndAlso ((dMaxAvgAllLocations < 0D) Or (dReading > dMaxAvgAllLocations)) Then
                    ' Keeps the highest average over the locations with samples; for example,
                    ' averages 12, 35 and 20 leave 35, and a negative starting value is replaced
                    ' by the first average.
                    dMaxAvgAllLocations = dReading
                End If

            End If


            ' Checked for every non-Nothing location, including those without data. A location
            ' with no samples therefore sets breason50 whenever the minimum is above zero.
            If iSamples < rules.MinLocationSamples(m_cfgReport.ClassLevel) Then
                breason50 = True
            End If

        Next

        'Data table summary statics

        Dim sExplanation As String


        'report the reasons it has to be excluded
        If colExcludeStrings IsNot Nothing Then
            ' Exclusion messages are added only when a collection is supplied, each at most once
            ' per call, in this fixed order.
            If breasonXX Then
                'Particle Counter Not Present
                sExplanation = Strings.StandardReportExcludedSamplesWithBadInstruments
                colExcludeStrings.Add(sExplanation)
            End If

            If breasonBadLaser Then
                sExplanation = Strings.StandardReportExcludedSamplesWithBadLaser
                colExcludeStrings.Add(sExplanation)
            End If

            If breasonBadFlow Then
                sExplanation = Strings.StandardReportExcludedSamplesWithBadFlow
                colExcludeStrings.Add(sExplanation)
            End If

            If bTimeTooSmall Then
                sExplanation = Strings.StandardReportExcludedSamplesWithTooSmallSampleTimes
                ' The message includes the rules' minimum sample time.
                colExcludeStrings.Add(String.Format(sExplanation, rules.MinSampleTime))
            End If

            If bVolumeTooSmall Then
                Dim decFormat As String = rules.SampleVolumeUnits.DecimalFormat(DataTypes.SampleVolume)
                ' dMinSampleVolume is reused to hold the limit converted from ft³ into report
                ' units, formatted with that unit's decimal format.
                dMinSampleVolume = rules.MinSampleVolume(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, largestParticleSize)
                dMinSampleVolume = DortaTra.Database.DataSets.UnitServices.Convert(dMinSampleVolume, UnitTypes.FeetCubed, rules.SampleVolumeUnits)

                sExplanation = Strings.StandardReportExcludedSamplesWithTooSmallSampleVolumes
                sExplanation = String.Format(sExplanation, dMinSampleVolume.ToString(decFormat), rules.SampleVolumeUnits.NameShort)
                colExcludeStrings.Add(sExplanation)
            End If

            'Error message for flow rate if not undefined
            If bFlowTooSmall Then
                dMinSampleVolume = rules.MinFlowRate()

                sExplanation = Strings.StandardReportExcludedSamplesWithTooSmallFlowRates
                ' The minimum flow rate is shown with two decimals; for example, 0.5 appears as
                ' 0.50.
                sExplanation = String.Format(sExplanation, rules.MinFlowRate.ToString("0.00"))
                colExcludeStrings.Add(sExplanation)
            End If

        End If

        'report the aggregate reasons it cant be grade
        If colErrorStrings IsNot Nothing Then
            'Check if there are no defined classLimits for the size and bail
            dMinConcLimit = rules.ConcentrationLimit(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, typeParticleSize)
            ' A negative limit means no class limit exists for this size. EU GMP rules get the
            ' "grade" wording and all other rules the "classify" wording. This uses the rules
            ' lookup again, not MDescriptorLimit.
            If dMinConcLimit < 0 Then
                If TypeOf rules Is Bribelio.DortaTra.Service.ParticleStandards.EU.StdRulesEuGmp Then
                    sExplanation = Strings.StandardReportCantGradeParticleSizeNotSupported
                Else
                    sExplanation = Strings.StandardReportCantClassifyParticleSizeNotSupported
                End If

                colErrorStrings.Add(sExplanation)

            End If

            'confirm the minimum number of locations
            Dim nMinVal = rules.MinLocations(m_cfgReport.ClassLevel, m_cfgReport.RoomAirFlow, roomAreaMetersSq)

            ' The number of list entries, Nothing entries included, is compared with the rules'
            ' minimum for the class, air flow and area in square metres.
            If m_cfgReport.Locations.Count < nMinVal Then
                'cannot classify (need at least iLMin locations)
                sExplanation = Strings.StandardReportCantClassifyNeedAtLeastXLocations
                sExplanation = String.Format(sExplanation, nMinVal.ToString())
                colErrorStrings.Add(sExplanation)
            End If

            'room total sample count needs to be >= the max sampling locations
            nMinVal = rules.MinRoomSamples(m_cfgReport.ClassLevel, m_cfgReport.RoomAirFlow, roomAreaMetersSq, m_cfgReport.Locations.Count)

            ' Accepted samples over the whole room are compared with the rules' room minimum,
            ' which also depends on the location count.
            If iTotalCount < nMinVal Then
                'cannot classify (need at least NoSamples samples in room)
                sExplanation = Strings.StandardReportCantClassifyNeedAtLeastXSamplesInRoom
                sExplanation = String.Format(sExplanation, nMinVal.ToString())
                colErrorStrings.Add(sExplanation)
            End If


            ' One message covers every location that fell short, quoting the per-location minimum.
            If breason50 Then
                'cannot classify (need at least NoSamples samples in EVERY LOCATION)
                nMinVal = rules.MinLocationSamples(m_cfgReport.ClassLevel)
                sExplanation = Strings.StandardReportCantClassifyNeedAtLeastXSamplesPerLocation
                sExplanation = String.Format(sExplanation, nMinVal.ToString())
                colErrorStrings.Add(sExplanation)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Build statistics portion of report table
    ''' </summary>
    ''' <param name="typeParticleSize"></param>
    ''' <param name="iDataRowBegin"></param>
    ''' <param name="iDataRowEnd"></param>
    ''' <param name="colErrorStrings"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub BuildTableDataStatistics(typeParticleSize As DataType, largestParticleSize As DataType, iDataRowBegin As Integer, iDataRowEnd As Integer, colErrorStrings As System.Collections.Specialized.StringCollection, dMaxAvgAllLocations As Double, ByRef bParicleSizePassed As Boolean)

        ' Appends the statistics rows under one size's data. The class-5 / "5.0" case with no
        ' positive limit gets a single descriptor row; every other case gets minimum volume, class
        ' limit and result rows. When there are no cannot-classify messages it also classifies by
        ' the maximum location average and raises m_clsRoom. The size result goes back through
        ' bParicleSizePassed.
        Dim iCondRow = -1
        Dim dClassLimit As Double
        Dim bExcludeData = False
        Dim bParticleSizePassed = True 'sets if the particlSize is passed, fail on any location, mark this room report as Fail
        Dim rules As Bribelio.DortaTra.Service.ParticleStandards.StdRules

        If m_ctrlTable Is Nothing OrElse m_cfgReport Is Nothing Then
            Return
        End If

        rules = Bribelio.DortaTra.Service.ParticleStandards.StdServices.StandardRules(m_cfgReport.StandardType)
        If rules Is Nothing Then
            Return
        End If

        dClassLimit = rules.ConcentrationLimit(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, typeParticleSize)

        ' The descriptor case needs a limit of zero or less, class name "5" and size "5.0". The
        ' limit is then set to 29, the same value as MDescriptorLimit, and the pass flag stays
        ' True.
        If dClassLimit <= 0 AndAlso
            m_cfgReport.ClassLevel.Name = "5" AndAlso typeParticleSize.TypeString = "5.0" Then
            bExcludeData = True
            dClassLimit = 29
        End If

        With m_ctrlTable.ActiveSheet

            Dim namedStyle As FarPoint.Win.Spread.NamedStyle
            ' The named style is created once per control and found on later calls, so repeated
            ' builds do not add duplicates.
            namedStyle = m_ctrlTable.NamedStyles.Find("StatisticHeader")

            If namedStyle Is Nothing Then
                namedStyle = New FarPoint.Win.Spread.NamedStyle("StatisticHeader")
                If namedStyle IsNot Nothing Then
                    namedStyle.CellType = m_ctHeader
                    namedStyle.BackColor = SystemColors.Control
                    namedStyle.Border = m_cellBorderHeader
                    namedStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    namedStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    namedStyle.Locked = True
                    m_ctrlTable.NamedStyles.Add(namedStyle)
                End If
            End If

            ' Builds an A1-style range from the last column's label and 1-based row numbers; with
            ' the last column labelled F and rows 2 to 9, this gives "F3:F10".
            Dim strRangeAvgConc As String = .Columns(.ColumnCount - 1).Label + (iDataRowBegin + 1).ToString + ":" + .Columns(.ColumnCount - 1).Label + (iDataRowEnd + 1).ToString

            Dim DefaultAverConcColumnLineBorder2 = New FarPoint.Win.LineBorder(SystemColors.ControlDark, 1, False, True, False, False)

            ' Add to control
            If bExcludeData Then
                .RowCount += 1
                With .Cells(.RowCount - 1, 0)
                    .StyleName = "StatisticHeader"
                    .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount

                    .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    ' A single merged row formatted with the limit and the size's type string.
                    .Text = String.Format(Strings.MDescriptor, dClassLimit, typeParticleSize.TypeString)
                End With

            Else

                ' The row index is captured before RowCount grows, so the label and the value both
                ' target the new row.
                Dim iRowDClass = .RowCount

                .RowCount += 1
                With .Cells(iRowDClass, 0)
                    .StyleName = "StatisticHeader"
                    ' The label spans every column but the last; the value goes into the last
                    ' column.
                    .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount - 1
                    .Text = String.Format(Strings.StandardReportStatisticMinSampleVolumeLimit, rules.SampleVolumeUnits.NameShort)
                End With

                With .Cells(iRowDClass, .ColumnCount - 1)

                    Dim dMinSampleVolume = rules.MinSampleVolume(m_cfgReport.ClassLevel, m_cfgReport.RoomStatus, largestParticleSize)
                    dMinSampleVolume = DortaTra.Database.DataSets.UnitServices.Convert(dMinSampleVolume, UnitTypes.FeetCubed, rules.SampleVolumeUnits)
                    ' The volume is shown only when the class limit is defined; otherwise the
                    ' "none" text is shown.
                    If dClassLimit >= 0 Then
                        .CellType = GetNumberCellType(3)
                        .Value = dMinSampleVolume
                    Else
                        .Locked = True
                        .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                        .Text = Strings.StandardReportClassLimitNone
                    End If
                End With

                Dim clsLocation As Bribelio.DortaTra.Service.ParticleStandards.ClassLevel
                ' Defaults to CannotClassify and is replaced only when the error collection is
                ' Nothing or empty.
                clsLocation = Bribelio.DortaTra.Service.ParticleStandards.ClassLevel.CannotClassify

                Dim dMaxAvgAllLocationsLocal As Double

                If colErrorStrings Is Nothing OrElse colErrorStrings.Count <= 0 Then
                    dMaxAvgAllLocationsLocal = dMaxAvgAllLocations

                    ' Classifies by the highest location average, so the worst location sets the
                    ' class.
                    clsLocation = rules.Classify(m_cfgReport.RoomStatus, typeParticleSize, dMaxAvgAllLocationsLocal)
                End If

                'only compare if the limits are defined
                If dClassLimit >= 0 Then
                    ' Only sizes with a defined limit affect the room. m_clsRoom keeps whichever
                    ' class compares greatest (CompareTo > 0) across those sizes.
                    If m_clsRoom Is Nothing OrElse clsLocation.CompareTo(m_clsRoom) > 0 Then
                        m_clsRoom = clsLocation
                    End If
                End If

                ' Fails when the maximum average exceeds the limit; for example, 3600 against 3520
                ' fails and an equal value passes. With a negative, undefined limit, any
                ' non-negative maximum fails.
                If dMaxAvgAllLocations > dClassLimit Then bParticleSizePassed = False

                ' Class limit
                iCondRow = .RowCount
                .RowCount += 1
                With .Cells(iCondRow, 0)
                    .StyleName = "StatisticHeader"
                    .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount - 1
                    ' The label uses Config.ClassLevel.Name.
                    .Text = String.Format(Strings.StandardReportStatisticClassificationLimit, Config.ClassLevel.Name)
                End With

                With .Cells(iCondRow, .ColumnCount - 1)
                    .Locked = True
                    .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    If dClassLimit >= 0 Then
                        .CellType = GetNumberCellType(1)
                        .Value = dClassLimit
                    Else
                        ' A negative limit is shown as Undefined in red.
                        .Text = Strings.Undefined
                        .ForeColor = Color.Red
                    End If
                End With

                ' Class
                iCondRow = .RowCount
                .RowCount += 1
                With .Cells(iCondRow, 0)
                    .StyleName = "StatisticHeader"
                    .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount - 1
                    .Text = Strings.StandardReportStatisticClassification
                End With
                With .Cells(iCondRow, .ColumnCount - 1)
                    .Locked = True
                    .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Text = clsLocation.Name
                    Dim clsT = Bribelio.DortaTra.Service.ParticleStandards.ClassLevel.CannotClassify
                    ' CannotClassify shows the class name in red. Otherwise the class name is
                    ' replaced by Pass or Fail.
                    If clsT.CompareTo(clsLocation) = 0 Then
                        'this is a cannot classify of the room sizes skip the Pass Fail indicator
                        .Text = clsLocation.Name
                        .ForeColor = Color.Red
                    Else
                        If Not bParticleSizePassed Then
                            .Text = Strings.Fail
                            .ForeColor = Color.Red
                        Else
                            .Text = Strings.Pass
                        End If
                    End If
                End With
            End If

        End With

        ' Returns the size result to the caller; in the descriptor case it is always True.
        bParicleSizePassed = bParticleSizePassed
    End Sub

#End Region

#Region "     Rules/Strings"

#End Region

End Class
End Namespace
