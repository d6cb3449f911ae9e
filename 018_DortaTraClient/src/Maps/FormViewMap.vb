' Shows one saved map on a canvas through a MapController, opens related views when map items are
' double-clicked, and runs the New, Setup, Delete, Save As and Print commands. These commands can
' come from either the view controller or the task panel. When a view is shown, ShowedView takes
' the map id from the first view argument, publishes which commands are available, and loads that
' ConfigMap into the controller. The controller's MapConfig is then the current map that setup,
' delete, print naming and the modification handler all read. Load subscribes to the shared
' MapServices.ModifiedMap event and Disposed removes that subscription. Printing goes from
' BeginInvoke to ShowPrintDialog, then docPrinter.Print, then PrintPage.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports DortaTra.Core
Imports DortaTra.Client.Viewing
Imports DortaTra.Client.Security
Imports DortaTra.Client.Printing
Imports DortaTra.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Statuses
Imports DortaTra.Database.Properties
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.WinForms
Imports Logging
Imports Bribelio.DortaTra.Service
Imports Bribelio.DortaTra.Service.Maps
Imports Service = Bribelio.DortaTra.Service
Imports Security

Namespace Maps
''' <summary>
''' Through IFormView it exposes its view controller, itself as the form, and its task panel to the
''' hosting code.
''' </summary>
Public Class FormViewMap
    Implements IFormView

#Region "Events"
    ''' <summary>
    ''' Raised once for each command type whenever a view is shown, each time with a command type
    ''' and a Boolean flag.
    ''' </summary>
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand
#End Region




