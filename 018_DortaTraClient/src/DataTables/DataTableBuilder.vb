Imports System.Text
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Extensions
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports Bribelio.DortaTra.Service.DataTables
Imports Security
Imports Strings = DortaTra.Core.Strings

Namespace DataTables

   ''' <summary>
   '''   Class to build a datatable
   ''' </summary>
   Public Class DataTableBuilder
      Implements IDisposable

      ''' <summary>
      '''   Backing variable for <see cref="Control"/>
      ''' </summary>
      Private m_ctrlTable As FpSpread

      ''' <summary>
      '''   Backing variable for <see cref="Config"/>
      ''' </summary>
      Private m_cfgTable As ConfigDataTable

      ''' <summary>
      '''   Reads the datasets shown in the datatable
      ''' </summary>
      Private m_dataReader As DataSetReader

      ''' <summary>
      '''   Associates all the number cell types
      ''' </summary>
      Private m_colNumberCellTypes As Hashtable

      ''' <summary>
      '''   The text cell type used to display the headers
      ''' </summary>
      Private m_ctHeader As TextCellType

      ''' <summary>
      '''   The date/time cell type to display the time stamp
      ''' </summary>
      Private m_ctDateTime As DateTimeCellType

      ''' <summary>
      '''   The cell border for a header
      ''' </summary>
      Private m_cellBorderHeader As BevelBorder

      ''' <summary>
      '''   Maximum number of data rows allowed in the datatable
      ''' </summary>
      Const MaxRowCount = 150000

      ''' <summary>
      '''   Datatable has to be edited by user
      ''' </summary>
      Public ToBeEdited As Boolean = False

      ''' <summary>
      '''   Creates a new instance of a <see cref="DataTableBuilder"/>
      ''' </summary>
      Public Sub New()
         MyClass.New(Nothing, Nothing)
      End Sub

      ''' <summary>
      '''   Creates a new instance of a <see cref="DataTableBuilder"/>
      ''' </summary>
      ''' <param name="ctrlTable">
      '''   The <see cref="FpSpread"/> for displaying datatable
      ''' </param>
      ''' <param name="cfgTable">
      '''   A reference to a <see cref="ConfigDataTable"/> specifying
      '''   which datasets and which data to retrieve
      ''' </param>
      Public Sub New(ctrlTable As FpSpread, cfgTable As ConfigDataTable)
         MyBase.New()

         ' Header cells are static single-line text.
         m_ctHeader = New TextCellType()
         If (m_ctHeader IsNot Nothing) Then
            m_ctHeader.WordWrap = False
            m_ctHeader.Static = True
         End If

         m_ctDateTime = New DateTimeCellType()
         If (m_ctDateTime IsNot Nothing) Then
            m_ctDateTime.DateTimeFormat = DateTimeFormat.UserDefined
            ' The culture's short date with a 24-hour time. The caption row builds the same
            ' pattern.
            m_ctDateTime.UserDefinedFormat = System.Windows.Forms.Application.CurrentCulture.DateTimeFormat.ShortDatePattern & " HH:mm:ss"
         End If

         m_cellBorderHeader = New BevelBorder(BevelBorderType.Raised)

         m_colNumberCellTypes = New Hashtable(8)

         m_dataReader = New DataSetReader()

         MyClass.Control = ctrlTable
         m_cfgTable = cfgTable
      End Sub

      ''' <summary>
      '''   Gets or sets the <see cref="FpSpread"/> datatable is displayed in
      ''' </summary>
      Public Property Control As FpSpread
         Get
            Return m_ctrlTable
         End Get
         Set
            m_ctrlTable = Value
            If (m_ctrlTable IsNot Nothing) Then
               ' Turns off selection highlighting of cell, row and column blocks for this table.
               m_ctrlTable.SelectionBlockOptions = SelectionBlockOptions.None
            End If
         End Set
      End Property

      ''' <summary>
      '''   Gets or sets a reference to a <see cref="ConfigDataTable"/>
      ''' </summary>
      Public Property Config As ConfigDataTable
         Get
            Return m_cfgTable
         End Get
         Set
            m_cfgTable = Value
         End Set
      End Property

      ''' <summary>
      '''   Builds the datatable
      ''' </summary>
      ''' <returns>
      '''   <c>True</c> if successful; otherwise <c>false</c>
      ''' </returns>
      Public Function Build() As Boolean
         ' All three must be present before any rows are touched. Returning False here leaves a
         ' previously built table on the control unchanged.
         If (m_ctrlTable Is Nothing) OrElse (m_cfgTable Is Nothing) Then
            Return False
         ElseIf (m_cfgTable.DataSetList Is Nothing) Then
            Return False
         ElseIf (m_cfgTable.DataSetList.Items Is Nothing) Then
            Return False
         End If

         Return BuildTable()
      End Function

      ''' <summary>
      '''   Builds the datatable
      ''' </summary>
      ''' <returns>
      '''   <c>True</c> if successful; otherwise <c>false</c>
      ''' </returns>
      Private Function BuildTable() As Boolean
         ' Fails before anything is cleared when a member is missing. A failure in LoadData
         ' further down comes after the sheet has been emptied.
         If (m_cfgTable Is Nothing) OrElse (m_ctrlTable Is Nothing) OrElse (m_dataReader Is Nothing) Then
            Return False
         End If

         ' Do not render datagrid updates as they happen (improves performance considerably)
         m_ctrlTable.SuspendLayout()

         ' This resets the sheet completely, so repeated builds on the same control do not stack
         ' rows, spans or columns. From this point a failed load leaves the sheet empty.
         m_ctrlTable.ActiveSheet.ClearSpanCells()
         m_ctrlTable.ActiveSheet.RowCount = 0
         m_ctrlTable.ActiveSheet.ColumnCount = 0

         ' Load data first!
         Dim bResult As Boolean = LoadData()
         ' Everything below relies on every configured dataset having loaded. When LoadData fails,
         ' the reader is still cleared, layout resumes and the viewport is still set.
         If (bResult) Then
            ' Set table size
            ' Rows are set when building the table data
            ' Columns are set according to the number of instruments and 1 for the time stamp column
            m_ctrlTable.ActiveSheet.ColumnCount = m_cfgTable.DataSetList.Items.Count + 1

            ' Build the header of the data columns
            BuildTableDataHeader()
            ' The data header rows have already been added, so the current row count is the index
            ' of the first data row. For example, with three header rows the data starts at row 3.
            Dim iDataRowBegin As Integer = m_ctrlTable.ActiveSheet.RowCount ' Get starting index of the data rows

            ' Build the table data
            BuildTableData()
            ' The row count is read after BuildTableData, so the range also covers the single
            ' placeholder row written when there is no data. It also covers the rows built before
            ' the row cap stopped the loop.
            BuildTableStatistics(iDataRowBegin, m_ctrlTable.ActiveSheet.RowCount - 1)

            ' Set columns width
            Dim g As Graphics = m_ctrlTable.CreateGraphics()
            If (g IsNot Nothing) Then
               ' Determine width of the time stamp column
               Dim col As Column = m_ctrlTable.ActiveSheet.Columns(0)
               If (col IsNot Nothing) Then
                  ' The time stamp column is at least as wide as this sample string plus 10%,
                  ' whichever is larger. A wider header text set earlier is kept.
                  Dim size As SizeF = g.MeasureString("00/00/0000 00:00:00", m_ctrlTable.Font)
                  col.Width = Math.Max(col.Width, size.Width * 1.1!)
               End If

               ' Now determine the max width of all other columns, except for the time stamp column as indicated by index 0
               For Each col In m_ctrlTable.ActiveSheet.Columns
                  If (col IsNot Nothing) Then
                     If (col.Index > 0) Then
                        ' Every data column gets the same minimum width taken from this sample
                        ' value. Math.Max keeps any wider header width.
                        Dim size As SizeF = g.MeasureString("000000000000.000", m_ctrlTable.Font)
                        col.Width = Math.Max(col.Width, size.Width * 1.1!)
                     End If
                  End If
               Next

               ' The Graphics object comes from CreateGraphics, so it is released here once the
               ' widths are measured.
               g.Dispose()
            End If

            ' Build the table header
            BuildTableHeader()
         End If

         ' Clean up dataset
         m_dataReader.Clear()

         m_ctrlTable.ResumeLayout()

         ' Always scroll to last row if configured for rolling duration
         If (m_cfgTable.DurationType = DurationType.RollingDuration) Then
            ' A rolling range ends at the current time, so the newest rows at the bottom are
            ' scrolled into view. A fixed range opens at the first row.
            m_ctrlTable.SetViewportTopRow(m_ctrlTable.GetRowViewportCount() - 1, m_ctrlTable.ActiveSheet.RowCount - 1)
         Else
            m_ctrlTable.SetViewportTopRow(m_ctrlTable.GetRowViewportCount() - 1, 0)
         End If

         Return bResult
      End Function

      ''' <summary>
      '''   Loads data to be displayed in table
      ''' </summary>
      ''' <returns>
      '''   <c>True</c> if successful; otherwise <c>false</c>
      ''' </returns>
      Private Function LoadData() As Boolean
         If (m_cfgTable Is Nothing) OrElse (m_dataReader Is Nothing) Then
            Return False
         End If

         Dim startTime As Date
         Dim endTime As Date

         ' Get configured time span
         If (m_cfgTable.DurationType = DurationType.RollingDuration) Then
            ' A rolling range always ends at the moment of loading. For example, a RollingDuration
            ' of 1 hour loaded at 14:00:00 covers 13:00:00 to 14:00:00.
            endTime = Date.Now
            startTime = endTime.Subtract(m_cfgTable.RollingDuration)
         Else
            startTime = m_cfgTable.StartTime
            endTime = m_cfgTable.EndTime
         End If

         ' Drops datasets from any earlier build before the new time range is applied.
         m_dataReader.Clear() ' Clean up dataset
         ' The caption row later shows the reader's StartTime and EndTime, not the values computed
         ' here.
         If (m_dataReader.SetTimeRange(startTime, endTime) = False) Then
            Return False
         End If

         ' Load all configured datasets
         For Each config As ConfigDataSetListItem In m_cfgTable.DataSetList.Items
            ' A single null entry or a single failed load fails the whole load. In that case
            ' nothing is displayed, rather than a table with missing columns.
            If (config Is Nothing) Then
               Return False
            ElseIf (m_dataReader.Load(config.DataSetID) = False) Then
               Return False
            End If
         Next

         Return True
      End Function

      ''' <summary>
      '''   Builds the table header
      ''' </summary>
      Private Sub BuildTableHeader()
         If (m_ctrlTable Is Nothing) OrElse (m_dataReader Is Nothing) Then
            Return
         End If

         Dim iFrozenRows As Integer = 0
         ' The signature caption needs a real user: UserID -1 never gets a signature row.
         Dim user As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser

         ' Add table header showing who created it if configured (need a valid user here)
         If (user IsNot Nothing) AndAlso (user.UserID <> Global.Security.ConfigUser.InvalidUserID) AndAlso (DortaTra.Database.Properties.PropertyManager.Get("signature_show_line", False)) AndAlso (DortaTra.Database.Properties.PropertyManager.Get("signature_show_name", False)) Then
            ' Inserts at the top, above the column header rows. This runs after the data and
            ' statistics are built, so every existing row moves down by one.
            m_ctrlTable.ActiveSheet.Rows.Add(iFrozenRows, 1)
            With m_ctrlTable.ActiveSheet.Cells(iFrozenRows, 0)
               .CellType = m_ctHeader
               .Locked = True
               .Border = m_cellBorderHeader
               .BackColor = SystemColors.Control
               .VerticalAlignment = CellVerticalAlignment.Center
               ' The cell spans every column, so its text is not limited to the width of the time
               ' stamp column. Column widths have already been set, so the caption text has no
               ' effect on them.
               .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
               Dim strText As String = String.Format(Strings.DataTableHeaderSignature, user.NameFull)
               .Text = strText
            End With
            iFrozenRows += 1
         End If

         ' Add table header showing time range
         m_ctrlTable.ActiveSheet.Rows.Add(iFrozenRows, 1)
         With m_ctrlTable.ActiveSheet.Cells(iFrozenRows, 0)
            .CellType = m_ctHeader
            .Locked = True
            .Border = m_cellBorderHeader
            .BackColor = SystemColors.Control
            .VerticalAlignment = CellVerticalAlignment.Center
            .ColumnSpan = m_ctrlTable.ActiveSheet.ColumnCount
            Dim strDateTimePattern As String = System.Windows.Forms.Application.CurrentCulture.DateTimeFormat.ShortDatePattern & " HH:mm:ss"
            Dim strText As String = String.Format(Strings.DataTableTimeRange, m_dataReader.StartTime.ToString(strDateTimePattern), m_dataReader.EndTime.ToString(strDateTimePattern))
            .Text = strText
         End With
         iFrozenRows += 1

         ' Add to the preexisting frozen rows
         If (m_ctrlTable.ActiveSheet.FrozenRowCount > 0) Then
            m_ctrlTable.ActiveSheet.FrozenRowCount += iFrozenRows
         End If
      End Sub

      ''' <summary>
      '''   Builds the data portion of the table
      ''' </summary>
      Private Sub BuildTableData()
         If (m_cfgTable Is Nothing) OrElse (m_ctrlTable Is Nothing) OrElse (m_dataReader Is Nothing) Then
            Return
         End If

         ' Finally display the data itself
         Dim dt As DataStructures.DataSets.DataSet
         Dim dp As DataPoint

         ' Default init
         Dim dataStatus As New Status(StatusBits.None) ' We start with nothing
         For iCol As Integer = m_ctrlTable.ActiveSheet.Columns.Count - 1 To 1 Step -1
            m_ctrlTable.ActiveSheet.Columns(iCol).Tag = dataStatus
         Next

         ' Go to first entry
         For Each config As ConfigDataSetListItem In m_cfgTable.DataSetList.Items
            If (config Is Nothing) Then
               Continue For
            Else
               dt = m_dataReader.get_DataSet(config.DataSetID)
               If (dt IsNot Nothing) Then
                  dt.StoredIndex.First()
               End If
            End If
         Next

         ' Now add all data by columns
         If (m_dataReader.HasData()) Then
            Dim bDataSetsAtEnd As Boolean
            Dim currentDateTime As Date

            Do
               ' Prepare
               bDataSetsAtEnd = True
               For Each config As ConfigDataSetListItem In m_cfgTable.DataSetList.Items
                  If (config Is Nothing) Then
                     Continue For
                  Else
                     dt = m_dataReader.get_DataSet(config.DataSetID)
                     If (dt IsNot Nothing) AndAlso (dt.StoredIndex.IsValid) Then
                        dp = CType(dt(dt.StoredIndex.Index), DataPoint)
                        ' Get the earliest time stamp of all datapoints
                        If (bDataSetsAtEnd) OrElse (currentDateTime > dp.TimeStamp) Then
                           bDataSetsAtEnd = False
                           dp = dt(dt.StoredIndex.Index)
                           currentDateTime = dp.TimeStamp
                        End If
                     End If
                  End If
               Next

               ' Loop termination 
               If (bDataSetsAtEnd) Then
                  Exit Do
               ElseIf (m_ctrlTable.ActiveSheet.RowCount >= MaxRowCount) Then
                  ToBeEdited = True

                  Exit Sub
               End If

               ' Starting in a new row, set earliest timestamp
               With m_ctrlTable.ActiveSheet
                  .RowCount += 1
                  With .Cells(.RowCount - 1, 0)
                     .CellType = m_ctDateTime
                     .Locked = True
                     .Value = currentDateTime ' Set formatted datetime value
                  End With

                  ' Find and set data points with this earliest time stamp
                  For index As Integer = 0 To m_cfgTable.DataSetList.Items.Count - 1
                     Dim config As ConfigDataSetListItem = m_cfgTable.DataSetList.Items(index)
                     If (config Is Nothing) Then
                        Continue For
                     Else
                        dt = m_dataReader.get_DataSet(config.DataSetID)
                        If (dt IsNot Nothing) Then
                           ' Get the correct configuration for that data
                           Dim cfg As ConfigDataSet = dt.Config
                           If (cfg IsNot Nothing) Then
                              If (dt.StoredIndex.IsValid) Then
                                 dp = CType(dt(dt.StoredIndex.Index), DataPoint)
                                 ' Equality with the merge stamp is what decides whether this
                                 ' dataset contributes to the row. Its cursor advances only in
                                 ' that case, so points never get lost or duplicated.
                                 If (currentDateTime.Equals(dp.TimeStamp)) Then
                                    ' Set numeric value
                                    With .Cells(.RowCount - 1, index + 1)
                                       ' The cell type is shared per number of decimal places
                                       ' through GetNumberCellType. Its decimal places come from
                                       ' the dataset's units for this data type.
                                       .CellType = GetNumberCellType(dt.Units.DecimalPlaces(cfg.DataType)) ' Make sure cell type exists
                                       .Locked = True
                                       .Value = dp.Value
                                       ' Set tooltip and status marker if value has status
                                       If (dp.Status.IsGood() = False) Then
                                          .Tag = GetStatusMessage(dp.Status)
                                          .ForeColor = dp.Status.Color
                                          ' Keep track of column status
                                          dataStatus = CType(.Column.Tag, Status)
                                          ' ORs this point's status bits into the column's running
                                          ' status, so the column records every flag seen in it.
                                          .Column.Tag = New Status(dataStatus.Value Or dp.Status.Value)
                                       End If
                                    End With

                                    ' Increase pointer to data for this dataset
                                    dt.StoredIndex.Next()
                                 End If
                              End If
                           End If
                        End If
                     End If
                  Next
               End With
            Loop
         Else
            ' With no data, a single empty row spanning all data columns stands in for the table
            ' body. The statistics formulas still point at this row.
            With m_ctrlTable.ActiveSheet
               .RowCount += 1
               With .Cells(.RowCount - 1, 1)
                  .CellType = m_ctHeader
                  .Locked = True
                  .Text = String.Empty
                  .ColumnSpan = m_cfgTable.DataSetList.Items.Count
               End With
            End With
         End If
      End Sub

      ''' <summary>
      '''   Builds the column headers of the data portion of the table
      ''' </summary>
      Private Sub BuildTableDataHeader()
         If (m_cfgTable Is Nothing) OrElse (m_ctrlTable Is Nothing) OrElse (m_dataReader Is Nothing) Then
            Return
         End If

         ' Add header with serial number to each column
         Dim dt As DataStructures.DataSets.DataSet
         Dim dtCfg As ConfigDataSet
         Dim dtList As ConfigDataSetList = m_cfgTable.DataSetList
         If (dtList IsNot Nothing) AndAlso (dtList.Items IsNot Nothing) Then
            Dim config As ConfigDataSetListItem
            Dim iHeaderRow As Integer

            ' Which properties to show
            Dim bShowInstrumentName As Boolean = m_cfgTable.ShowInstrument
            ' Name and serial number are both controlled by ShowInstrument.
            Dim bShowInstrumentSerialNumber As Boolean = m_cfgTable.ShowInstrument
            Dim bShowLocation As Boolean = m_cfgTable.ShowLocation
            Dim bShowChannelName As Boolean = m_cfgTable.ShowChannel

            ' The data type row is always shown, so at least one header row is always added.
            Dim bShowDataType As Boolean = True

            ' The aggregate row is added for all columns as soon as any single dataset holds
            ' aggregate data.
            Dim bShowAggregateType As Boolean = False
            For Each config In dtList.Items
               If (config IsNot Nothing) Then
                  dt = m_dataReader.get_DataSet(config.DataSetID)
                  If (dt IsNot Nothing) Then
                     dtCfg = dt.Config
                     If (dtCfg IsNot Nothing) AndAlso (dtCfg.IsAggregateData) Then
                        bShowAggregateType = True

                        Exit For
                     End If
                  End If
               End If
            Next

            ' The unit row is added for all columns as soon as any single dataset has units other
            ' than None.
            Dim bShowUnitName As Boolean = False
            For Each config In dtList.Items
               If (config IsNot Nothing) Then
                  dt = m_dataReader.get_DataSet(config.DataSetID)
                  If (dt IsNot Nothing) Then
                     If (Not dt.Units.Equals(DataStructures.DataSets.UnitTypes.None)) Then
                        bShowUnitName = True

                        Exit For
                     End If
                  End If
               End If
            Next

            With m_ctrlTable.ActiveSheet
               ' Build the header
               ' Basic rows
               Dim iCurrentRow As Integer = .RowCount
               ' Optional rows; same order as they appear in the tooltip
               If (bShowInstrumentName) Then
                  .RowCount += 1
               End If
               If (bShowInstrumentSerialNumber) Then
                  .RowCount += 1
               End If
               If (bShowLocation) Then
                  .RowCount += 1
               End If
               If (bShowChannelName) Then
                  .RowCount += 1
               End If
               If (bShowDataType) Then
                  .RowCount += 1
               End If
               If (bShowAggregateType) Then
                  .RowCount += 1
               End If
               If (bShowUnitName) Then
                  .RowCount += 1
               End If

               'Only do cell population/iCurrentColumn increment if there are new rows
               If (iCurrentRow <> .RowCount) Then
                  ' Loop over columns where first column is timestamp which is created later
                  Dim iCurrentColumn As Integer = 0
                  For Each config In dtList.Items
                     If (config Is Nothing) Then
                        Continue For
                     Else
                        dt = m_dataReader.get_DataSet(config.DataSetID)
                        If (dt Is Nothing) Then
                           Continue For
                        Else
                           dtCfg = dt.Config
                           If (dtCfg Is Nothing) Then
                              Continue For
                           Else
                              ' Every column starts filling at the first header row and moves down
                              ' one row for each shown property.
                              iHeaderRow = iCurrentRow
                              ' Starts at 0 and is increased before use, so the first dataset
                              ' fills column 1; column 0 is the time stamp.
                              iCurrentColumn += 1

                              ' Add rows in the same order as they appear in the tooltip
                              If (bShowInstrumentName) Then
                                 With m_ctrlTable.ActiveSheet.Cells(iHeaderRow, iCurrentColumn)
                                    .CellType = m_ctHeader
                                    .Locked = True
                                    .BackColor = SystemColors.Control
                                    .HorizontalAlignment = CellHorizontalAlignment.Center
                                    .VerticalAlignment = CellVerticalAlignment.Bottom
                                    .Text = dtCfg.InstrumentName()
                                 End With
                                 iHeaderRow += 1
                              End If

                              If (bShowInstrumentSerialNumber) Then
                                 With m_ctrlTable.ActiveSheet.Cells(iHeaderRow, iCurrentColumn)
                                    .CellType = m_ctHeader
                                    .Locked = True
                                    .BackColor = SystemColors.Control
                                    .HorizontalAlignment = CellHorizontalAlignment.Center
                                    .VerticalAlignment = CellVerticalAlignment.Bottom
                                    .Text = dtCfg.InstrumentSerialNumber()
                                 End With
                                 iHeaderRow += 1
                              End If

                              If (bShowLocation) Then
                                 With m_ctrlTable.ActiveSheet.Cells(iHeaderRow, iCurrentColumn)
                                    .CellType = m_ctHeader
                                    .Locked = True
                                    .BackColor = SystemColors.Control
                                    .HorizontalAlignment = CellHorizontalAlignment.Center
                                    .VerticalAlignment = CellVerticalAlignment.Bottom
                                    .Text = dtCfg.LocationName()
                                 End With
                                 iHeaderRow += 1
                              End If

                              If (bShowChannelName) Then
                                 With m_ctrlTable.ActiveSheet.Cells(iHeaderRow, iCurrentColumn)
                                    .CellType = m_ctHeader
                                    .Locked = True
                                    .BackColor = SystemColors.Control
                                    .HorizontalAlignment = CellHorizontalAlignment.Center
                                    .VerticalAlignment = CellVerticalAlignment.Bottom
                                    .Text = dtCfg.ChannelName
                                 End With
                                 iHeaderRow += 1
                              End If

                              If (bShowDataType) Then
                                 With m_ctrlTable.ActiveSheet.Cells(iHeaderRow, iCurrentColumn)
                                    .CellType = m_ctHeader
                                    .Locked = True
                                    .BackColor = SystemColors.Control
                                    .HorizontalAlignment = CellHorizontalAlignment.Center
                                    .VerticalAlignment = CellVerticalAlignment.Bottom
                                    .Text = dtCfg.DataType.FullName
                                 End With
                                 iHeaderRow += 1
                              End If

                              If (bShowAggregateType) Then
                                 With m_ctrlTable.ActiveSheet.Cells(iHeaderRow, iCurrentColumn)
                                    .CellType = m_ctHeader
                                    .Locked = True
                                    .BackColor = SystemColors.Control
                                    .HorizontalAlignment = CellHorizontalAlignment.Center
                                    .VerticalAlignment = CellVerticalAlignment.Bottom
                                    .Text = dtCfg.AggregateType.Name
                                 End With
                                 iHeaderRow += 1
                              End If

                              If (bShowUnitName) Then
                                 With m_ctrlTable.ActiveSheet.Cells(iHeaderRow, iCurrentColumn)
                                    .CellType = m_ctHeader
                                    .Locked = True
                                    .BackColor = SystemColors.Control
                                    .HorizontalAlignment = CellHorizontalAlignment.Center
                                    .VerticalAlignment = CellVerticalAlignment.Bottom
                                    ' An empty short unit name leaves the cell blank instead of
                                    ' formatting an empty unit.
                                    If (dt.Units.NameShort.Length > 0) Then
                                       .Text = String.Format(Strings.DataTableHeaderUnits, dt.Units.NameShort)
                                    End If
                                 End With
                                 iHeaderRow += 1
                              End If
                           End If
                        End If
                     End If
                  Next

                  ' Add time stamp header
                  With m_ctrlTable.ActiveSheet.Cells(iCurrentRow, 0)
                     .CellType = m_ctHeader
                     .Border = m_cellBorderHeader
                     .BackColor = SystemColors.Control
                     .HorizontalAlignment = CellHorizontalAlignment.Center
                     .VerticalAlignment = CellVerticalAlignment.Bottom
                     .Text = Strings.DataTableHeaderTimeStamp
                     ' The time stamp header spans all header rows just added, for example 4 rows
                     ' when four properties are shown.
                     .RowSpan = m_ctrlTable.ActiveSheet.RowCount - iCurrentRow
                  End With

                  ' Configure frozen rows
                  m_ctrlTable.ActiveSheet.FrozenRowCount = m_ctrlTable.ActiveSheet.RowCount

                  ' Before setting columns widths, allow for this space
                  For Each col As Column In m_ctrlTable.ActiveSheet.Columns
                     If (col IsNot Nothing) Then
                        ' Each column gets 10% more than its preferred width for the header texts.
                        ' BuildTable only ever widens columns after this.
                        col.Width = col.GetPreferredWidth() * 1.1!
                     End If
                  Next
               End If
            End With
         End If
      End Sub

      ''' <summary>
      '''   Builds a <see cref="NumberCellType"/>
      ''' </summary>
      ''' <param name="iDecimalPlaces">
      '''   Number of decimal places
      ''' </param>
      ''' <returns>
      '''   A <see cref="NumberCellType"/> or <c>nothing</c>
      ''' </returns>
      Private Function GetNumberCellType(iDecimalPlaces As Integer) As NumberCellType
         Dim ctNumber As NumberCellType = Nothing
         If (m_colNumberCellTypes IsNot Nothing) Then
            ' Hashtable returns Nothing for a missing key, and that result is what triggers
            ' creating and caching a new type.
            ctNumber = CType(m_colNumberCellTypes.Item(iDecimalPlaces), NumberCellType)
            If (ctNumber Is Nothing) Then
               ctNumber = New NumberCellType()
               If (ctNumber IsNot Nothing) Then
                  ctNumber.LeadingZero = LeadingZero.UseRegional
                  ctNumber.DecimalPlaces = iDecimalPlaces
                  ' Values outside plus or minus this limit are outside the cell type's allowed
                  ' range.
                  ctNumber.MaximumValue = 99999999999999.0
                  ctNumber.MinimumValue = -99999999999999.0
                  m_colNumberCellTypes.Add(iDecimalPlaces, ctNumber)
               End If
            End If
         End If
         Return ctNumber
      End Function

      ''' <summary>
      '''   Builds the statistics portion of the table
      ''' </summary>
      Private Sub BuildTableStatistics(iDataRowBegin As Integer, iDataRowEnd As Integer)
         If (m_cfgTable Is Nothing) OrElse (m_ctrlTable Is Nothing) OrElse (m_cfgTable.DataSetList Is Nothing) Then
            Return
         End If

         With m_ctrlTable.ActiveSheet
            ' Add named style for the statistic header
            If (m_ctrlTable.NamedStyles.Find("StatisticHeader") Is Nothing) Then
               Dim namedStyle As New NamedStyle("StatisticHeader")
               If (namedStyle IsNot Nothing) Then
                  namedStyle.CellType = m_ctHeader
                  namedStyle.BackColor = SystemColors.Control
                  namedStyle.Border = m_cellBorderHeader
                  namedStyle.HorizontalAlignment = CellHorizontalAlignment.Right
                  namedStyle.Locked = True
                  m_ctrlTable.NamedStyles.Add(namedStyle)
               End If
            End If

            ' Add formula for average
            Dim iRowStatisticAverage As Integer = .RowCount
            .RowCount += 1
            .Cells(iRowStatisticAverage, 0).StyleName = "StatisticHeader"
            .Cells(iRowStatisticAverage, 0).Text = Strings.DataTableStatisticAverage

            ' Add formula for maximum value
            Dim iRowStatisticMax As Integer = .RowCount
            .RowCount += 1
            .Cells(iRowStatisticMax, 0).StyleName = "StatisticHeader"
            .Cells(iRowStatisticMax, 0).Text = Strings.DataTableStatisticMax

            ' Add formula for minimum value
            Dim iRowStatisticMin As Integer = .RowCount
            .RowCount += 1
            .Cells(iRowStatisticMin, 0).StyleName = "StatisticHeader"
            .Cells(iRowStatisticMin, 0).Text = Strings.DataTableStatisticMin

            ' Add formula for standard deviation
            Dim iRowStatisticStandardDeviation As Integer = .RowCount
            .RowCount += 1
            .Cells(iRowStatisticStandardDeviation, 0).StyleName = "StatisticHeader"
            .Cells(iRowStatisticStandardDeviation, 0).Text = Strings.DataTableStatisticStandardDeviation

            ' Add statistical info on status bits if there are flags
            ' First, find out which status bits are present in the data
            Dim dataStatus As New Status(StatusBits.None) ' We start with nothing
            For index As Integer = 1 To m_cfgTable.DataSetList.Items.Count
               dataStatus = New Status(dataStatus.Value Or CType(.Columns(index).Tag, Status).Value)
            Next

            ' Add them on a by need basis, in the exact same order as in the status tooltip text
            ' Default init
            Dim iRowService As Integer = -1
            If (dataStatus.IsServiceSet()) Then
               iRowService = .RowCount
               .RowCount += 1
               .Cells(iRowService, 0).StyleName = "StatisticHeader"
               .Cells(iRowService, 0).Text = Strings.DataTableStatisticService
            End If

            ' Default init
            Dim iRowBadLaser As Integer = -1
            If (dataStatus.IsBadLaserSet()) Then
               iRowBadLaser = .RowCount
               .RowCount += 1
               .Cells(iRowBadLaser, 0).StyleName = "StatisticHeader"
               .Cells(iRowBadLaser, 0).Text = Strings.DataTableStatisticBadLaser
            End If

            ' Default init
            Dim iRowBadFlow As Integer = -1
            If (dataStatus.IsBadFlowSet()) Then
               iRowBadFlow = .RowCount
               .RowCount += 1
               .Cells(iRowBadFlow, 0).StyleName = "StatisticHeader"
               .Cells(iRowBadFlow, 0).Text = Strings.DataTableStatisticBadFlow
            End If

            ' Default init
            Dim iRowBadSampler As Integer = -1
            If (dataStatus.IsBadSamplerSet()) Then
               iRowBadSampler = .RowCount
               .RowCount += 1
               .Cells(iRowBadSampler, 0).StyleName = "StatisticHeader"
               .Cells(iRowBadSampler, 0).Text = Strings.DataTableStatisticBadSampler
            End If

            ' Default init
            Dim iRowOverflow As Integer = -1
            If (dataStatus.IsOverflowSet()) Then
               iRowOverflow = .RowCount
               .RowCount += 1
               .Cells(iRowOverflow, 0).StyleName = "StatisticHeader"
               .Cells(iRowOverflow, 0).Text = Strings.DataTableStatisticOverflow
            End If

            ' Default init
            Dim iRowThreshold As Integer = -1
            If (dataStatus.IsThresholdSet()) Then
               iRowThreshold = .RowCount
               .RowCount += 1
               .Cells(iRowThreshold, 0).StyleName = "StatisticHeader"
               .Cells(iRowThreshold, 0).Text = Strings.DataTableStatisticThresholdExceeded
            End If

            ' The border draws only a top line. It separates the data from the statistics,
            ' starting at the average row.
            Dim tBorder As New LineBorder(SystemColors.ControlDark, 1, False, True, False, False)

            For index As Integer = 0 To m_cfgTable.DataSetList.Items.Count - 1
               Dim cfg As ConfigDataSetListItem = m_cfgTable.DataSetList.Items(index)
               If (cfg Is Nothing) Then
                  Continue For
               Else
                  Dim dt As DataStructures.DataSets.DataSet = m_dataReader.get_DataSet(cfg.DataSetID)
                  If (dt Is Nothing) OrElse (dt.Config Is Nothing) Then
                     Continue For
                  Else
                     ' iDataRowEnd + 1 is the average row, the first statistics row.
                     .Cells(iDataRowEnd + 1, index + 1).Border = tBorder

                     ' Get data status, forecolor and tip text
                     dataStatus = CType(.Columns(index + 1).Tag, Status)
                     Dim color As Color
                     Dim strText As String
                     ' A good column uses the control's normal fore colour and an empty tooltip.
                     If (dataStatus.IsGood()) Then
                        color = m_ctrlTable.ForeColor
                        strText = String.Empty
                     Else
                        color = dataStatus.Color
                        strText = GetStatusMessage(dataStatus)
                     End If

                     Dim iDecimalPlaces As Integer = dt.Units.DecimalPlaces(dt.Config.DataType)
                     Dim strColL As String = .Columns(index + 1).Label

                     ' The formula uses A1-style references, whose row numbers start at 1 where
                     ' row indexes start at 0. For example, label B with data rows 3 to 10 gives
                     ' "B4:B11".
                     Dim strRange As String = strColL & (iDataRowBegin + 1).ToString() & ":" & strColL & (iDataRowEnd + 1).ToString()

                     ' Add formula for average
                     With .Cells(iRowStatisticAverage, index + 1)
                        ' AVERAGE can produce digits beyond the data's precision, so at least one
                        ' decimal place is shown. For example, 0 decimal places becomes 1.
                        .CellType = GetNumberCellType(DortaTra.Core.Eval.IIf(iDecimalPlaces < 1, 1, iDecimalPlaces)) ' Make sure we have at least 1 decimal place
                        .ForeColor = color
                        .Tag = strText
                        .Formula = "AVERAGE(" & strRange & ")"
                     End With

                     ' Add formula for maximum value
                     With .Cells(iRowStatisticMax, index + 1)
                        .CellType = GetNumberCellType(iDecimalPlaces) ' No need to show more decimals than the data itself: that does not add more accuracy!
                        .ForeColor = color
                        .Tag = strText
                        .Formula = "MAX(" & strRange & ")"
                     End With

                     ' Add formula for minimum value
                     With .Cells(iRowStatisticMin, index + 1)
                        .CellType = GetNumberCellType(iDecimalPlaces) ' No need to show more decimals than the data itself: that does not add more accuracy!
                        .ForeColor = color
                        .Tag = strText
                        .Formula = "MIN(" & strRange & ")"
                     End With

                     ' Add formula for standard deviation
                     With .Cells(iRowStatisticStandardDeviation, index + 1)
                        ' STDEV is the sample standard deviation over the data range. Like the
                        ' average, it shows at least one decimal place.
                        .CellType = GetNumberCellType(DortaTra.Core.Eval.IIf(iDecimalPlaces < 1, 1, iDecimalPlaces)) ' Make sure we have at least 1 decimal place
                        .ForeColor = color
                        .Tag = strText
                        .Formula = "STDEV(" & strRange & ")"
                     End With

                     ' Add statistical info on status bits if there are flags
                     If (iRowService >= 0) Then
                        With .Cells(iRowService, index + 1)
                           .CellType = m_ctHeader
                           ' The text colour is the flag's own colour, regardless of whether this
                           ' column has the flag. The tooltip holds only that single flag, and is
                           ' empty when the column lacks it.
                           .ForeColor = (New Status(StatusBits.Service)).Color
                           .HorizontalAlignment = CellHorizontalAlignment.Right
                           .Tag = GetStatusMessage(New Status(dataStatus.Value And StatusBits.Service))
                           ' Shows True or False for this column's flag. Shows the not-applicable
                           ' abbreviation when the flag cannot apply to the dataset's data type.
                           If (DataType.StatusApplies(dt.Config.DataType, StatusBits.Service)) Then
                              .Text = dataStatus.IsServiceSet().ToString()
                           Else
                              .Text = Strings.NotApplicableAbbreviation
                           End If
                        End With
                     End If

                     If (iRowBadLaser >= 0) Then
                        With .Cells(iRowBadLaser, index + 1)
                           .CellType = m_ctHeader
                           .ForeColor = (New Status(StatusBits.BadLaser)).Color
                           .HorizontalAlignment = CellHorizontalAlignment.Right
                           .Tag = GetStatusMessage(New Status(dataStatus.Value And StatusBits.BadLaser))
                           If (DataType.StatusApplies(dt.Config.DataType, StatusBits.BadLaser)) Then
                              .Text = dataStatus.IsBadLaserSet().ToString()
                           Else
                              .Text = Strings.NotApplicableAbbreviation
                           End If
                        End With
                     End If

                     If (iRowBadFlow >= 0) Then
                        With .Cells(iRowBadFlow, index + 1)
                           .CellType = m_ctHeader
                           .ForeColor = (New Status(StatusBits.BadFlow)).Color
                           .HorizontalAlignment = CellHorizontalAlignment.Right
                           .Tag = GetStatusMessage(New Status(dataStatus.Value And StatusBits.BadFlow))
                           If (DataType.StatusApplies(dt.Config.DataType, StatusBits.BadFlow)) Then
                              .Text = dataStatus.IsBadFlowSet().ToString()
                           Else
                              .Text = Strings.NotApplicableAbbreviation
                           End If
                        End With
                     End If

                     If (iRowBadSampler >= 0) Then
                        With .Cells(iRowBadSampler, index + 1)
                           .CellType = m_ctHeader
                           .ForeColor = (New Status(StatusBits.BadSampler)).Color
                           .HorizontalAlignment = CellHorizontalAlignment.Right
                           .Tag = GetStatusMessage(New Status(dataStatus.Value And StatusBits.BadSampler))
                           If (DataType.StatusApplies(dt.Config.DataType, StatusBits.BadSampler)) Then
                              .Text = dataStatus.IsBadSamplerSet().ToString()
                           Else
                              .Text = Strings.NotApplicableAbbreviation
                           End If
                        End With
                     End If

                     If (iRowOverflow >= 0) Then
                        With .Cells(iRowOverflow, index + 1)
                           .CellType = m_ctHeader
                           .ForeColor = (New Status(StatusBits.Overflow)).Color
                           .HorizontalAlignment = CellHorizontalAlignment.Right
                           .Tag = GetStatusMessage(New Status(dataStatus.Value And StatusBits.Overflow))
                           If (DataType.StatusApplies(dt.Config.DataType, StatusBits.Overflow)) Then
                              .Text = dataStatus.IsOverflowSet().ToString()
                           Else
                              .Text = Strings.NotApplicableAbbreviation
                           End If
                        End With
                     End If

                     If (iRowThreshold >= 0) Then
                        With .Cells(iRowThreshold, index + 1)
                           .CellType = m_ctHeader
                           .ForeColor = (New Status(StatusBits.ThresholdHigh)).Color
                           .HorizontalAlignment = CellHorizontalAlignment.Right
                           .Tag = GetStatusMessage(New Status(dataStatus.Value And (StatusBits.ThresholdHigh Or StatusBits.ThresholdLow)))
                           If (DataType.StatusApplies(dt.Config.DataType, StatusBits.ThresholdHigh)) Then
                              .Text = dataStatus.IsThresholdSet().ToString()
                           Else
                              .Text = Strings.NotApplicableAbbreviation
                           End If
                        End With
                     End If
                  End If
               End If
            Next
         End With
      End Sub

      ''' <summary>
      '''   Builds text for tooltip for this datastatus
      ''' </summary>
      ''' <param name="dataStatus">
      '''   A <see cref="Status"/>
      ''' </param>
      ''' <returns>
      '''   Tooltip string containing all the conditions currently met from this data status
      ''' </returns>
      Private Function GetStatusMessage(dataStatus As Status) As String
         Dim sb As New StringBuilder(String.Empty)
         If (sb Is Nothing) Then
            Return String.Empty
         Else
            ' Define ordering of conditions in the status string
            ' Separate the conditions present by a new line
            If (dataStatus.IsServiceSet()) Then
               ' Add separator before all conditions, excluding the first one
               If (sb.Length > 0) Then
                  sb.Append(Environment.NewLine)
               End If
               ' Add text
               sb.Append(Strings.DataTableTooltipStatusService)
            End If
            If (dataStatus.IsBadLaserSet()) Then
               ' Add separator before all conditions, excluding the first one
               If (sb.Length > 0) Then
                  sb.Append(Environment.NewLine)
               End If
               ' Add text
               sb.Append(Strings.DataTableTooltipStatusBadLaser)
            End If
            If (dataStatus.IsBadFlowSet()) Then
               ' Add separator before all conditions, excluding the first one
               If (sb.Length > 0) Then
                  sb.Append(Environment.NewLine)
               End If
               ' Add text
               sb.Append(Strings.DataTableTooltipStatusBadFlow)
            End If
            If (dataStatus.IsBadSamplerSet()) Then
               ' Add separator before all conditions, excluding the first one
               If (sb.Length > 0) Then
                  sb.Append(Environment.NewLine)
               End If
               ' Add text
               sb.Append(Strings.DataTableTooltipStatusBadSampler)
            End If
            If (dataStatus.IsOverflowSet()) Then
               ' Add separator before all conditions, excluding the first one
               If (sb.Length > 0) Then
                  sb.Append(Environment.NewLine)
               End If
               ' Add text
               sb.Append(Strings.DataTableTooltipStatusOverflow)
            End If
            If (dataStatus.IsThresholdSet()) Then
               ' Add separator before all conditions, excluding the first one
               If (sb.Length > 0) Then
                  sb.Append(Environment.NewLine)
               End If
               ' Add text
               sb.Append(Strings.DataTableTooltipStatusThresholdExceeded)
            End If

            Return sb.ToString()
         End If
      End Function

#Region "IDisposable Support"
      Private disposedValue As Boolean ' To detect redundant calls

      ''' <summary>
      ''' disposedValue ensures the cleanup runs only once. Members set to Nothing here make the
      ''' builder unusable afterwards: Build returns False once the control or configuration is
      ''' gone.
      ''' </summary>
      Protected Overridable Sub Dispose(disposing As Boolean)
         If Not Me.disposedValue Then
            If (m_ctrlTable IsNot Nothing) Then
               ' Disconnect FPSpread control from data source 
               m_ctrlTable.DataSource = Nothing ' Seems it does not want to let us go...

               ' Layout is suspended while the sheet is emptied, so the control redraws once
               ' instead of after each clear.
               m_ctrlTable.SuspendLayout()
               m_ctrlTable.ActiveSheet.ClearSpanCells()
               m_ctrlTable.ActiveSheet.ClearColumnHeaderSpanCells()
               m_ctrlTable.ActiveSheet.ClearControls()
               m_ctrlTable.ActiveSheet.ClearCustomFunctions()
               m_ctrlTable.ActiveSheet.ClearCustomNames()
               m_ctrlTable.ActiveSheet.ClearRowFilter()
               m_ctrlTable.ActiveSheet.ClearRowHeaderSpanCells()
               m_ctrlTable.ActiveSheet.ClearSelection()
               m_ctrlTable.ActiveSheet.ClearShapes()
               m_ctrlTable.ResumeLayout()
            End If

            m_ctrlTable = Nothing

            ' Clear out any runtime data we may have
            m_cfgTable = Nothing
            ' m_dataReader is still set here because this block runs only on the first call.
            m_dataReader.Clear()

            ' Dispose  of remaining local data

            m_dataReader = Nothing
            m_colNumberCellTypes = Nothing
            m_ctHeader = Nothing
            m_ctDateTime = Nothing
            m_cellBorderHeader = Nothing
         End If
         Me.disposedValue = True
      End Sub

      ''' <summary>
      ''' This code added by Visual Basic to correctly implement the disposable pattern.
      ''' </summary>
      Public Sub Dispose() Implements IDisposable.Dispose
         ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
         Dispose(True)
         ' No finalizer needs to run once Dispose has run.
         GC.SuppressFinalize(Me)
      End Sub
#End Region
   End Class
End Namespace
