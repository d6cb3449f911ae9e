' Drives zooming and panning of a ZedGraph control by handling its mouse-down, mouse-move and
' mouse-up events itself instead of using the control's built-in zoom and pan. A left-button press
' inside the chart rectangle starts an operation according to Mode. Moves then either stretch a
' translucent box (ZoomXY) or shift the axis scales (PanXY), and the release applies the box or
' records the pan. Each completed operation pushes the pane's earlier scales onto a
' ZoomStateStack, so the undo methods can restore them by popping. After every scale change the X
' axis format and title are rebuilt from the X range, which is read as XL dates.
Imports DortaTra.DataStructures
Imports ZedGraph

Namespace Graphs
Public Class GraphCameraController

    ''' <summary>
    ''' Raised on mouse-down only when an operation actually starts, that is, when the press lands
    ''' inside the chart rectangle in a mode other than None.
    ''' </summary>
    Public Event Operating As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Raised on left-button release of any operation that was in progress, whether or not it
    ''' changed the scales or pushed a state.
    ''' </summary>
    Public Event Operated As EventHandler(Of EventArgs)
    Public Event LastOperationUndone As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Raised after popping every state and also by ClearOperations, which empties the history
    ''' without touching the pane.
    ''' </summary>
    Public Event AllOperationsUndone As EventHandler(Of EventArgs)