#Region "Private Properties"

    ''' <summary>
    ''' Built with this form as its owner; its ShowedView and Command events are handled below
    ''' through WithEvents.
    ''' </summary>
    Private WithEvents m_ctlView As ViewController = New ViewController(Me)
    ''' <summary>
    ''' The panel's commands are forwarded to the same handlers that the view controller's commands
    ''' use.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As FormPanelMap = New FormPanelMap()

    ''' <summary>
    ''' MapConfig stays Nothing until ShowedView loads a map, so handlers that need it check it
    ''' first.
    ''' </summary>
    Private WithEvents m_mapController As MapController = New MapController()

#End Region

#Region "Constructor"
    Public Sub New()


        Me.InitializeComponent()

    End Sub
#End Region

#Region "Form Events"
    Private Sub FormViewMap_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        'setup printing defaults
        With Me.docPrinter
            ' PrintDocument margins are in hundredths of an inch. Landscape is the default, and
            ' PrintPage uses it to pick a 1200x900 canvas size.
            .DefaultPageSettings.Margins = New Margins(50, 50, 50, 50)
            .DefaultPageSettings.Landscape = True
            ' StandardPrintController prints without the progress dialog that the default print
            ' controller shows.
            .PrintController = New StandardPrintController
        End With

        ' CommandSaveAs reads FilterIndex 2 to 5 as GIF, JPEG, PNG and TIFF, so the entries of
        ' this filter must stay in that order.
        Me.dlgSaveAs.Filter = Strings.GraphSaveAsFilter

        'setup map controller

        If m_mapController IsNot Nothing Then
            ' The map is fixed in place and its items cannot be moved, but items can be selected
            ' and carry data.
            m_mapController.AllowZooms = False
            m_mapController.AllowPans = False
            m_mapController.AllowItemSelection = True
            m_mapController.AllowItemDragDrop = False
            m_mapController.AllowItemData = True
            m_mapController.MapControl = Me.canvasMap
            m_mapController.MapConfig = Nothing
        End If

        ' The event is shared, so the handler must be removed in Disposed or the service would
        ' keep calling this form after it is gone.
        AddHandler MapServices.ModifiedMap, AddressOf MapServices_ModifiedMap
    End Sub

    Private Sub FormViewMap_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        If m_mapController IsNot Nothing Then m_mapController.Dispose()
        RemoveHandler MapServices.ModifiedMap, AddressOf MapServices_ModifiedMap
    End Sub
    ''' <summary>
    ''' Picks a view from the runtime type of the item. The data set, alarm group and instrument
    ''' cases all open the same real-time status view and differ only in the argument array they
    ''' pass.
    ''' </summary>
    Private Sub m_mapController_ItemDoubleClicked(ByVal sender As Object, ByVal e As EventArgsConfigMapItem) Handles m_mapController.ItemDoubleClicked
        ' show appropriate view based on map item type
        If e Is Nothing OrElse e.MapItem Is Nothing Then Return

        If TypeOf e.MapItem Is ConfigMapItemDataSet Then
            ' show data set chart
            Dim di As ConfigMapItemDataSet = DirectCast(e.MapItem, ConfigMapItemDataSet)
            ' An unknown data set id gives Nothing, and then nothing opens.
            Dim cdi As ConfigDataSet = DortaTra.Database.DataSets.DataSetServices.Items(di.DataSetID)
            If cdi IsNot Nothing Then
                ' The registered link is copied for its name, image, view id and parent, and only
                ' its arguments are replaced: location, instrument and data type string.
                Dim strViewID As String = ViewLinkServices.GetViewID(GetType(DortaTra.Client.RealTimeStatus.FormViewRtStatusDataSets))
                Dim ddl As ViewLink = ViewLinkServices.Items.GetByViewID(strViewID)
                If ddl IsNot Nothing Then
                    ddl = New ViewLink(ddl.Name, ddl.ImageIndex, ddl.ViewID, New Object() {cdi.LocationID, cdi.InstrumentID, cdi.DataType.TypeString}, ddl.ParentViewLink)

                    If ddl IsNot Nothing Then ddl.Invoke()
                End If
            End If


        ElseIf TypeOf e.MapItem Is ConfigMapItemAlarmGroup Then
            ' show alarm group items
            Dim di As ConfigMapItemAlarmGroup = DirectCast(e.MapItem, ConfigMapItemAlarmGroup)

            Dim strViewID As String = ViewLinkServices.GetViewID(GetType(DortaTra.Client.RealTimeStatus.FormViewRtStatusDataSets))
            Dim ddl As ViewLink = ViewLinkServices.Items.GetByViewID(strViewID)
            If ddl IsNot Nothing Then
                ' The alarm group id goes in the fourth slot. The three slots the data set case
                ' fills get -1, -1 and an empty string.
                ddl = New ViewLink(ddl.Name, ddl.ImageIndex, ddl.ViewID, New Object() {-1, -1, String.Empty, di.AlarmGroupID}, ddl.ParentViewLink)

                If ddl IsNot Nothing Then ddl.Invoke()
            End If

        ElseIf TypeOf e.MapItem Is ConfigMapItemInstrument Then
            ' show instrument status
            Dim di As ConfigMapItemInstrument = DirectCast(e.MapItem, ConfigMapItemInstrument)
            ' The map item stores an instrument contact id, which is resolved to the current
            ' instrument through the live status list. If there is no status or no instrument,
            ' nothing opens.
            Dim status As CurrentRealTimeInstrumentStatus = StatusServices.RealTimeInstrumentStatuses.GetByInstrumentContactID(di.InstrumentContactID)

            If status IsNot Nothing AndAlso status.CurrentInstrument IsNot Nothing Then

                Dim strViewID As String = ViewLinkServices.GetViewID(GetType(DortaTra.Client.RealTimeStatus.FormViewRtStatusDataSets))
                Dim ddl As ViewLink = ViewLinkServices.Items.GetByViewID(strViewID)
                If ddl IsNot Nothing Then
                    ' The instrument id sits in the second slot, the same position it has in the
                    ' data set case.
                    ddl = New ViewLink(ddl.Name, ddl.ImageIndex, ddl.ViewID, New Object() {-1, status.CurrentInstrument.InstrumentID}, ddl.ParentViewLink)

                    If ddl IsNot Nothing Then ddl.Invoke()
                End If


            End If

        ElseIf TypeOf e.MapItem Is ConfigMapItemWebCam Then
            'show webcam
            Dim di As ConfigMapItemWebCam = DirectCast(e.MapItem, ConfigMapItemWebCam)

            Try
                ' Process.Start hands the URL to the operating system's default handler, and any
                ' failure is shown in a message instead of being thrown.
                Diagnostics.Process.Start(di.WebCamUrl)
            Catch ex As Exception
                MessageBox.Show(ex.Message, MessageBoxType.Error)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Resizes the canvas for a moment to a fixed pixel size based on orientation, renders it to an
    ''' image, scales that image into the page content bounds and restores the canvas. It can then
    ''' add a signature line.
    ''' </summary>
    Private Sub docPrinter_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles docPrinter.PrintPage
        ' Returns before the canvas is touched, so its layout is not left suspended.
        If e Is Nothing OrElse e.Graphics Is Nothing Then Exit Sub

        'print map to graphics
        Me.canvasMap.SuspendLayout()        'turn off auto layout and redraw stuff
        ' Mono gives back the undocked size without a Resize, so a second print would take the nodes at
        ' screen size; the bounds are put back below so each print resizes from them.
        Dim rectCanvas As Rectangle = Me.canvasMap.Bounds
        ' A docked control ignores Width and Height, so it has to be undocked before resizing.
        Me.canvasMap.Dock = System.Windows.Forms.DockStyle.None 'so we can resize


        'preload the map and set it to the right page orientation
        With Me.canvasMap
            ' The page orientation decides the shape: landscape gives 1200x900 and portrait gives
            ' 900x1200.
            If e.PageSettings.Landscape Then
                'maximize
                .Width = 1200
                .Height = 900

            Else
                'maximize
                .Width = 900
                .Height = 1200
            End If
        End With

        'get the size of the page
        Dim rect As Rectangle = PrintServices.GetContentBoundsFrom(Me.docPrinter)

        'draw map to graphics
        Dim oImage As Image = Me.canvasMap.Layer.ToImage(Me.canvasMap.Width, Me.canvasMap.Height, System.Drawing.Brushes.White)
        If oImage IsNot Nothing Then
            e.Graphics.DrawImage(oImage, rect.X, rect.Y, rect.Width, rect.Height)
            oImage.Dispose()
        End If

        ' Bounds are restored before docking is turned back on and layout resumes.
        Me.canvasMap.Bounds = rectCanvas
        Me.canvasMap.Dock = System.Windows.Forms.DockStyle.Fill 'reset size so dock works again
        Me.canvasMap.ResumeLayout() 'turn back on auto layout and redraw stuff

        ' Both signature properties default to False when they are not set.
        If PropertyManager.Get("signature_show_line", False) Then
            Dim oFont As Font
            Dim strName As String
            ' The user's full name is printed only when a valid user is logged in. Otherwise a
            ' blank underscore line is used with the form's own font.
            If PropertyManager.Get("signature_show_name", False) AndAlso DortaTra.Database.Database.UserServices.CurrentUserID <> Global.Security.ConfigUser.InvalidUserID Then
                strName = DortaTra.Database.Database.UserServices.CurrentUser.NameFull
                oFont = New Font(Me.Font, FontStyle.Underline)
            Else
                strName = "__________________________________________________"
                oFont = Me.Font
            End If

            'put a horizontal line at the bottom right above the page margin
            strName = String.Format(Strings.GraphPrintSignature, strName)

            ' The box is as wide as the text and two font heights tall, anchored at the bottom
            ' right of the content bounds. For example, with Right 1050, Bottom 800, text width
            ' 300 and font height 15, the box is at X 750, Y 770 and measures 300x30. It is filled
            ' white, and the text is drawn at Y 785.
            Dim rectSign As New RectangleF(rect.X, rect.Y, e.Graphics.MeasureString(strName, oFont).Width, oFont.Height * 2)
            rectSign.X = rect.Right - rectSign.Width
            rectSign.Y = rect.Bottom - rectSign.Height
            e.Graphics.FillRectangle(Brushes.White, rectSign)
            rectSign.Height = rectSign.Height / 2
            rectSign.Y = rectSign.Y + rectSign.Height
            e.Graphics.DrawString(strName, oFont, Brushes.Black, rectSign.X, rectSign.Y)
            ' Only the underlined font created above is disposed. The form's font belongs to the
            ' form.
            If oFont IsNot Me.Font Then oFont.Dispose()
        End If

        ' The whole map always fits on one page.
        e.HasMorePages = False
    End Sub
#End Region

#Region "Controller Events"

    ''' <summary>
    ''' PrintPreview is raised with False and the other five commands with True. All are raised
    ''' before the map loads, and the method returns early if there are no view arguments.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView
        If e Is Nothing OrElse e.ViewLink Is Nothing OrElse e.ViewLink.ViewArguments Is Nothing OrElse e.ViewLink.ViewArguments.Length <= 0 OrElse m_mapController Is Nothing Then Exit Sub

        'setup command substitutions
        Dim args As EventArgsViewCommand
        args = New EventArgsViewCommand(ViewCommandType.New, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Setup, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Delete, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.SaveAs, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Print, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
        RaiseEvent UpdateCommand(Me, args)

        'load the layout from the first argument, must be a int id
        If TypeOf e.ViewLink.ViewArguments(0) Is Integer Then
            Dim mapID As Integer = DirectCast(e.ViewLink.ViewArguments(0), Integer)
            Dim config As ConfigMap = MapServices.Items(mapID)
            If config IsNot Nothing Then
                m_mapController.MapConfig = config

                'select it in task panel
                If m_frmTaskPanel IsNot Nothing Then m_frmTaskPanel.SelectedItem = m_mapController.MapConfig
            End If
        End If
    End Sub

    Private Sub m_ctlView_CommandNew(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandNew
        ' A Nothing result ends the command. Otherwise this same view is opened with the new id,
        ' which raises ShowedView and loads the map.
        Dim config As ConfigMap = MapWindowServices.CreateMap
        If config Is Nothing OrElse m_ctlView Is Nothing Then Exit Sub

        Dim dd As New ViewLink(m_ctlView.ViewID, {config.MapID})
        If dd IsNot Nothing Then dd.Invoke()
    End Sub

    Private Sub m_ctlView_CommandSetup(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandSetup
        If m_mapController Is Nothing OrElse m_mapController.MapConfig Is Nothing Then Exit Sub

        ' Any change saved here comes back through ModifiedMap, which reloads the map.
        MapWindowServices.SetupMap(m_mapController.MapConfig.MapID)

    End Sub

    Private Sub m_ctlView_CommandDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandDelete
        If m_mapController Is Nothing OrElse m_mapController.MapConfig Is Nothing Then Exit Sub
        ' The user needs at least User authority. After that, a non-admin can delete only a map
        ' they own.
        If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then Exit Sub

        Dim user As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
        If user Is Nothing Then Exit Sub

        'check for not owner and not admin
        If user.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso m_mapController.MapConfig.OwnerID <> user.UserID Then
            Dim str As String = Strings.ErrorMapCantDeleteConfigYouDontOwn
            MessageBox.Show(str, MessageBoxType.Stop)
            Exit Sub
        End If

        'make sure user wants to go through with this
        Dim strMsg As String = Strings.MessageMapOkToDelete
        ' The user must confirm and then enter their password again before anything is removed.
        If MessageBox.Show(strMsg, MessageBoxType.Question) <> DialogResult.Yes Then Exit Sub

        'password check
        If SecurityWindowServices.AuthenticateCurrentUser() = False Then Exit Sub

        If m_ctlView Is Nothing Then Exit Sub


        '  if passes close, setup command to map DS view
        Dim dl As ViewLink
        ' Looks up this view's link for this map id and invokes its parent, so the display moves
        ' to the parent view before the map is removed.
        Dim strViewID As String = ViewLinkServices.GetViewID(Me)
        dl = ViewLinkServices.Items.GetByViewID(strViewID, New Object() {m_mapController.MapConfig.MapID})
        If dl IsNot Nothing AndAlso dl.ParentViewLink IsNot Nothing Then dl.ParentViewLink.Invoke()

        ' The log entry is written only when Remove reports success. It uses the map config that
        ' is still held by the controller.
        If MapServices.Items.Remove(m_mapController.MapConfig.MapID) Then
            'success
            strMsg = String.Format(Strings.LogMapDeleted, MapServices.BuildUniqueName(m_mapController.MapConfig))
            DortaTra.Database.Database.LogServices.Write(LogEntryType.Delete, strMsg, False)
        End If
    End Sub


    Private Sub m_ctlView_CommandSaveAs(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandSaveAs
        ' Stops if the dialog is cancelled or no file name was given.
        If Me.dlgSaveAs Is Nothing OrElse Not Me.dlgSaveAs.ShowDialog() = DialogResult.OK OrElse Me.dlgSaveAs.FileName.Length <= 0 Then Exit Sub

        'get the format 
        Dim fmt As System.Drawing.Imaging.ImageFormat
        Select Case Me.dlgSaveAs.FilterIndex
            Case 2
                fmt = Drawing.Imaging.ImageFormat.Gif
            Case 3
                fmt = Drawing.Imaging.ImageFormat.Jpeg
            Case 4
                fmt = Drawing.Imaging.ImageFormat.Png
            Case 5
                fmt = Drawing.Imaging.ImageFormat.Tiff
            Case Else 'defaults to bmp
                fmt = Drawing.Imaging.ImageFormat.Bmp
        End Select

        'draw to image
        Try
            ' Renders at the canvas's current on-screen size, not at the print size. Using
            ' disposes the image even if Save throws.
            Using bmp As Image = Me.canvasMap.Layer.ToImage(Me.canvasMap.Width, Me.canvasMap.Height, Brushes.White)
                bmp.Save(Me.dlgSaveAs.FileName, fmt)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, MessageBoxType.Error)
        End Try
    End Sub

    Private Sub m_ctlView_CommandPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandPrint

        ' BeginInvoke posts the dialog to the message loop, so it opens after the current command
        ' handler has returned.
        Me.BeginInvoke(New MethodInvoker(AddressOf ShowPrintDialog))

    End Sub



#End Region

#Region "Service Events"

    Private Sub MapServices_ModifiedMap(ByVal sender As Object, ByVal e As EventArgsConfigMap)
        ' The panel selection is set again for any modified map, but the canvas reloads only when
        ' the modified map is the one shown.
        If e Is Nothing OrElse m_mapController Is Nothing OrElse e.Map Is Nothing OrElse m_mapController.MapConfig Is Nothing Then Exit Sub

        'reload that item
        If m_frmTaskPanel IsNot Nothing Then m_frmTaskPanel.SelectedItem = m_mapController.MapConfig
        If e.Map.MapID = m_mapController.MapConfig.MapID Then m_mapController.Update()

    End Sub
#End Region

#Region "Panel Events"

    Private Sub m_frmTaskPanel_CommandNew(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_frmTaskPanel.CommandNew
        ' Passes the same sender and arguments on, so panel commands behave exactly like view
        ' commands.
        Me.m_ctlView_CommandNew(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSetup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_frmTaskPanel.CommandSetup
        Me.m_ctlView_CommandSetup(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandDelete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_frmTaskPanel.CommandDelete
        Me.m_ctlView_CommandDelete(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSaveAs(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_frmTaskPanel.CommandSaveAs
        Me.m_ctlView_CommandSaveAs(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandPrint(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_frmTaskPanel.CommandPrint
        Me.m_ctlView_CommandPrint(sender, e)
    End Sub

#End Region

#Region "Public Properties"
    Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property


    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property


    Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
        Get
            Return m_frmTaskPanel

        End Get
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Shows the print dialog box and prints the map.
    ''' </summary>
    Private Sub ShowPrintDialog()
        ' Named before the dialog opens so the print job carries the map's unique name. Print
        ' raises PrintPage, and any error it throws is shown in a message.
        If m_mapController IsNot Nothing Then docPrinter.DocumentName = MapServices.BuildUniqueName(m_mapController.MapConfig)
        If Me.dlgPrint.ShowDialog() = DialogResult.OK Then
            Try
                Me.docPrinter.Print()
            Catch ex As Exception
                MessageBox.Show(ex.Message, MessageBoxType.Error)
            End Try
        End If
    End Sub
#End Region


End Class
End Namespace
