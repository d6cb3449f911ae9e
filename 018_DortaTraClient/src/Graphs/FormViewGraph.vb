' Shows one stored graph configuration as a chart in a view window, rebuilds it on a timer while
' its duration is rolling, and lets the user zoom, save, print, set up, create and delete graphs.
' Navigation hands the form an integer graph ID, which is loaded into the builder and drawn;
' commands come either from the view controller or from the task panel, whose handlers forward to
' the same methods. Refresh timing is shared state: BuildGraph sets the next due time, the timer
' tick rebuilds once that time has passed, and incoming data for a plotted data set can move it.
' Camera zooming stops the timer, so a rebuild does not replace a zoomed view until every zoom
' step has been undone.
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports DortaTra.Client.Viewing
Imports DortaTra.Client.Printing
Imports DortaTra.Client.Security
Imports Bribelio.DortaTra.Service.Graphs
Imports DortaTra.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.WinForms
Imports Security

Namespace Graphs
''' <summary>
''' The form's view controller, task panel, builder and camera controller are created with the form,
''' and Load connects them to the chart.
''' </summary>
Public Class FormViewGraph
    Implements IFormView

    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

    Private WithEvents m_ctlView As New ViewController(Me)
    Private WithEvents m_frmTaskPanel As New FormPanelGraph
    Private m_graphBuilder As New GraphBuilder
    Private WithEvents m_cameraController As New GraphCameraController
    Private m_ptLastMousePosition As Point = Point.Empty
    ''' <summary>
    ''' Time at or after which the next timer tick rebuilds a rolling graph; BuildGraph, undo of
    ''' camera steps and incoming data all move it.
    ''' </summary>
    Private m_tksUpdateTime As Ticks

    Public Sub New()
        InitializeComponent()
        ' The tool tip text handler is attached by hand instead of with a Handles clause.
        AddHandler chtMain.PointValueEvent, AddressOf chtMain_PointValueEvent
    End Sub

    Private Sub FormViewGraph_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Margins are in hundredths of an inch, so 50 gives half an inch on each side of the
        ' landscape page.
        docPrinter.DefaultPageSettings.Margins = New Margins(50, 50, 50, 50)
        docPrinter.DefaultPageSettings.Landscape = True
        ' StandardPrintController replaces the default controller, so no printing progress window
        ' is shown.
        docPrinter.PrintController = New StandardPrintController
        dlgSaveAs.Filter = Core.Strings.GraphSaveAsFilter

        If m_graphBuilder IsNot Nothing Then
            ' Config stays Nothing until a view argument names a graph, and every command and
            ' refresh path checks for that before using it.
            m_graphBuilder.Control = chtMain
            m_graphBuilder.Config = Nothing
        End If

        If m_cameraController IsNot Nothing Then
            m_cameraController.GraphControl = chtMain
            m_cameraController.Mode = GraphCameraControllerMode.ZoomXY
            If m_frmTaskPanel IsNot Nothing Then
                m_frmTaskPanel.CameraController = m_cameraController
            End If
        End If

        ' These are shared events, so the handlers are removed again in Disposed; otherwise the
        ' services would keep the closed form alive and keep calling it.
        AddHandler GraphServices.ModifiedGraph, AddressOf GraphServices_ModifiedGraph
        AddHandler DataSetServices.ReceivedCurrentData, AddressOf DataSetServices_ReceivedCurrentData
    End Sub

    Private Sub FormViewGraph_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler GraphServices.ModifiedGraph, AddressOf GraphServices_ModifiedGraph
        RemoveHandler DataSetServices.ReceivedCurrentData, AddressOf DataSetServices_ReceivedCurrentData
    End Sub

    ''' <summary>
    ''' Nothing happens on a tick unless a rolling graph is loaded, the form is visible and the due
    ''' time has been reached; fixed-range graphs are drawn only by navigation or by a change to
    ''' their configuration.
    ''' </summary>
    Private Sub timUpdate_Tick(sender As Object, e As EventArgs) Handles timUpdate.Tick
        If m_graphBuilder IsNot Nothing Then
            If m_graphBuilder.Config IsNot Nothing Then
                If Me.Visible Then
                    If m_graphBuilder.Config.DurationType = DurationType.Rolling Then
                        If Ticks.Now.CompareTo(m_tksUpdateTime) >= 0 Then
                            BuildGraph()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub m_cameraController_Operating(sender As Object, e As EventArgs) Handles m_cameraController.Operating
        ' Stopping the timer keeps a scheduled rebuild from wiping out the zoom the user is
        ' making, and point value tips are hidden while the camera operates.
        timUpdate.Stop()
        chtMain.IsShowPointValues = False
    End Sub

    Private Sub m_cameraController_Operated(sender As Object, e As EventArgs) Handles m_cameraController.Operated
        chtMain.IsShowPointValues = True
    End Sub

    Private Sub m_cameraController_LastOperationUndone(sender As Object, e As EventArgs) Handles m_cameraController.LastOperationUndone
        ' The timer starts again only after the last camera step is undone, and the first rebuild
        ' comes five seconds later instead of at once.
        If m_cameraController.OperationCount <= 0 Then
            timUpdate.Start()
            m_tksUpdateTime = Ticks.Now.AddSeconds(5)
        End If
    End Sub

    Private Sub m_cameraController_AllOperationsUndone(sender As Object, e As EventArgs) Handles m_cameraController.AllOperationsUndone
        ' Undoing every step at once is treated the same as undoing the final step.
        m_cameraController_LastOperationUndone(sender, e)
    End Sub

    Private Function chtMain_MouseMoveEvent(sender As ZedGraph.ZedGraphControl, e As MouseEventArgs) As Boolean Handles chtMain.MouseMoveEvent
        If e Is Nothing Then Return False
        ' Returning True for a move to the same location tells ZedGraph the event is handled, so
        ' it skips its own processing of moves that did not change the position.
        If e.Location.Equals(m_ptLastMousePosition) Then Return True
        m_ptLastMousePosition = e.Location
        Return False
    End Function

    ''' <summary>
    ''' The tool tip of a plotted point: the curve's label, the time and the value with the units
    ''' of the data set held in the curve's Tag.
    ''' </summary>
    Private Function chtMain_PointValueEvent(sender As ZedGraph.ZedGraphControl, pane As ZedGraph.GraphPane, curve As ZedGraph.CurveItem, iPt As Integer) As String
        ' An index outside the curve's points gives an empty tip. For a curve labelled "Temp" with
        ' Y = 12.3456789 and a data set whose short unit name is "C", the result is "Temp", the
        ' time, and "12.3457 C" on three lines, since "G6" keeps six significant digits.
        If curve Is Nothing OrElse iPt < 0 OrElse iPt >= curve.Points.Count Then Return String.Empty
        Dim pt As ZedGraph.PointPair = curve.Points(iPt)
        Dim strTime As String = ZedGraph.XDate.XLDateToDateTime(pt.X).ToString("G")
        Dim strValue As String = pt.Y.ToString("G6")
        Dim dsPlot As DortaTra.DataStructures.DataSets.DataSet = TryCast(curve.Tag, DortaTra.DataStructures.DataSets.DataSet)
        If dsPlot IsNot Nothing Then strValue &= " " & dsPlot.Units.NameShort
        Return curve.Label.Text & Environment.NewLine & strTime & Environment.NewLine & strValue
    End Function

    Private Sub docPrinter_PrintPage(sender As Object, e As PrintPageEventArgs) Handles docPrinter.PrintPage
        If e IsNot Nothing Then
            If e.Graphics IsNot Nothing Then
                Dim rectPrintBounds As Rectangle = PrintServices.GetContentBoundsFrom(docPrinter)
                ' The screen rectangle is kept in the pane's Tag so EndPrint can size the chart
                ' back for the window after drawing at page size.
                chtMain.MasterPane.Tag = chtMain.MasterPane.Rect
                chtMain.MasterPane.ReSize(e.Graphics, New RectangleF(rectPrintBounds.X, rectPrintBounds.Y, rectPrintBounds.Width, rectPrintBounds.Height))
                chtMain.MasterPane.Draw(e.Graphics)

                If DortaTra.DataBase.Properties.PropertyManager.Get("signature_show_line", False) Then
                    Dim strSignature As String
                    Dim fontSignature As Font
                    ' A name is printed only when that setting is on and a valid user is signed
                    ' in; otherwise a blank line for a handwritten signature is printed.
                    If DortaTra.DataBase.Properties.PropertyManager.Get("signature_show_name", False) AndAlso DortaTra.DataBase.Database.UserServices.CurrentUserID <> Global.Security.ConfigUser.InvalidUserID Then
                        strSignature = DortaTra.DataBase.Database.UserServices.CurrentUser.NameFull
                        fontSignature = New Font(Font, FontStyle.Underline)
                    Else
                        strSignature = "__________________________________________________"
                        fontSignature = Font
                    End If
                    strSignature = String.Format(Core.Strings.GraphPrintSignature, strSignature)
                    Dim sizeHeader As SizeF = e.Graphics.MeasureString(strSignature, fontSignature)
                    ' The measured size anchors the signature to the bottom right corner of the
                    ' printable area, on top of the chart.
                    e.Graphics.DrawString(strSignature, fontSignature, Brushes.Black, rectPrintBounds.Right - sizeHeader.Width, rectPrintBounds.Bottom - sizeHeader.Height)
                    ' Only the underlined font made here is disposed; the form's own Font must
                    ' stay alive.
                    If fontSignature IsNot Font Then fontSignature.Dispose()
                End If

                e.HasMorePages = False
            End If
        End If
    End Sub

    Private Sub docPrinter_EndPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles docPrinter.EndPrint
        ' Tag is cleared after the restore so a later EndPrint without a printed page does not
        ' resize from an old rectangle.
        If chtMain.MasterPane.Tag IsNot Nothing Then
            Using grfx As Graphics = chtMain.CreateGraphics
                chtMain.MasterPane.ReSize(grfx, DirectCast(chtMain.MasterPane.Tag, RectangleF))
            End Using
            chtMain.MasterPane.Tag = Nothing
        End If
    End Sub

    Private Sub m_ctlView_ShowedView(sender As Object, e As EventArgsViewLink) Handles m_ctlView.ShowedView
        If e IsNot Nothing Then
            If e.ViewLink IsNot Nothing Then
                If e.ViewLink.ViewArguments IsNot Nothing Then
                    If e.ViewLink.ViewArguments.Length > 0 Then
                        If m_graphBuilder IsNot Nothing Then
                            ' Every command except print preview is enabled once a view argument
                            ' is present, even if the argument is not a known graph ID.
                            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.[New], True))
                            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, True))
                            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, True))
                            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, True))
                            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, True))
                            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, False))

                            ' The first view argument must be an Integer graph ID; any other type,
                            ' or an ID with no configuration, leaves the current graph as it is.
                            If TypeOf e.ViewLink.ViewArguments(0) Is Integer Then
                                Dim intGraphID As Integer = DirectCast(e.ViewLink.ViewArguments(0), Integer)
                                Dim cfgGraph As ConfigGraph = GraphServices.Items(intGraphID)
                                If cfgGraph IsNot Nothing Then
                                    m_graphBuilder.Config = cfgGraph
                                    If m_frmTaskPanel IsNot Nothing Then m_frmTaskPanel.SelectedItem = m_graphBuilder.Config
                                    BuildGraph()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub m_ctlView_CommandNew(sender As Object, e As EventArgs) Handles m_ctlView.CommandNew
        Dim cfgGraph As ConfigGraph = GraphWindowServices.CreateGraph()
        If cfgGraph IsNot Nothing Then
            If m_ctlView IsNot Nothing Then
                ' The new graph is opened by navigating to this same view with its ID as the
                ' argument, which leads to ShowedView loading and drawing it.
                Dim lnkView As ViewLink = New ViewLink(m_ctlView.ViewID, New Object() {cfgGraph.GraphID})
                If lnkView IsNot Nothing Then lnkView.Invoke()
            End If
        End If
    End Sub

    Private Sub m_ctlView_CommandSetup(sender As Object, e As EventArgs) Handles m_ctlView.CommandSetup
        If m_graphBuilder IsNot Nothing Then
            If m_graphBuilder.Config IsNot Nothing Then
                GraphWindowServices.SetupGraph(m_graphBuilder.Config.GraphID)
            End If
        End If
    End Sub

    Private Sub m_ctlView_CommandDelete(sender As Object, e As EventArgs) Handles m_ctlView.CommandDelete
        If m_graphBuilder IsNot Nothing Then
            If m_graphBuilder.Config IsNot Nothing Then
                If SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then
                    Dim user As ConfigUser = DortaTra.DataBase.Database.UserServices.CurrentUser
                    If user IsNot Nothing Then
                        Dim strMessage As String
                        ' Users below Admin may delete only graphs they own; admins may delete any
                        ' graph.
                        If user.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso m_graphBuilder.Config.OwnerID <> user.UserID Then
                            strMessage = Core.Strings.ErrorGraphCantDeleteConfigYouDontOwn
                            WinForms.MessageBox.Show(strMessage, MessageBoxType.Critical)
                            Return
                        End If

                        strMessage = Core.Strings.MessageGraphOkToDelete
                        Dim result As DialogResult = WinForms.MessageBox.Show(strMessage, MessageBoxType.Question)
                        If result = DialogResult.Yes Then
                            ' After the question is answered Yes the user must authenticate again
                            ' before anything is removed.
                            If SecurityWindowServices.AuthenticateCurrentUser Then
                                If m_ctlView IsNot Nothing Then
                                    ' The link that shows this graph is found so that its parent
                                    ' view can be shown before the graph is removed.
                                    Dim lnkView As ViewLink = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me), New Object() {m_graphBuilder.Config.GraphID})
                                    If lnkView IsNot Nothing Then
                                        If lnkView.ParentViewLink IsNot Nothing Then
                                            lnkView.ParentViewLink.Invoke()
                                        End If
                                    End If

                                    If GraphServices.Items.Remove(m_graphBuilder.Config.GraphID) Then
                                        ' The unique name is built from the configuration the
                                        ' builder still holds, so it stays available after removal
                                        ' from the service list.
                                        strMessage = String.Format(Core.Strings.LogGraphDeleted, GraphServices.BuildUniqueName(m_graphBuilder.Config))
                                        DortaTra.DataBase.Database.LogServices.Write(Logging.LogEntryType.Delete, strMessage, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub m_ctlView_CommandSaveAs(sender As Object, e As EventArgs) Handles m_ctlView.CommandSaveAs
        If dlgSaveAs IsNot Nothing Then
            If dlgSaveAs.ShowDialog = DialogResult.OK Then
                If dlgSaveAs.FileName.Length > 0 Then
                    Dim fmtImage As ImageFormat
                    ' FilterIndex is 1-based and follows the order of the entries in the filter
                    ' string; index 1 and any unexpected index save as BMP, so changing the filter
                    ' text order changes which format each entry writes.
                    Select Case dlgSaveAs.FilterIndex
                        Case 2 : fmtImage = ImageFormat.Gif
                        Case 3 : fmtImage = ImageFormat.Jpeg
                        Case 4 : fmtImage = ImageFormat.Png
                        Case 5 : fmtImage = ImageFormat.Tiff
                        Case Else : fmtImage = ImageFormat.Bmp
                    End Select
                    ' A failed save is reported to the user.
                    Try
                        Using imgChart As Image = chtMain.MasterPane.GetImage()
                            imgChart.Save(dlgSaveAs.FileName, fmtImage)
                        End Using
                    Catch ex As Exception
                        WinForms.MessageBox.Show(ex.Message, MessageBoxType.Error)
                    End Try
                End If
            End If
        End If
    End Sub

    Private Sub m_ctlView_CommandPrint(sender As Object, e As EventArgs) Handles m_ctlView.CommandPrint
        ' The print dialog is opened through BeginInvoke, so it appears after the current command
        ' has been handled instead of inside it.
        BeginInvoke(New MethodInvoker(AddressOf ShowPrintDialog))
    End Sub

    Private Sub m_frmTaskPanel_CommandNew(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandNew
        ' The task panel handlers below forward to the view controller handlers, so both entry
        ' points act the same.
        m_ctlView_CommandNew(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSetup(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandSetup
        m_ctlView_CommandSetup(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandDelete(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandDelete
        m_ctlView_CommandDelete(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSaveAs(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandSaveAs
        m_ctlView_CommandSaveAs(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandPrint(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandPrint
        m_ctlView_CommandPrint(sender, e)
    End Sub

    Private Sub GraphServices_ModifiedGraph(sender As Object, e As EventArgsGraph)
        If e IsNot Nothing Then
            If m_graphBuilder IsNot Nothing Then
                If e.Graph IsNot Nothing Then
                    If m_graphBuilder.Config IsNot Nothing Then
                        ' Any modified graph makes the task panel reselect the current
                        ' configuration, but only a change to the graph being shown causes a
                        ' rebuild.
                        If m_frmTaskPanel IsNot Nothing Then m_frmTaskPanel.SelectedItem = m_graphBuilder.Config
                        If e.Graph.GraphID = m_graphBuilder.Config.GraphID Then BuildGraph()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Incoming data never rebuilds the graph directly; it can only move the due time that the
    ''' timer tick checks.
    ''' </summary>
    Private Sub DataSetServices_ReceivedCurrentData(sender As Object, e As EventArgsCurrentData)
        Dim blnUpdate As Boolean = False
        If e IsNot Nothing Then
            If m_graphBuilder IsNot Nothing Then
                If e.CurrentData IsNot Nothing Then
                    If m_graphBuilder.Config IsNot Nothing Then
                        If Me.Visible Then
                            If timUpdate.Enabled Then
                                If m_graphBuilder.Config.DurationType = DurationType.Rolling Then
                                    ' Only rolling graphs of at most one day, shown while the
                                    ' timer is running, react to incoming data, so a zoomed graph,
                                    ' which has its timer stopped, is not affected.
                                    If m_graphBuilder.Config.RollingDuration.TotalDays <= 1 Then
                                        ' The due time is moved only when the gap between it and
                                        ' now is at least 5000 in either direction; a smaller gap
                                        ' leaves a schedule already set close by in place.
                                        Dim intElapse As Integer = m_tksUpdateTime.Subtract(Ticks.Now)
                                        If intElapse >= 5000 OrElse intElapse <= -5000 Then
                                            ' The nested loops stop at the first axis whose data
                                            ' set list contains the data set that sent the data;
                                            ' data for unplotted data sets changes nothing.
                                            For Each axis As ConfigGraphAxis In m_graphBuilder.Config.Axes
                                                If axis IsNot Nothing Then
                                                    For Each item As ConfigDataSetListItem In axis.DataSetList.Items
                                                        If item IsNot Nothing Then
                                                            If e.CurrentData.Config.DataSetID = item.DataSetID Then
                                                                blnUpdate = True
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                    If blnUpdate Then Exit For
                                                End If
                                            Next
                                            If blnUpdate Then m_tksUpdateTime = Ticks.Now.AddSeconds(5)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Public ReadOnly Property Controller As ViewController Implements IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form As Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property TaskPanel As IFormPanel Implements IFormView.TaskPanel
        Get
            Return m_frmTaskPanel
        End Get
    End Property

    Private Sub BuildGraph()
        ' Rebuilding clears the camera steps, so any zoom is lost and the chart returns to its
        ' full range.
        If m_cameraController IsNot Nothing Then m_cameraController.ClearOperations()
        If m_graphBuilder IsNot Nothing Then
            ' The timer is stopped during the build and started again afterwards, with the next
            ' refresh scheduled one minute later.
            timUpdate.Stop()
            m_graphBuilder.Build()
            m_tksUpdateTime = Ticks.Now.AddMinutes(1)
            timUpdate.Start()
        End If
    End Sub

    Private Sub ShowPrintDialog()
        ' The print job is named after the graph's unique name; any failure while printing is
        ' shown in a message box instead of being thrown.
        If m_graphBuilder IsNot Nothing Then docPrinter.DocumentName = GraphServices.BuildUniqueName(m_graphBuilder.Config)
        If dlgPrint.ShowDialog = DialogResult.OK Then
            Try
                docPrinter.Print()
            Catch e As Exception
                WinForms.MessageBox.Show(e.Message, MessageBoxType.Error)
            End Try
        End If
    End Sub
End Class
End Namespace