#Region "Parameters"

    <CLSCompliant(False)>
    Public Property GraphControl() As ZedGraphControl
        Get
            Return m_ctrlGraph
        End Get

        Set(value As ZedGraphControl)
            m_ctrlGraph = value

            ' Built-in zoom and pan are switched off because this class's mouse handlers perform
            ' those operations, and leaving them on would let the control act on the same drags.
            If Me.m_ctrlGraph IsNot Nothing Then
                Me.m_ctrlGraph.IsEnableZoom = False
                Me.m_ctrlGraph.IsEnableHPan = False
                Me.m_ctrlGraph.IsEnableVPan = False
            End If
        End Set
    End Property

    Public Property Mode() As GraphCameraControllerMode
        Get
            Return m_iCameraMode
        End Get

        Set(value As GraphCameraControllerMode)
            ' Changes are silently ignored during a drag, so the mouse-up handler always finishes
            ' with the same mode the mouse-down started.
            If Not m_bIsOperating Then m_iCameraMode = value
        End Set
    End Property

    Public ReadOnly Property OperationCount() As Integer
        Get
            If m_stkZoomStates Is Nothing Then
                Return 0
            Else
                ' Counts undoable steps: each applied zoom and each pan that changed the scales
                ' adds one.
                Return m_stkZoomStates.Count
            End If
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Restores the pane to the scales stored by the most recent push, because Pop applies the
    ''' state to the pane as it removes it. Does nothing when there is no control or the history is
    ''' empty.
    ''' </summary>
    Public Sub UndoLastOperation()
        If Me.m_ctrlGraph Is Nothing Then Return

        If Me.m_stkZoomStates Is Nothing Then Return

        If Me.m_stkZoomStates.IsEmpty Then Return

        Me.m_stkZoomStates.Pop(Me.m_ctrlGraph.GraphPane)

        ' Popping changes the X range, so the time format and axis title must be recomputed before
        ' the redraw.
        Me.UpdateXAxisText()

        Me.m_ctrlGraph.Refresh()
        RaiseEvent LastOperationUndone(Me, EventArgs.Empty)

    End Sub

    Public Sub UndoAllOperations()
        If Me.m_ctrlGraph Is Nothing Then Return

        If Me.m_stkZoomStates Is Nothing Then Return

        If Me.m_stkZoomStates.IsEmpty Then Return

        ' States are popped newest first, so the last one applied is the oldest, and the pane ends
        ' at its scales from before the first recorded operation.
        While Not Me.m_stkZoomStates.IsEmpty
            Me.m_stkZoomStates.Pop(Me.m_ctrlGraph.GraphPane)
        End While

        Me.UpdateXAxisText()

        Me.m_ctrlGraph.Refresh()
        RaiseEvent AllOperationsUndone(Me, EventArgs.Empty)

    End Sub

    Public Sub ClearOperations()
        If Me.m_stkZoomStates Is Nothing Then Return

        ' Discards the history only: the pane keeps its current scales, yet listeners are told as
        ' if all operations were undone.
        Me.m_stkZoomStates.Clear()
        RaiseEvent AllOperationsUndone(Me, EventArgs.Empty)

    End Sub

#End Region

#Region "Members"

    Private WithEvents m_ctrlGraph As ZedGraphControl

    Private m_iCameraMode As GraphCameraControllerMode
    Private m_bIsOperating As Boolean
    Private m_paneDrag As GraphPane
    ''' <summary>
    ''' Pixel position of the last processed drag point; during a pan it advances on every move.
    ''' </summary>
    Private m_ptDragStart As Point
    Private m_boxZoom As BoxObj
    ''' <summary>
    ''' History of scale states, one per completed operation, popped by the undo methods.
    ''' </summary>
    Private m_stkZoomStates As ZoomStateStack
    ''' <summary>
    ''' Snapshot of the scales taken when a pan starts, pushed on release only if the pan moved
    ''' them.
    ''' </summary>
    Private m_stateZoom As ZoomState

#End Region

#Region "Constructors"

    Public Sub New()
        Me.New(Nothing)

    End Sub

    <CLSCompliant(False)>
    Public Sub New(ctrlGraph As ZedGraphControl)
        ' Assigned through the property so the control's built-in zoom and pan are disabled here
        ' too.
        Me.GraphControl = ctrlGraph
        ' Default group mode
        Me.m_iCameraMode = GraphCameraControllerMode.ZoomXY
        ' Operation states
        Me.m_bIsOperating = False
        Me.m_paneDrag = Nothing
        ' One box object is reused for every zoom drag: it is added to the pane on press and
        ' removed on release.
        Me.m_boxZoom = New BoxObj
        With Me.m_boxZoom
            .Fill.Color = Color.FromArgb(64, SystemColors.Highlight)
            .Border.Color = SystemColors.Highlight
            .Border.Style = Drawing2D.DashStyle.Dash
            .ZOrder = ZOrder.A_InFront
        End With
        Me.m_stkZoomStates = New ZoomStateStack
        Me.m_stateZoom = Nothing

    End Sub

#End Region

#Region "Event-Handling Methods"

    ''' <summary>
    ''' Returns True on every path, which tells ZedGraph the event is handled so its own mouse
    ''' processing does not run.
    ''' </summary>
    Private Function m_ctrlGraph_MouseDownEvent _
        (sender As ZedGraphControl, e As System.Windows.Forms.MouseEventArgs) As Boolean Handles m_ctrlGraph.MouseDownEvent

        If (e Is Nothing) Then Return True
        If (Me.m_ctrlGraph Is Nothing) Then Return True
        If (e.Button <> System.Windows.Forms.MouseButtons.Left) Then Return True

        ' Earlier operation state is cleared first, so a press rejected below leaves the
        ' controller idle.
        Me.m_bIsOperating = False
        Me.m_paneDrag = Nothing

        ' decide if this mouse event pertains to the current camera
        If (Me.m_iCameraMode = GraphCameraControllerMode.None) Then Return True
        ' Only presses inside the chart rectangle, the plotting area between the axes, start an
        ' operation.
        If (Not Me.m_ctrlGraph.GraphPane.Chart.Rect.Contains _
            (New PointF(CSng(e.X), CSng(e.Y)))) Then Return True

        ' start operation
        Dim pane As GraphPane = Me.m_ctrlGraph.GraphPane

        Select Case Me.m_iCameraMode

            Case GraphCameraControllerMode.ZoomXY
                Me.m_bIsOperating = True
                Me.m_paneDrag = pane
                Me.m_ptDragStart = e.Location
                ' The box stays hidden at a dummy location until the first move gives it real
                ' bounds, so the IsVisible test on release ignores a click with no movement.
                Me.m_boxZoom.IsVisible = False
                Me.m_boxZoom.Location = New Location(1.0, 1.0, CoordType.AxisXYScale)
                Me.m_paneDrag.GraphObjList.Add(Me.m_boxZoom)
            Case GraphCameraControllerMode.PanXY
                Me.m_bIsOperating = True
                Me.m_paneDrag = pane
                Me.m_ptDragStart = e.Location
                ' The scales from before the pan are captured now, because panning rewrites the
                ' scales on every move.
                Me.m_stateZoom = New ZoomState(pane, ZoomState.StateType.Pan)

        End Select

        If (Me.m_bIsOperating) Then
            RaiseEvent Operating(Me, EventArgs.Empty)
        End If

        Return True

    End Function

    Private Function m_ctrlGraph_MouseMove _
        (sender As ZedGraphControl, e As System.Windows.Forms.MouseEventArgs) As Boolean Handles m_ctrlGraph.MouseMoveEvent

        If (e Is Nothing) Then Return True
        If (Me.m_ctrlGraph Is Nothing) Then Return True

        ' The cursor is updated on every move, even when no operation is active.
        SetCursor(e.Location)
        If (Not Me.m_bIsOperating) Then Return True
        If (Me.m_paneDrag Is Nothing) Then Return True

        Select Case Me.m_iCameraMode

            Case GraphCameraControllerMode.ZoomXY

                Dim ptCurrent As Point = e.Location
                Dim pfBox As RectangleF = Me.m_paneDrag.Chart.Rect
                ' The current point is clamped to the chart rectangle so the zoom box cannot
                ' extend past the axes.
                ptCurrent.X = Math.Max(ptCurrent.X, CInt(pfBox.Left))
                ptCurrent.X = Math.Min(ptCurrent.X, CInt(pfBox.Right))
                ptCurrent.Y = Math.Max(ptCurrent.Y, CInt(pfBox.Top))
                ptCurrent.Y = Math.Min(ptCurrent.Y, CInt(pfBox.Bottom))

                ' pfMin is the top-left and pfMax the bottom-right pixel corner, whatever the drag
                ' direction.
                Dim pfMin As PointF = New PointF _
                    (CSng(Math.Min(Me.m_ptDragStart.X, ptCurrent.X)), _
                     CSng(Math.Min(Me.m_ptDragStart.Y, ptCurrent.Y)))
                Dim pfMax As PointF = New PointF _
                    (CSng(Math.Max(Me.m_ptDragStart.X, ptCurrent.X)), _
                     CSng(Math.Max(Me.m_ptDragStart.Y, ptCurrent.Y)))

                Dim dY2Min, dYMin, dX2Min, dXMin As Double
                Dim dY2Max, dYMax, dX2Max, dXMax As Double
                ' Pixel y grows downward, so pfMin yields the larger Y value. Example: dragging
                ' from (100,50) to (200,150), with Y 8 at y=50 and Y 3 at y=150, gives dYMin=8 and
                ' dYMax=3, a box with Y1=8 and height -5, so Y2=3.
                Me.m_paneDrag.ReverseTransform(pfMin, dXMin, dX2Min, dYMin, dY2Min)
                Me.m_paneDrag.ReverseTransform(pfMax, dXMax, dX2Max, dYMax, dY2Max)

                Me.m_boxZoom.Location = New Location(dXMin, dYMin, dXMax - dXMin, dYMax - dYMin, CoordType.AxisXYScale, AlignH.Left, AlignV.Top)
                Me.m_boxZoom.IsVisible = True

                Me.m_ctrlGraph.Refresh()

            Case GraphCameraControllerMode.PanXY

                Dim ptCurrent As Point = e.Location

                ' calculate x and y values at Start point
                Dim dStartY2, dStartY, dStartX2, dStartX As Double
                Dim pfStart As PointF = _
                    New PointF(CSng(Me.m_ptDragStart.X), CSng(Me.m_ptDragStart.Y))
                ' Both points are converted with the current scales, so their difference is the
                ' data shift under the cursor since the last move.
                Me.m_paneDrag.ReverseTransform _
                    (pfStart, dStartX, dStartX2, dStartY, dStartY2)

                ' calculate x and y values at Current Point
                Dim dCurrentY2, dCurrentY, dCurrentX2, dCurrentX As Double
                Dim pfCurrent As PointF = New PointF _
                    (CSng(ptCurrent.X), CSng(ptCurrent.Y))

                Me.m_paneDrag.ReverseTransform _
                    (pfCurrent, dCurrentX, dCurrentX2, dCurrentY, _
                     dCurrentY2)

                ' update scales
                Me.PanScale(Me.m_paneDrag.XAxis, dStartX, dCurrentX)
                ' The Y2 axis is panned by its own converted values, because its scale generally
                ' differs from the Y axis.
                Me.PanScale(Me.m_paneDrag.YAxis, dStartY, dCurrentY)
                Me.PanScale(Me.m_paneDrag.Y2Axis, dStartY2, dCurrentY2)

                Me.UpdateXAxisText()

                Me.m_ctrlGraph.Refresh()

                ' The start point advances on each move, which makes every pan step incremental;
                ' the total change is checked against m_stateZoom only on release.
                Me.m_ptDragStart = e.Location
        End Select

        Return True

    End Function

    Private Function m_ctrlGraph_MouseUpEvent _
        (sender As ZedGraphControl, e As System.Windows.Forms.MouseEventArgs) As Boolean Handles m_ctrlGraph.MouseUpEvent

        If (e Is Nothing) Then Return True
        If (Me.m_ctrlGraph Is Nothing) Then Return True
        If (Me.m_stkZoomStates Is Nothing) Then Return True
        If (e.Button <> System.Windows.Forms.MouseButtons.Left) Then Return True

        ' operating on a pane?
        If (Me.m_bIsOperating AndAlso _
            Me.m_paneDrag IsNot Nothing) Then

            Select Case Me.m_iCameraMode

                Case GraphCameraControllerMode.ZoomXY

                    ' The box is removed whether or not the zoom is applied.
                    Me.m_paneDrag.GraphObjList.Remove(Me.m_boxZoom)
#If DEBUG Then
                    Debug.Print("Setting scale to: " & Me.m_boxZoom.Location.X1.ToString _
                        & "~" & Me.m_boxZoom.Location.X2.ToString)
#End If
                    ' A box that was never shown or has zero width or height leaves the scales
                    ' unchanged and pushes nothing. Abs is needed because the box height is
                    ' negative.
                    If (Me.m_boxZoom.IsVisible AndAlso _
                        Math.Abs(Me.m_boxZoom.Location.Width()) > Double.Epsilon AndAlso _
                        Math.Abs(Me.m_boxZoom.Location.Height()) > Double.Epsilon) Then

                        ' The state is pushed before the scales change so that undo restores the
                        ' view from before the zoom.
                        Me.m_stkZoomStates.Push(Me.m_paneDrag, ZoomState.StateType.Zoom)

                        ' Y2 limits are found by mapping the box's Y values to pixels through the
                        ' still unchanged Y scale and back through the Y2 scale. This must run
                        ' before YAxis.Scale is overwritten below.
                        Dim dYMax As Double = Me.m_paneDrag.Y2Axis.Scale.ReverseTransform _
                            (Me.m_paneDrag.YAxis.Scale.Transform(Me.m_boxZoom.Location.Y1))
                        Dim dYMin As Double = Me.m_paneDrag.Y2Axis.Scale.ReverseTransform _
                            (Me.m_paneDrag.YAxis.Scale.Transform(Me.m_boxZoom.Location.Y2))

                        Me.m_paneDrag.XAxis.Scale.Min = Me.m_boxZoom.Location.X1
                        Me.m_paneDrag.XAxis.Scale.Max = Me.m_boxZoom.Location.X2
                        ' Y2 holds the smaller and Y1 the larger value, as traced in the
                        ' mouse-move handler.
                        Me.m_paneDrag.YAxis.Scale.Min = Me.m_boxZoom.Location.Y2
                        Me.m_paneDrag.YAxis.Scale.Max = Me.m_boxZoom.Location.Y1
                        Me.m_paneDrag.Y2Axis.Scale.Min = dYMin
                        Me.m_paneDrag.Y2Axis.Scale.Max = dYMax

                        ' Auto scaling is turned off so that AxisChange keeps the chosen Y and Y2
                        ' limits.
                        Me.m_paneDrag.YAxis.Scale.MinAuto = False
                        Me.m_paneDrag.YAxis.Scale.MaxAuto = False
                        Me.m_paneDrag.Y2Axis.Scale.MinAuto = False
                        Me.m_paneDrag.Y2Axis.Scale.MaxAuto = False

                        Me.UpdateXAxisText()
                        Me.m_paneDrag.AxisChange()
                        Me.m_ctrlGraph.Refresh()

                    End If

                Case GraphCameraControllerMode.PanXY

                    ' A pan is recorded only if the pane's scales differ from the snapshot taken
                    ' on press, so a click without movement adds no undo step.
                    If (Me.m_stateZoom.IsChanged(Me.m_paneDrag)) Then
                        Me.m_stkZoomStates.Push(Me.m_stateZoom)
                    End If

            End Select

            RaiseEvent Operated(Me, EventArgs.Empty)

        End If

        ' Operation state is cleared even on releases that did not end an operation.
        Me.m_paneDrag = Nothing
        Me.m_bIsOperating = False

        ' change cursor to an arrow
        SetCursor(e.Location)

        Return True

    End Function

    ''' <summary>
    ''' The X axis minimum and maximum are read as XL dates and converted to DateTime, and
    ''' GraphBuilder derives the axis format and title from that range.
    ''' </summary>
    Private Sub UpdateXAxisText()
        If Me.m_ctrlGraph Is Nothing Then Return

        Dim dtMin = XDate.XLDateToDateTime(Me.m_ctrlGraph.GraphPane.XAxis.Scale.Min)
        Dim dtMax = XDate.XLDateToDateTime(Me.m_ctrlGraph.GraphPane.XAxis.Scale.Max)

        ' Set axis format
        Me.m_ctrlGraph.GraphPane.XAxis.Scale.Format = GraphBuilder.GetTimeAxisFormatFrom(dtMin, dtMax)

        ' Set axis text
        Me.m_ctrlGraph.GraphPane.XAxis.Title.Text = GraphBuilder.GetDurationTextFrom(dtMin, dtMax)

    End Sub

    Private Sub SetCursor()
        ' set cursor to current mouse position
        If Me.m_ctrlGraph Is Nothing Then Return

        ' MousePosition is in screen coordinates and must be converted to client coordinates
        ' before comparing it with the chart rectangle.
        SetCursor(Me.m_ctrlGraph.PointToClient(System.Windows.Forms.Control.MousePosition))

    End Sub

    Private Sub SetCursor(ptMouse As Point)

        If Me.m_ctrlGraph Is Nothing Then Return

        ' True when the point lies inside the chart rectangle.
        Dim bIsCursorDirectlyOverAxis As Boolean = _
            Me.m_ctrlGraph.GraphPane.Chart.Rect.Contains _
                (New PointF(CSng(ptMouse.X), CSng(ptMouse.Y)))

        ' default mouse cursor
        Dim dCursor As Windows.Forms.Cursor = Windows.Forms.Cursors.Default

        ' is an operation active?
        Select Case Me.m_iCameraMode

            Case GraphCameraControllerMode.ZoomXY
                ' During a drag the mode's cursor is kept even outside the chart; mode None always
                ' gets the default cursor.
                If (Me.m_bIsOperating OrElse bIsCursorDirectlyOverAxis) Then dCursor = Windows.Forms.Cursors.Cross

            Case GraphCameraControllerMode.PanXY
                If (Me.m_bIsOperating OrElse bIsCursorDirectlyOverAxis) Then dCursor = Windows.Forms.Cursors.SizeAll

        End Select

        ' set cursor if different than control cursor
        If Me.m_ctrlGraph.Cursor IsNot dCursor Then Me.m_ctrlGraph.Cursor = dCursor

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Shifts an axis range by the data distance dragged. Linear axes move by the difference: a
    ''' start of 10 and an end of 12 subtract 2 from Min and Max. Log axes scale by the ratio: a
    ''' start of 10 and an end of 20 halve Min and Max, so the number of visible decades stays the
    ''' same.
    ''' </summary>
    Private Sub PanScale(axPan As Axis, dStart As Double, dEnd As Double)
        If (axPan Is Nothing) Then Return

        If (axPan.Type = AxisType.Log) Then
            axPan.Scale.Min *= (dStart / dEnd)
            axPan.Scale.Max *= (dStart / dEnd)
        Else
            axPan.Scale.Min += (dStart - dEnd)
            axPan.Scale.Max += (dStart - dEnd)
        End If

    End Sub

#End Region

End Class
End Namespace
