Imports DortaTra.Client.Viewing
Imports Bribelio.DortaTra.Service.Graphs

Namespace Graphs
''' <summary>
''' Side panel of the graph view: the graph's task links, its details and the camera links (zoom,
''' pan, undo). The task links only raise events and the host performs each action; the camera
''' links work on the host's camera controller.
''' </summary>
Public Class FormPanelGraph
    Implements IFormPanel

    ''' <summary>
    ''' The task links only raise these events. The host handles them, so this panel performs no
    ''' action itself.
    ''' </summary>
    Public Event CommandNew As EventHandler(Of EventArgs)
    Public Event CommandSetup As EventHandler(Of EventArgs)
    Public Event CommandDelete As EventHandler(Of EventArgs)
    Public Event CommandSaveAs As EventHandler(Of EventArgs)
    Public Event CommandPrint As EventHandler(Of EventArgs)

    Friend WithEvents boxCamera As Bribelio.WinForms.TaskPanel
    Friend WithEvents lnkZoom As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkPan As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkUndo As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkUndoAll As Bribelio.WinForms.ImageLinkLabel

    Private m_cfgSelected As ConfigGraph = Nothing
    ''' <summary>
    ''' Because the field is declared WithEvents, assigning a controller through CameraController
    ''' moves the Changed handler to the new controller.
    ''' </summary>
    Private WithEvents m_cameraController As GraphCameraController = Nothing

    ''' <summary>
    ''' InitializeCamera runs after InitializeComponent because it reads the positions and colours
    ''' of the designer's boxes and links.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The graph view has no print preview.
        lnkPrintPreview.Visible = False
        InitializeCamera()
    End Sub

    ''' <summary>The camera box copies the look of the details box, below it.</summary>
    Private Sub InitializeCamera()
        boxCamera = New Bribelio.WinForms.TaskPanel
        lnkZoom = NewLink(Core.Strings.GraphPanelCameraZoom, Global.DortaTra.Client.Images.Zoom_16x16, 0)
        lnkPan = NewLink(Core.Strings.GraphPanelCameraPan, Global.DortaTra.Client.Images.ViewGraph_16x16, 1)
        lnkUndo = NewLink(Core.Strings.GraphPanelCameraUndo, Global.DortaTra.Client.Images.Undo_16x16, 2)
        lnkUndoAll = NewLink(Core.Strings.GraphPanelCameraUndoAll, Global.DortaTra.Client.Images.Undo_16x16, 3)
        With boxCamera
            .BackColor = boxDetails.BackColor
            .BorderColor = boxDetails.BorderColor
            .BorderStyle = boxDetails.BorderStyle
            .HeaderFill = boxTasks.HeaderFill
            .HeaderImage = Global.DortaTra.Client.Images.Zoom_32x32
            .HeaderText = Core.Strings.GraphPanelCamera
            .HeaderTextColor = boxDetails.HeaderTextColor
            .HoverHeaderTextColor = boxDetails.HoverHeaderTextColor
            .PanelFill = boxDetails.PanelFill
            .Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
            .Anchor = boxDetails.Anchor
            ' The camera box keeps the same vertical gap below the details box as between the
            ' tasks box and the details box. For example, with tasks bottom 100, details top 108
            ' and details bottom 200, the camera box top is 208.
            .Location = New Point(boxDetails.Left, boxDetails.Bottom + (boxDetails.Top - boxTasks.Bottom))
            ' The box is as tall as the bottom of its last link plus 8 pixels.
            .Size = New Size(boxDetails.Width, lnkUndoAll.Bottom + 8)
            .Controls.AddRange(New Control() {lnkZoom, lnkPan, lnkUndo, lnkUndoAll})
        End With
        Me.Controls.Add(boxCamera)
        ' At this point no controller is assigned, so UpdateCamera leaves all four camera links
        ' disabled.
        UpdateCamera()
    End Sub

    Private Function NewLink(ByVal strText As String, ByVal img As Image, ByVal iIndex As Integer) As Bribelio.WinForms.ImageLinkLabel
        Dim lnk As New Bribelio.WinForms.ImageLinkLabel
        lnk.AutoEllipsis = True
        lnk.Cursor = System.Windows.Forms.Cursors.Hand
        lnk.Image = img
        lnk.Text = strText
        ' Link iIndex is placed iIndex × (lnkNew.Top − lnkSetup.Top) from lnkPrint.Top. Index 0
        ' sits at lnkPrint.Top, so the links keep the spacing of the task links.
        lnk.Location = New Point(lnkNew.Left, lnkPrint.Top + iIndex * (lnkNew.Top - lnkSetup.Top))
        lnk.Size = lnkNew.Size
        lnk.Anchor = lnkNew.Anchor
        Return lnk
    End Function

    Private Sub FormPanelGraph_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.UpdateAll()
    End Sub

    Private Sub lnkNew_LinkClicked(sender As Object, e As EventArgs) Handles lnkNew.LinkClicked
        RaiseEvent CommandNew(Me, System.EventArgs.Empty)
    End Sub
    Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
        RaiseEvent CommandSetup(Me, System.EventArgs.Empty)
    End Sub
    Private Sub lnkDelete_LinkClicked(sender As Object, e As EventArgs) Handles lnkDelete.LinkClicked
        RaiseEvent CommandDelete(Me, System.EventArgs.Empty)
    End Sub
    Private Sub lnkSaveAs_LinkClicked(sender As Object, e As EventArgs) Handles lnkSaveAs.LinkClicked
        RaiseEvent CommandSaveAs(Me, System.EventArgs.Empty)
    End Sub
    Private Sub lnkPrint_LinkClicked(sender As Object, e As EventArgs) Handles lnkPrint.LinkClicked
        RaiseEvent CommandPrint(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Switching mode and then updating disables the zoom link, which marks zoom as the active mode
    ''' and leaves pan clickable.
    ''' </summary>
    Private Sub lnkZoom_LinkClicked(sender As Object, e As EventArgs) Handles lnkZoom.LinkClicked
        If m_cameraController IsNot Nothing Then m_cameraController.Mode = GraphCameraControllerMode.ZoomXY
        UpdateCamera()
    End Sub
    Private Sub lnkPan_LinkClicked(sender As Object, e As EventArgs) Handles lnkPan.LinkClicked
        If m_cameraController IsNot Nothing Then m_cameraController.Mode = GraphCameraControllerMode.PanXY
        UpdateCamera()
    End Sub
    ''' <summary>
    ''' Neither undo link updates the panel itself; the controller's undo events reach
    ''' m_cameraController_Changed, which does.
    ''' </summary>
    Private Sub lnkUndo_LinkClicked(sender As Object, e As EventArgs) Handles lnkUndo.LinkClicked
        If m_cameraController IsNot Nothing Then m_cameraController.UndoLastOperation()
    End Sub
    Private Sub lnkUndoAll_LinkClicked(sender As Object, e As EventArgs) Handles lnkUndoAll.LinkClicked
        If m_cameraController IsNot Nothing Then m_cameraController.UndoAllOperations()
    End Sub

    ''' <summary>
    ''' One handler covers the three controller events that can change the mode or the undo count.
    ''' </summary>
    Private Sub m_cameraController_Changed(sender As Object, e As EventArgs) Handles m_cameraController.Operated, m_cameraController.LastOperationUndone, m_cameraController.AllOperationsUndone
        UpdateCamera()
    End Sub

    Public ReadOnly Property Form() As Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>The host's camera controller, worked by the camera links.</summary>
    Public Property CameraController As GraphCameraController
        Get
            Return m_cameraController
        End Get
        Set(value As GraphCameraController)
            m_cameraController = value
            UpdateCamera()
        End Set
    End Property

    ''' <summary>
    ''' Setting the selection refreshes both the details and the camera links.
    ''' </summary>
    Public Property SelectedItem() As ConfigGraph
        Get
            Return m_cfgSelected
        End Get
        Set(ByVal value As ConfigGraph)
            m_cfgSelected = value
            Me.UpdateAll()
        End Set
    End Property

    Private Sub UpdateAll()
        UpdateDetails()
        UpdateCamera()
    End Sub

    ''' <summary>Zoom and pan show which mode is on; undo is enabled while there is something to undo.</summary>
    Private Sub UpdateCamera()
        ' The method returns without a change while the camera links have not been created yet.
        If lnkZoom Is Nothing Then Return
        Dim bHasCamera As Boolean = m_cameraController IsNot Nothing
        ' For example, in ZoomXY mode zoom is disabled and pan is enabled. With no controller, all
        ' four links are disabled.
        lnkZoom.Enabled = bHasCamera AndAlso m_cameraController.Mode <> GraphCameraControllerMode.ZoomXY
        lnkPan.Enabled = bHasCamera AndAlso m_cameraController.Mode <> GraphCameraControllerMode.PanXY
        ' When OperationCount is 0, both undo links are disabled.
        lnkUndo.Enabled = bHasCamera AndAlso m_cameraController.OperationCount > 0
        lnkUndoAll.Enabled = lnkUndo.Enabled
    End Sub

    Private Sub UpdateDetails()
        ' With no selection, the name shows the none text and the other three labels are emptied.
        If m_cfgSelected Is Nothing Then
            lblDetailsName.Text = Core.Strings.GraphsPanelDetailsNone
            lblDetailsAccess.Text = String.Empty
            lblDetailsOwner.Text = String.Empty
            lblDetailsDuration.Text = String.Empty
            Return
        End If

        lblDetailsName.Text = m_cfgSelected.Name

        Dim strDetails As String
        If m_cfgSelected.IsPublic Then
            strDetails = Core.Strings.AccessPublic
        Else
            strDetails = Core.Strings.AccessPrivate
        End If
        lblDetailsAccess.Text = String.Format(Core.Strings.PanelDetailsConfigAccess, strDetails)

        ' If the owner's ID is not found among the users, the unknown-user text is shown instead
        ' of a name.
        Dim cfgUser As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.Items.Item(m_cfgSelected.OwnerID)
        If cfgUser Is Nothing Then
            strDetails = Core.Strings.UserNameUnknown
        Else
            strDetails = cfgUser.NameFull
        End If
        lblDetailsOwner.Text = String.Format(Core.Strings.PanelDetailsConfigOwner, strDetails)

        If m_cfgSelected.DurationType = Bribelio.DortaTra.Service.Graphs.DurationType.Rolling Then
            ' The whole days are taken off to leave the time of day. For example, a rolling
            ' duration of 2 days 03:30 shows 2 and "03:30:00".
            Dim tsSpan As TimeSpan = m_cfgSelected.RollingDuration.Subtract(New TimeSpan(m_cfgSelected.RollingDuration.Days, 0, 0, 0))
            strDetails = String.Format(Core.Strings.GraphPanelDetailsDurationRolling, m_cfgSelected.RollingDuration.Days, tsSpan.ToString)
        Else
            ' The static range uses the culture's short date followed by a 24-hour time, for
            ' example "M/d/yyyy HH:mm:ss" under en-US.
            Dim strFormat As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm:ss"
            strDetails = String.Format(Core.Strings.GraphPanelDetailsDurationStatic, m_cfgSelected.StartTime.ToString(strFormat), m_cfgSelected.EndTime.ToString(strFormat))
        End If
        lblDetailsDuration.Text = strDetails
    End Sub

End Class
End Namespace
