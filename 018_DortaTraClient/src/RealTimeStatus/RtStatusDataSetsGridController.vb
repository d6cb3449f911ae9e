' Shows real-time data sets as a grid of coloured cells on a Piccolo canvas. The controller
' filters incoming data sets and hands them to a GridNode root, which makes one GridCellNode per
' data set, sorts its children with GridCellNodeSorter and lays them out row by row in child
' order. A left click on a cell toggles focus, which widens that cell's column and heightens its
' row to about half the canvas. Data and status updates find a cell by data set ID and repaint it,
' and each cell picks its colours from the alarm status and scales its text to fit. GridControl
' must be set first, since the build, add and update calls return False while no root node exists.
Imports Bribelio.DotNet.Core.Util.Math
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Database.Alarming
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Extensions
Imports System.Drawing
Imports System.Windows.Forms
Imports UMD.HCIL.Piccolo
Imports UMD.HCIL.Piccolo.Activities
Imports UMD.HCIL.Piccolo.Event
Imports UMD.HCIL.Piccolo.Util

Namespace RealTimeStatus
  Partial Public Class RtStatusDataSetsGridController
    Inherits RtStatusDataSetsBaseController

#Region "Class GridNode"

    ' Manages data set "Data Set Grid Cell" nodes.
    Private Class GridNode
      Inherits PNode

      ''' <summary>
      ''' Length in milliseconds of each cell's move to new bounds when layout is animated.
      ''' </summary>
      Private Const AnimateMilliseconds As Integer = 250
      ''' <summary>
      ''' Share of the grid width and height given to the focused column and row, unless an even
      ''' split would already give more.
      ''' </summary>
      Private Const FocusSizePercent As Single = 0.5

      ''' <summary>
      ''' Grid size as computed by UpdateGridLayout from the child count; both stay 0 while the grid
      ''' is empty, and LayoutChildren draws nothing then.
      ''' </summary>
      Private m_iColumnCount As Integer
      Private m_iRowCount As Integer
      ''' <summary>
      ''' Focused cell and its column and row; -1 in the column and row means no focus, so neither
      ''' matches while laying out.
      ''' </summary>
      Private m_cellFocus As GridCellNode = Nothing
      Private m_iColumnFocus As Integer
      Private m_iRowFocus As Integer
      Private m_fontDefault As Font = Control.DefaultFont

      Public Sub New()
        ' Colums and Rows
        Me.m_iColumnCount = 0
        Me.m_iRowCount = 0
        Me.m_iColumnFocus = -1
        Me.m_iRowFocus = -1
      End Sub

      ''' <summary>
      ''' Shadows the base font so the grid keeps a default that new cells copy in AddCell and
      ''' AddCells.
      ''' </summary>
      Public Shadows Property Font As Font
        Get
          Return Me.m_fontDefault
        End Get
        Set(value As Font)
          ' Null falls back to the control default, so cells never receive a null font.
          If (value Is Nothing) Then
            value = Control.DefaultFont
          End If
          Me.m_fontDefault = value
          Dim node As PNode
          ' Existing cells get the new font as well; only GridCellNode children are touched.
          For Each node In Me.ChildrenReference
            If (node IsNot Nothing) Then
              If TypeOf node Is GridCellNode Then
                DirectCast(node, GridCellNode).Font = Me.m_fontDefault
              End If
            End If
          Next
        End Set
      End Property

      ''' <summary>
      ''' A left click on a cell focuses it, and a left click on the cell already focused clears
      ''' focus.
      ''' </summary>
      Private Sub GridNode_MouseUp(sender As Object, e As PInputEventArgs) Handles Me.MouseUp
        If (e Is Nothing) Then Return
        If (e.PickedNode Is Nothing) Then Return
        If TypeOf e.PickedNode Is GridCellNode Then
          If (e.Button = MouseButtons.Left) Then
            ' Animation is turned off for grids of more than 200 cells, where moving every cell at
            ' once would be costly.
            Dim bAnimate As Boolean = (Me.ChildrenCount <= 200)
            Dim nodeCell As GridCellNode = DirectCast(e.PickedNode, GridCellNode)
            If (CObj(nodeCell) Is CObj(Me.m_cellFocus)) Then
              Me.SetCellFocus(Nothing, bAnimate)
            Else
              Me.SetCellFocus(nodeCell, bAnimate)
            End If
          End If
        End If
      End Sub

      ''' <summary>
      ''' The new cell is sorted into place and the whole grid is laid out again, so a single add
      ''' costs a full sort and layout.
      ''' </summary>
      Public Shadows Function AddCell(data As CurrentData, filter As RtStatusDataSetFilter) As Boolean
        If (data Is Nothing) Then Return False ' Failure
        Dim nodeCell As New GridCellNode(data)
        If (nodeCell Is Nothing) Then Return False ' Failure
        If (filter IsNot Nothing) Then
          ' When a filter is given, the cell name is rebuilt from the config; the first two
          ' arguments are True only when the filter has no instrument or no location set.
          nodeCell.Name = data.Config.Name((filter.Instrument Is Nothing), (filter.Location Is Nothing), True, True, System.Environment.NewLine)
        End If
        nodeCell.Font = Me.m_fontDefault
        Me.AddChild(nodeCell)
        ' Sorting keeps child order equal to data set order, which LayoutChildren and SetCellFocus
        ' use as the cell's grid position.
        Me.ChildrenReference.Sort(New GridCellNodeSorter())
        Me.UpdateGridLayout()
        Return True ' Success
      End Function

      ''' <summary>
      ''' Batch form of AddCell: null entries are skipped, and the sort and layout run once after
      ''' every cell is added; returns True even when nothing was added.
      ''' </summary>
      Public Shadows Function AddCells(colDataSets As CurrentDataCollection, filter As RtStatusDataSetFilter) As Boolean
        If (colDataSets Is Nothing) Then Return False ' Failure
        Dim nodeCell As GridCellNode
        Dim data As CurrentData
        For Each data In colDataSets
          If (data Is Nothing) Then Continue For ' Next data
          nodeCell = New GridCellNode(data)
          If (nodeCell Is Nothing) Then Continue For ' Next data
          If (filter IsNot Nothing) Then
            nodeCell.Name = data.Config.Name((filter.Instrument Is Nothing), (filter.Location Is Nothing), True, True, System.Environment.NewLine)
          End If
          nodeCell.Font = Me.m_fontDefault
          Me.AddChild(nodeCell)
        Next
        Me.ChildrenReference.Sort(New GridCellNodeSorter())
        Me.UpdateGridLayout()
        Return True ' Success
      End Function

      ''' <summary>
      ''' Removes every cell and resets focus and grid size but does not run a layout; the next add
      ''' recomputes the grid.
      ''' </summary>
      Public Shadows Sub ClearCells()
        Me.RemoveAllChildren()
        Me.m_cellFocus = Nothing
        Me.m_iColumnFocus = -1
        Me.m_iRowFocus = -1
        Me.m_iRowCount = 0
        Me.m_iColumnCount = 0
      End Sub

      Public Function GetCell(cfgDataSet As ConfigDataSet) As GridCellNode
        If (cfgDataSet Is Nothing) Then Return Nothing
        Return Me.GetCell(cfgDataSet.DataSetID)
      End Function

      ''' <summary>
      ''' Linear search of the children; returns the first cell whose config has the given data set
      ''' ID, or Nothing.
      ''' </summary>
      Public Function GetCell(iDataSetID As Integer) As GridCellNode
        Dim cell As GridCellNode
        Dim node As PNode
        For Each node In Me.ChildrenReference
          If (node IsNot Nothing) Then
            If TypeOf node Is GridCellNode Then
              cell = DirectCast(node, GridCellNode)
              If (cell.DataSet IsNot Nothing) Then
                If (cell.DataSet.DataSetID = iDataSetID) Then
                  Return cell
                End If
              End If
            End If
          End If
        Next
        Return Nothing ' Not found
      End Function

      ''' <summary>
      ''' Stores the focused cell and derives its column and row from its child index, then lays out
      ''' again. A node that is not a child leaves the previous focus unchanged.
      ''' </summary>
      Public Sub SetCellFocus(nodeFocus As GridCellNode, bAnimate As Boolean)
        If (nodeFocus Is Nothing) Then
          Me.m_cellFocus = Nothing
          Me.m_iColumnFocus = -1
          Me.m_iRowFocus = -1
        Else
          Dim iChild As Integer
          For iChild = 0 To Me.ChildrenCount - 1
            If (CObj(Me.GetChild(iChild)) Is CObj(nodeFocus)) Then
              Me.m_cellFocus = nodeFocus
              ' Example: child index 7 in a 3-column grid gives column 7 Mod 3 = 1 and row 7 \ 3 =
              ' 2.
              Me.m_iColumnFocus = (iChild Mod Me.m_iColumnCount)
              Me.m_iRowFocus = (iChild \ Me.m_iColumnCount)
              Exit For
            End If
          Next
        End If
        Me.LayoutChildren(bAnimate)
      End Sub

      ''' <summary>
      ''' Positions every child in row-major order; each child is cast to GridCellNode, so the grid
      ''' must hold only cells.
      ''' </summary>
      Public Sub LayoutChildren(bAnimate As Boolean)
        Dim xPad As Single = 0
        Dim yPad As Single = 0
        Dim cell As GridCellNode
        If (Me.ChildrenCount <= 0) Then Return
        If (Me.m_iColumnCount <= 0) Then Return
        If (Me.m_iRowCount <= 0) Then Return

        Dim wWidth As Single
        Dim hHeight As Single
        Dim wWidthDef As Single
        Dim hHeightDef As Single
        ' Without focus every cell gets an equal share; wWidth and hHeight are then unused because
        ' no column or row index equals -1.
        If (Me.m_cellFocus Is Nothing) Then
          wWidth = 0
          hHeight = 0
          wWidthDef = (Me.Width / Me.m_iColumnCount)
          hHeightDef = (Me.Height / Me.m_iRowCount)
        Else
          ' Determine cell size to ensure focused cell consumes approximately 50% of the total available space.
          If (Me.m_iColumnCount > 1) Then
            ' Example: width 800 with 4 columns gives the focused column Max(400, 200) = 400, and
            ' each other column (800 - 400) / 3 = 133.3.
            wWidth = Math.Max(Me.Width * FocusSizePercent, (Me.Width / Me.m_iColumnCount))
            wWidthDef = ((Me.Width - wWidth) / (Me.m_iColumnCount - 1))
          Else
            ' A single column or row cannot be shared, so the focused and other cells both take
            ' the full size.
            wWidth = Me.Width
            wWidthDef = Me.Width
          End If
          If (Me.m_iRowCount > 1) Then
            hHeight = Math.Max(Me.Height * FocusSizePercent, (Me.Height / Me.m_iRowCount))
            hHeightDef = ((Me.Height - hHeight) / (Me.m_iRowCount - 1))
          Else
            hHeight = Me.Height
            hHeightDef = Me.Height
          End If
        End If

        Dim xLocat As Single = 0
        Dim yLocat As Single = 0
        Dim wWidthCell As Single
        Dim hHeightCell As Single
        Dim iColumn As Integer = 0
        Dim iRow As Integer = 0
        Dim iChild As Integer
        For iChild = 0 To Me.ChildrenCount - 1
          wWidthCell = wWidthDef
          hHeightCell = hHeightDef
          ' A cell is widened when it lies in the focused column and heightened when in the
          ' focused row, so the whole cross through the focused cell grows.
          If (iColumn = Me.m_iColumnFocus) Then wWidthCell = wWidth
          If (iRow = Me.m_iRowFocus) Then hHeightCell = hHeight
          cell = DirectCast(Me.GetChild(iChild), GridCellNode)
          If (bAnimate = True) Then
            ' Always animate cells into focus, filtering, and to new size; incudes when a cell
            ' is removed, added, or other node in the grid is resized.
            cell.AnimateToBounds(xLocat, yLocat, wWidthCell, hHeightCell, AnimateMilliseconds).StepInterval = 0
          Else
            cell.SetBounds(xLocat, yLocat, wWidthCell, hHeightCell)
          End If
          ' After the last column, x returns to 0 and y moves down by this row's height, which
          ' every cell in the row shares.
          iColumn += 1
          xLocat += wWidthCell
          If (iColumn >= Me.m_iColumnCount) Then
            iColumn = 0
            iRow += 1
            xLocat = 0
            yLocat += hHeightCell
          End If
        Next
      End Sub

      ''' <summary>
      ''' Derives rows from the square root of the child count and columns from the count divided by
      ''' rows, each passed through Math.RoundUp, so the grid stays near square.
      ''' </summary>
      Private Sub UpdateGridLayout()
        Me.m_iRowCount = Math.RoundUp(Math.Sqrt(Me.ChildrenCount))
        If (Me.m_iRowCount > 0) Then
          Me.m_iColumnCount = Math.RoundUp(Me.ChildrenCount / Me.m_iRowCount)
        Else
          Me.m_iColumnCount = 0
        End If
        ' Sorting may have moved the focused cell, so its column and row are found again and the
        ' grid is laid out without animation.
        Me.SetCellFocus(Me.m_cellFocus, False)
      End Sub

      ''' <summary>
      ''' Walks the children with the same row-major wrap as LayoutChildren; returns the row first
      ''' and the column second, or -1 twice if the node is not found.
      ''' </summary>
      Private Function GetCellRowColumn(node As GridCellNode) As Integer()
        Dim xy() As Integer = {-1, -1}
        If (node Is Nothing) Then Return xy
        Dim iColumn As Integer = 0
        Dim iRow As Integer = 0
        Dim iChild As Integer
        For iChild = 0 To Me.ChildrenCount - 1
          If (CObj(Me.GetChild(iChild)) Is CObj(node)) Then
            xy(0) = iRow
            xy(1) = iColumn
            Exit For
          End If
          iColumn += 1
          If (iColumn >= Me.m_iColumnCount) Then
            iColumn = 0
            iRow += 1
          End If
        Next
        Return xy
      End Function

    End Class

#End Region

#Region "Class GridCellNode"

    ' Manages display of an "data set" for display in a grid.
    Private Class GridCellNode
      Inherits PNode

      ''' <summary>
      ''' Name text and its count of lines; Paint uses the count to size the font.
      ''' </summary>
      Private m_sName As String
      Private m_iNameLineCount As Integer
      Private m_dataCurrent As CurrentData = Nothing
      ''' <summary>
      ''' Alarm status that decides colours while the data has a data point; it is set from
      ''' AlarmServices at construction and replaced by CurrentStatus.
      ''' </summary>
      Private m_statusCurrent As CurrentStatusDataSet = Nothing
      Private m_font As Font

      Public Sub New(data As CurrentData)
        MyBase.Brush = Brushes.Black
        Me.m_dataCurrent = data
        Me.m_sName = String.Empty
        ' An empty name counts as one line.
        Me.m_iNameLineCount = Me.GetLineCountFrom(Me.m_sName)
        Me.m_font = Control.DefaultFont
        If (Me.m_dataCurrent IsNot Nothing) Then
          ' Default name built from the config with a newline between parts; AddCell or AddCells
          ' may replace it through Name.
          Me.m_sName = Me.m_dataCurrent.Config.Name(System.Environment.NewLine)
          Me.m_iNameLineCount = Me.GetLineCountFrom(Me.m_sName)
          Me.m_statusCurrent = AlarmServices.DataSetStatuses.Item(Me.m_dataCurrent.Config.DataSetID)
        End If
      End Sub

      ''' <summary>
      ''' Setting the name recounts its lines and repaints; null is stored as an empty string.
      ''' </summary>
      Public Overloads Property Name As String
        Get
          Return Me.m_sName
        End Get
        Set(value As String)
          If (value Is Nothing) Then value = String.Empty
          Me.m_sName = value
          Me.m_iNameLineCount = Me.GetLineCountFrom(Me.m_sName)
          MyBase.InvalidatePaint()
        End Set
      End Property

      Public Overloads Property Font As Font
        Get
          Return Me.m_font
        End Get
        Set(value As Font)
          If (value Is Nothing) Then value = Control.DefaultFont
          Me.m_font = value
          MyBase.InvalidatePaint()
        End Set
      End Property

      ''' <summary>
      ''' Config of the cell's data set; GetCell and the sorter depend on it.
      ''' </summary>
      Public ReadOnly Property DataSet As ConfigDataSet
        Get
          Return Me.m_dataCurrent.Config
        End Get
      End Property

      Public ReadOnly Property CurrentData As CurrentData
        Get
          Return Me.m_dataCurrent
        End Get
      End Property

      Public Property CurrentStatus As CurrentStatusDataSet
        Get
          Return Me.m_statusCurrent
        End Get
        Set(value As CurrentStatusDataSet)
          Me.m_statusCurrent = value
          MyBase.InvalidatePaint()
        End Set
      End Property

      ''' <summary>
      ''' Forces an immediate repaint so the cell shows the values of its current data.
      ''' </summary>
      Public Sub UpdateStatus()
        MyBase.InvalidatePaint()
        MyBase.ValidateFullPaint()
      End Sub

      ''' <summary>
      ''' Counts newline occurrences plus one; for example "A" &amp; NewLine &amp; "B" gives 2, and
      ''' empty or null text gives 1.
      ''' </summary>
      Private Function GetLineCountFrom(sText As String) As Integer
        Dim iLoc As Integer = 0
        Dim iLineCount As Integer = 1
        If Not String.IsNullOrEmpty(sText) Then
          While (iLoc < sText.Length)
            iLoc = sText.IndexOf(System.Environment.NewLine, iLoc)
            If (iLoc < 0) Then Exit While
            iLineCount += 1
            ' Moving one past the match keeps IndexOf from finding the same newline again.
            iLoc += 1
          End While
        End If
        Return iLineCount
      End Function

      ''' <summary>
      ''' Fills the cell, outlines it, and when it is large enough draws the name, value and status
      ''' messages centred, with text scaled to the cell.
      ''' </summary>
      Protected Overrides Sub Paint(ByVal paintContext As PPaintContext)
        If (paintContext Is Nothing) Then Return
        Dim grWindow As System.Drawing.Graphics = paintContext.Graphics
        If (grWindow Is Nothing) Then Return
        Dim formatLabel As New StringFormat
        Dim brushForeground As SolidBrush
        Dim brushBackground As SolidBrush
        ' Colours come from the no-alarm status without data, from the alarm status when a data
        ' point and status exist, and otherwise from the data's own status colours.
        If (Me.m_dataCurrent Is Nothing) Then
          brushForeground = New SolidBrush(AlarmStatuses.None.Colors.Highlight)
          brushBackground = New SolidBrush(AlarmStatuses.None.Colors.HighlightText)
        ElseIf (Me.m_dataCurrent.HasDataPoint AndAlso Me.m_statusCurrent IsNot Nothing) Then
          brushForeground = New SolidBrush(Me.m_statusCurrent.AlarmStatus.Colors.Highlight)
          brushBackground = New SolidBrush(Me.m_statusCurrent.AlarmStatus.Colors.HighlightText)
        Else
          brushForeground = New SolidBrush(Me.m_dataCurrent.StatusColors.Highlight)
          brushBackground = New SolidBrush(Me.m_dataCurrent.StatusColors.HighlightText)
        End If

        If (formatLabel IsNot Nothing AndAlso
            brushForeground IsNot Nothing AndAlso
            brushBackground IsNot Nothing) Then
          grWindow.FillRectangle(brushForeground, Me.Bounds)
          grWindow.DrawRectangle(Pens.Black, Me.Bounds.X, Me.Bounds.Y, Me.Bounds.Width, Me.Bounds.Height)
          formatLabel.Alignment = StringAlignment.Center
          formatLabel.LineAlignment = StringAlignment.Center
          ' Text is only drawn in cells at least 40 wide and 25 high.
          If (Me.Bounds.Width >= 40) Then
            If (Me.Bounds.Height >= 25) Then
              Dim szNew As SizeF
              ' The trailing newline adds a blank line after the name, counted by the + 1.
              Dim sText As String = Me.m_sName + System.Environment.NewLine
              Dim iLineCount As Integer = Me.m_iNameLineCount + 1
              Dim sUnits As String
              Dim rAlarmFont As Single
              If (Me.m_dataCurrent IsNot Nothing) Then
                If (Me.m_dataCurrent.HasDataPoint()) Then
                  sUnits = Me.m_dataCurrent.Units.DecimalFormat(Me.m_dataCurrent.Config.DataType)
                  sText += System.Environment.NewLine + Me.m_dataCurrent.DataPoint.Value.ToString(sUnits)
                  sUnits = Me.m_dataCurrent.Units.NameShort
                  If (sUnits.Length > 0) Then sText += " (" + sUnits + ")"
                  iLineCount += 1
                End If
                If (Me.m_dataCurrent.StatusMessages.Count > 0) Then
                  sText += System.Environment.NewLine + Me.m_dataCurrent.StatusMessages.ToString(System.Environment.NewLine)
                  ' Each status message adds one line to the count used for scaling.
                  iLineCount += Me.m_dataCurrent.StatusMessages.Count
                End If
              End If
              ' Clipping to the cell keeps oversized text from spilling into neighbouring cells.
              paintContext.PushClip(New Region(Bounds))
              szNew = grWindow.MeasureString("123456789012345678901234567890", Me.m_font)
              ' Scale is the smaller of the width ratio against a 30-character reference string
              ' and the height ratio against at least six reference lines. Example: width 300 over
              ' reference 200 gives 1.5; height 120 over 15 times 6 gives 1.33; 1.33 is used.
              rAlarmFont = Math.Min((Me.Width / szNew.Width), (Me.Height / (szNew.Height * Math.Max(6, iLineCount))))
              ' Floor of 0.1 keeps the scale positive and text from vanishing in tiny cells.
              If (rAlarmFont < 0.1!) Then rAlarmFont = 0.1!
              grWindow.ScaleTransform(rAlarmFont, rAlarmFont)
              ' The scale transform also scales coordinates, so the cell centre is divided by the
              ' scale to land at the right place on screen.
              grWindow.DrawString(sText, Me.m_font, brushBackground, ((Me.X + (Me.Width / 2!)) / rAlarmFont), ((Me.Y + (Me.Height / 2!)) / rAlarmFont), formatLabel)
              ' The transform and clip are undone so later painting of other nodes is not scaled
              ' or clipped.
              grWindow.ResetTransform()
              paintContext.PopClip()
            End If
          End If
        End If
        ' Brushes and format are created on each paint and disposed here.
        If (formatLabel IsNot Nothing) Then
          formatLabel.Dispose()
        End If
        If (brushForeground IsNot Nothing) Then
          brushForeground.Dispose()
        End If
        If (brushBackground IsNot Nothing) Then
          brushBackground.Dispose()
        End If
      End Sub

    End Class

#End Region

#Region "Class GridCellNodeSorter"

    ' Sorts GridCellNode objects by data set ID.
    Private Class GridCellNodeSorter
      Implements IComparer

      ''' <summary>
      ''' Null or non-cell items compare as greater; cells are ordered by ConfigDataSet.CompareTo.
      ''' </summary>
      Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        If (x Is Nothing OrElse y Is Nothing) Then Return 1
        If Not (TypeOf x Is GridCellNode) Then Return 1
        If Not (TypeOf y Is GridCellNode) Then Return 1
        Dim nodeCell1 As GridCellNode = DirectCast(x, GridCellNode)
        Dim nodeCell2 As GridCellNode = DirectCast(y, GridCellNode)
        Return nodeCell1.DataSet.CompareTo(nodeCell2.DataSet)
      End Function

    End Class

#End Region

#Region "Class RtStatusDataSetsGridController"

    ''' <summary>
    ''' Canvas whose events (Resize, MouseDown, FontChanged) drive the grid; WithEvents attaches
    ''' handlers whenever it is assigned.
    ''' </summary>
    Private WithEvents m_ctrlGrid As PCanvas = Nothing

    ' Root node for the data set grid cell nodes.
    Private m_nodeGrid As GridNode = Nothing

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Assigning a canvas sets it up from scratch; assigning the same canvas again keeps the
    ''' existing grid and cells.
    ''' </summary>
    Public Property GridControl As PCanvas
      Get
        Return Me.m_ctrlGrid
      End Get
      Set(value As PCanvas)
        If (Me.m_ctrlGrid Is value) Then Return ' No change
        Me.m_ctrlGrid = value
        If (Me.m_ctrlGrid IsNot Nothing) Then
          ' Setup the plot.
          Me.m_ctrlGrid.PanEventHandler = Nothing
          Me.m_ctrlGrid.ZoomEventHandler = Nothing
          ' Existing layer children are removed, so the new root is the layer's only child.
          Me.m_ctrlGrid.Layer.RemoveAllChildren()
          Me.m_nodeGrid = New GridNode()
          If (Me.m_nodeGrid IsNot Nothing) Then
            Me.m_nodeGrid.Font = Me.m_ctrlGrid.Font
            ' A canvas already at its final size raises no Resize, so the node takes its size here.
            Me.m_nodeGrid.SetBounds(0, 0, Me.m_ctrlGrid.Width, Me.m_ctrlGrid.Height)
            Me.m_ctrlGrid.Layer.AddChild(Me.m_nodeGrid)
          End If
        Else
          ' Clear the grid.
          Me.m_nodeGrid = Nothing
        End If
      End Set
    End Property

    ''' <summary>
    ''' Visibility maps onto the canvas; without a canvas the grid reports hidden and ignores
    ''' changes.
    ''' </summary>
    Public Overrides Property Visible As Boolean
      Get
        If (Me.m_ctrlGrid Is Nothing) Then Return False
        Return Me.m_ctrlGrid.Visible
      End Get
      Set(value As Boolean)
        If (Me.m_ctrlGrid IsNot Nothing) Then
          Me.m_ctrlGrid.Visible = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Replaces all cells with the given collection; ClearCells runs first so cells are not
    ''' duplicated.
    ''' </summary>
    Public Overrides Function Build(colData As CurrentDataCollection) As Boolean
      If (Me.m_nodeGrid Is Nothing) Then Return False ' Failure
      If (colData Is Nothing) Then Return False ' Failure
      Me.m_nodeGrid.ClearCells()
      Return Me.AddDataSets(colData)
    End Function

    Public Overrides Function AddDataSet(dataCurrent As CurrentData) As Boolean
      If (Me.m_nodeGrid Is Nothing) Then Return False ' Failure
      ' Don't add the data set, if it is to be filtered out.
      Dim dataSetFilter As RtStatusDataSetFilter = Me.GetDataSetFilter()
      If (dataSetFilter IsNot Nothing) Then
        ' A filtered-out data set returns False, the same result as a failure.
        If (dataSetFilter.IsFilteredOut(dataCurrent)) Then Return False ' Failure
      End If
      Return Me.m_nodeGrid.AddCell(dataCurrent, dataSetFilter)
    End Function

    ''' <summary>
    ''' Filtering into a new collection lets AddCells sort and lay out only once for the whole
    ''' batch.
    ''' </summary>
    Public Overrides Function AddDataSets(colData As CurrentDataCollection) As Boolean
      If (Me.m_ctrlGrid Is Nothing) Then Return False ' Failure
      If (colData Is Nothing) Then Return False ' Failure
      ' Filter out any data sets to be filtered out.
      Dim dataSetFilter As RtStatusDataSetFilter = Me.GetDataSetFilter()
      Dim colDataNew As New CurrentDataCollection
      If (colDataNew IsNot Nothing) Then
        For Each dataCurrent As CurrentData In colData
          If (dataSetFilter IsNot Nothing) Then
            If (dataSetFilter.IsFilteredOut(dataCurrent)) Then Continue For ' Next data set
          End If
          colDataNew.Add(dataCurrent)
        Next
      End If
      ' The same filter is passed on so cell names can be built from it.
      Return Me.m_nodeGrid.AddCells(colDataNew, dataSetFilter)
    End Function

    ''' <summary>
    ''' The passed data is used only to find the cell; the repaint draws from the CurrentData the
    ''' cell was built with.
    ''' </summary>
    Public Overrides Function UpdateDataSetData(dataCurrent As CurrentData) As Boolean
      If (Me.m_nodeGrid Is Nothing) Then Return False ' Failure
      If (dataCurrent Is Nothing) Then Return False ' Failure
      Dim nodeCell As GridCellNode
      nodeCell = Me.m_nodeGrid.GetCell(dataCurrent.Config)
      If (nodeCell Is Nothing) Then Return False ' Not found
      nodeCell.UpdateStatus()
      Return True ' Success
    End Function

    Public Overrides Function UpdateDataSetStatus(statusCurrent As CurrentStatusDataSet) As Boolean
      If (Me.m_nodeGrid Is Nothing) Then Return False ' Failure
      If (statusCurrent Is Nothing) Then Return False ' Failure
      Dim nodeCell As GridCellNode
      nodeCell = Me.m_nodeGrid.GetCell(statusCurrent.DataSetID)
      If (nodeCell Is Nothing) Then Return False ' Not found
      ' The property setter stores the status and invalidates the cell, so the new colours show on
      ' the next paint.
      nodeCell.CurrentStatus = statusCurrent
      Return True ' Success
    End Function

    ''' <summary>
    ''' The root follows the canvas size, and cells are laid out without animation so resizing stays
    ''' responsive.
    ''' </summary>
    Private Sub m_ctrlGrid_Resize(sender As Object, e As EventArgs) Handles m_ctrlGrid.Resize
      If (Me.m_ctrlGrid Is Nothing) Then Return
      If (Me.m_nodeGrid Is Nothing) Then Return
      Me.m_nodeGrid.SetBounds(0, 0, Me.m_ctrlGrid.Width, Me.m_ctrlGrid.Height)
      Me.m_nodeGrid.LayoutChildren(False)
    End Sub

    ''' <summary>
    ''' Left or right clicks give the canvas keyboard focus.
    ''' </summary>
    Private Sub m_ctrlGrid_MouseDown(sender As Object, e As MouseEventArgs) Handles m_ctrlGrid.MouseDown
      If (e Is Nothing) Then Return
      If (e.Button = MouseButtons.Left OrElse
          e.Button = MouseButtons.Right) Then
        Me.m_ctrlGrid.Focus()
      End If
    End Sub

    Private Sub m_ctrlGrid_FontChanged(sender As Object, e As EventArgs) Handles m_ctrlGrid.FontChanged
      If (Me.m_ctrlGrid Is Nothing) Then Return
      If (Me.m_nodeGrid Is Nothing) Then Return
      ' An unchanged font is skipped so every cell is not reassigned and repainted for nothing.
      If (Me.m_ctrlGrid.Font.Equals(Me.m_nodeGrid.Font)) Then Return
      Me.m_nodeGrid.Font = Me.m_ctrlGrid.Font
    End Sub

#End Region

  End Class

End Namespace
