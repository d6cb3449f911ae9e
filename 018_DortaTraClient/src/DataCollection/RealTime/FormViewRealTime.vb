Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Timers
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Instrumentation
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.Database.Instrumentation.Drivers
Imports DortaTra.Database.Instrumentation.IO
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Instrumentation.IO
Imports DortaTra.Client.Security
Imports DortaTra.Client.Viewing
Imports DortaTra.WinForms
Imports DortaTra.WpfForms.ApexZ
Imports Security
Imports Instrumentation

Namespace DataCollection.RealTime
''' <summary>
''' Summary description for FormRealTimeData.
''' </summary>
Partial Public Class FormViewRealTime
    Inherits System.Windows.Forms.Form
    Implements IFormView


    ' constants for GetScrollInfo and SetScrollInfo Windows API function call
    ' could be sbHorizonal (&H0&) or sbVertical (&H1&)
    Public Enum eScrollBar As Integer
        ''' <summary>
        ''' These values match SB_HORZ and SB_VERT and are passed as the nBar argument of
        ''' GetScrollPos and SetScrollPos.
        ''' </summary>
        sbHorizontal = &H0
        sbVertical = &H1
    End Enum
    Private Const SB_HORZ As Integer = 0
    Private Const SB_VERT As Integer = 1
    ' the second parameter for the GetScrollInfo Windows API function
    ' can be any combination of the following constants using the Or operator. All
    '  values are additive.
    Private Const SB_CTL As Integer = 2
    ''' <summary>
    ''' These are mask bits for SCROLLINFO.fMask. LogViewUpdateHandler ORs all three, 1 Or 2 Or 4 =
    ''' 7, to read range, page and position in one call.
    ''' </summary>
    Private Const SIF_RANGE As Integer = &H1
    Private Const SIF_PAGE As Integer = &H2
    Private Const SIF_POS As Integer = &H4

    ' This data structure gets used in subsequent calls to GetScorllInfo and
    ' SetScrollInfo Windows API functions.
    Private Structure SCROLLINFO
        ''' <summary>
        ''' Field order and Integer width must stay as they are, because the structure is passed by
        ''' reference to the Win32 GetScrollInfo, which reads it by layout. Seven 4-byte fields give
        ''' a cbSize of 28.
        ''' </summary>
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim nMin As Integer
        Dim nMax As Integer
        Dim nPage As Integer
        Dim nPos As Integer
        Dim nTrackPos As Integer
    End Structure

    Enum EXECUTION_STATE As UInteger
        ES_SYSTEM_REQUIRED = &H1
        ES_DISPLAY_REQUIRED = &H2
        ES_CONTINUOUS = &H80000000UI
        ES_AWAYMODE_REQUIRED = &H40
    End Enum

    Private Declare Auto Function SetThreadExecutionState Lib "Kernel32.DLL" (ByVal state As EXECUTION_STATE) As EXECUTION_STATE

    ''' <summary>
    ''' hWnd is declared as Integer, so callers pass the handle through ToInt32 or CInt.
    ''' </summary>
    Private Declare Function GetScrollInfo Lib "USER32" (ByVal hWnd As Integer, ByVal n As Integer, _
         ByRef lpScrollInfo As SCROLLINFO) As Integer

    Private Declare Function GetScrollPos Lib "USER32" (ByVal hWnd As Integer, ByVal nBar As Integer) As Integer

    Private Declare Function SetScrollPos Lib "USER32" (ByVal hWnd As IntPtr, ByVal nBar As Integer, ByVal nPos As Integer, ByVal bRedraw As Boolean) As Integer


#Region "Class Implementation"

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add logview update timer
        AddHandler m_logViewUpdateWorker.Elapsed, New ElapsedEventHandler(AddressOf LogViewUpdateHandler)
        m_logViewUpdateWorker.AutoReset = True
        m_logViewUpdateWorker.Start()
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SetThreadExecutionState(EXECUTION_STATE.ES_CONTINUOUS And EXECUTION_STATE.ES_SYSTEM_REQUIRED)

    End Sub

    ''' <summary>
    ''' The controller and the task panel are created with the form and exposed through IFormView.
    ''' WithEvents binds the Handles clauses below to them.
    ''' </summary>
    Private WithEvents m_ctlView As New ViewController(Me)
    Private WithEvents m_frmTaskPanel As New FormPanelRealTime

    ''' <summary>
    ''' Log lines raised by the services are queued here under SyncLock, and the timer moves them
    ''' into lstLog. Only the UI thread touches lstLog.
    ''' </summary>
    Private m_logEvents As New List(Of ListViewItem)()
    ''' <summary>
    ''' This is a System.Timers.Timer with a 60 ms interval. Elapsed runs on a thread-pool thread,
    ''' not the UI thread.
    ''' </summary>
    Private m_logViewUpdateWorker As New Timer(60)

    ' Maximum number of entries kept in the log list view (in LogViewUpdateHandler)
    Private Const MaxLogSize As Integer = 1000


    ''' <summary>
    ''' A comparer to assign to the TreeView.TreeViewNodeSorter property.
    ''' </summary>
    Friend Class TreeNodeComparer
        Implements IComparer

        ''' <summary>
        ''' Orders sibling nodes for TreeView.Sort. Among connections, Ethernet nodes sort before
        ''' serial nodes. Instruments sort by address. A Nothing argument or a node without a Tag
        ''' reports 1.
        ''' </summary>
        Public Overloads Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

            If x Is Nothing Then Return 1
            If y Is Nothing Then Return 1

            Dim nodeX As TreeNode = CType(x, TreeNode)
            Dim nodeY As TreeNode = CType(y, TreeNode)

            If nodeX.Tag Is Nothing Then Return 1
            If nodeY.Tag Is Nothing Then Return 1

            If TypeOf nodeX.Tag Is ConfigConnSerial Then
                If TypeOf nodeY.Tag Is ConfigConnSerial Then
                    ' Serial connections order by the difference of their ComPort values. For
                    ' example, 3 against 10 gives -7, so 3 comes first.
                    Return CType(nodeX.Tag, ConfigConnSerial).ComPort - CType(nodeY.Tag, ConfigConnSerial).ComPort
                Else
                    Return 1
                End If
            ElseIf TypeOf nodeX.Tag Is ConfigConnEthernet Then
                If TypeOf nodeY.Tag Is ConfigConnEthernet Then
                    Dim ipX As Byte() = CType(nodeX.Tag, ConfigConnEthernet).IPAddress.GetAddressBytes()
                    Dim ipY As Byte() = CType(nodeY.Tag, ConfigConnEthernet).IPAddress.GetAddressBytes()
                    For i As Integer = 0 To ipX.Length - 1
                        If i >= ipY.Length Then Exit For
                        Dim n As Integer = CInt(ipX(i)) - CInt(ipY(i))
                        If Not (n = 0) Then
                            Return n
                        End If
                    Next
                    Return 1
                Else
                    Return -1
                End If
            ElseIf TypeOf nodeX.Tag Is ConfigInstrumentContact Then
                If TypeOf nodeY.Tag Is ConfigInstrumentContact Then
                    ' Instruments under one connection order by InstrumentAddress, e.g. address 2
                    ' before address 11.
                    Return (CType(nodeX.Tag, ConfigInstrumentContact).InstrumentAddress - CType(nodeY.Tag, ConfigInstrumentContact).InstrumentAddress)
                Else
                    Return -1
                End If
            End If
            Return -1
        End Function ' Compare
    End Class

#End Region


#Region "Form Methods"

    Private Sub FormViewRealTime_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' setup tree view
        treeSetup.ImageList = DortaTra.WinForms.ImageLists.RealTimeStatuses.ImageList_16x16
        ' The sorter is set before UpdateTree so that the first fill and every later SortTree call
        ' use the same order.
        treeSetup.TreeViewNodeSorter = New TreeNodeComparer()
        UpdateTree()

        ' setup list view
        clmMessage.Width = -2

        ' add handlers to update the log list view and status messages
        AddHandler ConnectionServices.LoggingConnectionEvent, AddressOf RealTimeServices_LoggingDriverEvent
        ' The connection and driver logging events both feed the same handler and the same queue.
        AddHandler DriverServices.LoggingDriverEvent, AddressOf RealTimeServices_LoggingDriverEvent
        AddHandler ConnectionServices.UpdatedDriverStatus, AddressOf RealTimeServices_UpdatedDriverStatus

        ' add handlers to update the TreeView on changes to the setup data
        AddHandler ConnectionServices.AddedConnection, AddressOf RealTimeServices_AddedConnection
        AddHandler ConnectionServices.ModifiedConnection, AddressOf RealTimeServices_ModifiedConnection
        AddHandler ConnectionServices.RemovedConnection, AddressOf RealTimeServices_RemovedConnection
        AddHandler InstrumentContactServices.AddedInstrumentContact, AddressOf RealTimeServices_AddedInstrumentContact
        AddHandler InstrumentContactServices.ModifiedInstrumentContact, AddressOf RealTimeServices_ModifiedInstrumentContact
        AddHandler InstrumentContactServices.RemovedInstrumentContact, AddressOf RealTimeServices_RemovedInstrumentContact

    End Sub

    ''' <summary>
    ''' The services outlive this form and hold references to these handlers. Removing them keeps
    ''' events from reaching a disposed form. Each AddHandler in Load needs a matching RemoveHandler
    ''' here.
    ''' </summary>
    Private Sub FormViewRealTime_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        ' remove handlers
        RemoveHandler ConnectionServices.LoggingConnectionEvent, AddressOf RealTimeServices_LoggingDriverEvent
        RemoveHandler DriverServices.LoggingDriverEvent, AddressOf RealTimeServices_LoggingDriverEvent
        RemoveHandler ConnectionServices.UpdatedDriverStatus, AddressOf RealTimeServices_UpdatedDriverStatus
        RemoveHandler ConnectionServices.AddedConnection, AddressOf RealTimeServices_AddedConnection
        RemoveHandler ConnectionServices.ModifiedConnection, AddressOf RealTimeServices_ModifiedConnection
        RemoveHandler ConnectionServices.RemovedConnection, AddressOf RealTimeServices_RemovedConnection
        RemoveHandler InstrumentContactServices.AddedInstrumentContact, AddressOf RealTimeServices_AddedInstrumentContact
        RemoveHandler InstrumentContactServices.ModifiedInstrumentContact, AddressOf RealTimeServices_ModifiedInstrumentContact
        RemoveHandler InstrumentContactServices.RemovedInstrumentContact, AddressOf RealTimeServices_RemovedInstrumentContact
    End Sub

    Private Sub FormViewRealTime_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

    End Sub
#End Region


#Region "treeSetup Methods"

    ''' <summary>
    ''' Pushes the selection to the task panel. A connection node sets only the connection. An
    ''' instrument node sets the contact plus its connection, looked up by type and ID. Any other
    ''' node, such as the computer root, clears both.
    ''' </summary>
    Private Sub treeSetup_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeSetup.AfterSelect

        ' set up variables
        Dim cfgConn As ConfigConn = Nothing
        Dim cfgContact As ConfigInstrumentContact = Nothing

        ' make sure we have a tree and a task panel reference
        If e Is Nothing Then Return
        If m_frmTaskPanel Is Nothing Then Return

        ' check the node
        If e.Node Is Nothing Then Return

        ' check what sort of node we have
        If TypeOf e.Node.Tag Is ConfigConn Then
            cfgConn = CType(e.Node.Tag, ConfigConn)
        ElseIf TypeOf e.Node.Tag Is ConfigInstrumentContact Then
            cfgContact = CType(e.Node.Tag, ConfigInstrumentContact)
            ' The connection comes from the service, not from the parent tree node, so it is
            ' Nothing if the contact's connection is no longer registered.
            cfgConn = ConnectionServices.GetConnection(cfgContact.ConnectionType, cfgContact.ConnectionID)
        End If

        m_frmTaskPanel.SelectedConnection = cfgConn
        m_frmTaskPanel.SelectedInstrumentContact = cfgContact

        ' now enable the applicable command buttons
        UpdateCommandButtons()
    End Sub

    ''' <summary>
    ''' A right-click does not select a node by itself, so the clicked node is selected first. That
    ''' also runs AfterSelect, and the Get calls below then see the clicked node. Clicking empty
    ''' space cancels the menu.
    ''' </summary>
    Private Sub m_contextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles m_contextMenu.Opening

        ' select the node that was right-clicked
        Dim locationClick As Point = treeSetup.PointToClient(Control.MousePosition)
        Dim nodeClick As TreeNode = treeSetup.GetNodeAt(locationClick)
        If nodeClick Is Nothing Then
            If e IsNot Nothing Then e.Cancel = True
            Return
        End If
        treeSetup.SelectedNode = nodeClick

        Dim cfgConnection As ConfigConn = GetSelectedConnection()
        Dim cfgContact As ConfigInstrumentContact = GetSelectedInstrumentContact()

        If cfgContact IsNot Nothing Then

            ' ContactID is selected
            Dim enaPauseSampling As Boolean = False
            Dim enaViewApexStatus As Boolean = False

            ' Pause and resume items appear only for RAC drivers with NewRACInstrumentWithPause
            ' set. The Apex status item appears only for RtLorledorApexZ drivers. A DriverID with no driver
            ' leaves both hidden.
            Dim cfgDriver As ConfigDriver = DriverServices.Drivers(cfgContact.DriverID)
            If cfgDriver IsNot Nothing Then
                If cfgDriver.DriverType.ID = DriverTypeID.RtLorledorActiveCountSampler AndAlso cfgContact.NewRACInstrumentWithPause = True Then
                    ' it's a RAC driver configuration and has the pause/resume sampling feature so update context menu
                    enaPauseSampling = True
                ElseIf cfgDriver.DriverType.ID = DriverTypeID.RtLorledorApexZ Then
                    enaViewApexStatus = True
                End If
            End If

            ' ContactID (probably) requires operations (e.g. enable/disable/delete, sampling start/stop/pause/resume)
            m_menuItemAddSerialConnection.Visible = False
            m_menuItemAddEthernetConnection.Visible = False
            m_menuItemAddInstrument.Visible = False
            m_menuItemAddSeparator.Visible = False
            m_menuItemSetupConnection.Visible = False
            m_menuItemSetupInstrument.Visible = True
            m_menuItemEnableConnection.Visible = False
            m_menuItemDisableConnection.Visible = False
            m_menuItemStartInstrument.Visible = Not cfgContact.Enabled
            m_menuItemStopInstrument.Visible = cfgContact.Enabled
            m_menuItemSetupSeparator.Visible = True
            m_menuItemRemoveConnection.Visible = False
            m_menuItemRemoveInstrument.Visible = True

            ' Every item below requires an enabled contact. Start shows when not sampling and Stop
            ' when sampling. Pause shows when sampling and not paused, Resume when sampling and
            ' paused.
            m_menuItemViewApexStatus.Visible = (enaViewApexStatus And cfgContact.Enabled)
            m_menuItemStartSamplingInstrument.Visible = (cfgContact.Enabled And enaPauseSampling And Not cfgContact.Sampling)
            m_menuItemStopSamplingInstrument.Visible = (cfgContact.Enabled And enaPauseSampling And cfgContact.Sampling)
            m_menuItemPauseSamplingInstrument.Visible = (cfgContact.Enabled And enaPauseSampling And cfgContact.Sampling And
                                                         Not cfgContact.Pause)
            m_menuItemResumeSamplingInstrument.Visible = (cfgContact.Enabled And enaPauseSampling And cfgContact.Sampling And
                                                          cfgContact.Pause)
        ElseIf cfgConnection IsNot Nothing Then

            ' ConnectionID is selected
            m_menuItemAddSerialConnection.Visible = False
            m_menuItemAddEthernetConnection.Visible = False
            m_menuItemAddInstrument.Visible = True
            m_menuItemAddSeparator.Visible = True
            m_menuItemSetupConnection.Visible = True
            m_menuItemSetupInstrument.Visible = False
            ' Exactly one of Enable and Disable is shown, the one that changes the current state.
            m_menuItemEnableConnection.Visible = Not cfgConnection.Enabled
            m_menuItemDisableConnection.Visible = cfgConnection.Enabled
            m_menuItemStartInstrument.Visible = False
            m_menuItemStopInstrument.Visible = False
            m_menuItemSetupSeparator.Visible = True
            m_menuItemRemoveConnection.Visible = True
            m_menuItemRemoveInstrument.Visible = False

            m_menuItemStartSamplingInstrument.Visible = False
            m_menuItemStopSamplingInstrument.Visible = False
            m_menuItemPauseSamplingInstrument.Visible = False
            m_menuItemResumeSamplingInstrument.Visible = False
            m_menuItemViewApexStatus.Visible = False
        Else
            ' root is selected
            m_menuItemAddSerialConnection.Visible = True
            m_menuItemAddEthernetConnection.Visible = True
            m_menuItemAddInstrument.Visible = False
            m_menuItemAddSeparator.Visible = False
            m_menuItemSetupConnection.Visible = False
            m_menuItemSetupInstrument.Visible = False
            m_menuItemEnableConnection.Visible = False
            m_menuItemDisableConnection.Visible = False
            m_menuItemStartInstrument.Visible = False
            m_menuItemStopInstrument.Visible = False
            m_menuItemSetupSeparator.Visible = False
            m_menuItemRemoveConnection.Visible = False
            m_menuItemRemoveInstrument.Visible = False

            m_menuItemStartSamplingInstrument.Visible = False
            m_menuItemStopSamplingInstrument.Visible = False
            m_menuItemPauseSamplingInstrument.Visible = False
            m_menuItemResumeSamplingInstrument.Visible = False
            m_menuItemViewApexStatus.Visible = False
        End If

    End Sub

    Private Sub m_menuItemAddSerialConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemAddSerialConnection.Click
        OnConnAddSerial()
    End Sub

    Private Sub m_menuItemAddEthernetConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemAddEthernetConnection.Click
        OnConnAddEthernet()
    End Sub

    Private Sub m_menuItemAddInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemAddInstrument.Click
        OnInstrumentAdd()
    End Sub

    Private Sub m_menuItemSetupConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemSetupConnection.Click
        OnConnSetup()
    End Sub

    Private Sub m_menuItemSetupInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemSetupInstrument.Click
        OnInstrumentSetup()
    End Sub

    Private Sub m_menuItemEnableConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemEnableConnection.Click
        OnConnEnable(True)
    End Sub

    Private Sub m_menuItemDisableConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemDisableConnection.Click
        OnConnEnable(False)
    End Sub

    Private Sub m_menuItemStartInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemStartInstrument.Click
        OnInstrumentEnable(True)
    End Sub

    Private Sub m_menuItemStopInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemStopInstrument.Click
        OnInstrumentEnable(False)
    End Sub

    Private Sub m_menuItemRemoveConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemRemoveConnection.Click
        OnConnDelete()
    End Sub

    Private Sub m_menuItemRemoveInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemRemoveInstrument.Click
        OnInstrumentDelete()
    End Sub

    Private Sub m_menuItemStartSamplingInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemStartSamplingInstrument.Click
        OnInstrumentSampling(True)
    End Sub

    Private Sub m_menuItemStopSamplingInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemStopSamplingInstrument.Click
        OnInstrumentSampling(False)
    End Sub

    Private Sub m_menuItemPauseSamplingInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemPauseSamplingInstrument.Click
        OnInstrumentPause(True)
    End Sub

    Private Sub m_menuItemResumeSamplingInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemResumeSamplingInstrument.Click
        OnInstrumentPause(False)
    End Sub
#End Region


#Region "TaskPanel Methods"

    Private Sub m_frmTaskPanel_CommandAddSerialConnection(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandAddSerialConnection
        OnConnAddSerial()
    End Sub

    Private Sub m_frmTaskPanel_CommandAddEthernetConnection(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandAddEthernetConnection
        OnConnAddEthernet()
    End Sub

    Private Sub m_frmTaskPanel_CommandDiscoverApexs(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandDiscoverApexs
        OnDiscoverApexs()
    End Sub

    Private Sub m_frmTaskPanel_CommandSetupConnection(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandSetupConnection
        OnConnSetup()
    End Sub

    Private Sub m_frmTaskPanel_CommandRemoveConnection(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandRemoveConnection
        OnConnDelete()
    End Sub

    Private Sub m_frmTaskPanel_CommandEnableConnection(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandEnableConnection
        OnConnEnable(True)
    End Sub

    Private Sub m_frmTaskPanel_CommandDisableConnection(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandDisableConnection
        OnConnEnable(False)
    End Sub

    Private Sub m_frmTaskPanel_CommandAddInstrument(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandAddInstrument
        OnInstrumentAdd()
    End Sub

    Private Sub m_frmTaskPanel_CommandSetupInstrument(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandSetupInstrument
        OnInstrumentSetup()
    End Sub

    Private Sub m_frmTaskPanel_CommandRemoveInstrument(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandRemoveInstrument
        OnInstrumentDelete()
    End Sub

    Private Sub m_frmTaskPanel_CommandEnableInstrument(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandEnableInstrument
        OnInstrumentEnable(True)
    End Sub

    Private Sub m_frmTaskPanel_CommandDisableInstrument(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandDisableInstrument
        OnInstrumentEnable(False)
    End Sub

    Private Sub m_frmTaskPanel_CommandStartSampling(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandStartSampling
        OnInstrumentSampling(True)
    End Sub

    Private Sub m_frmTaskPanel_CommandStopSampling(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandStopSampling
        OnInstrumentSampling(False)
    End Sub

    Private Sub m_frmTaskPanel_CommandPauseSampling(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandPauseSampling
        OnInstrumentPause(True)
    End Sub

    Private Sub m_frmTaskPanel_CommandResumeSampling(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandResumeSampling
        OnInstrumentPause(False)
    End Sub

    Private Sub m_frmTaskPanel_CommandStartValidating(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandStartValidating
        OnInstrumentValidate(True)
    End Sub

    Private Sub m_frmTaskPanel_CommandStopValidating(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandStopValidating
        OnInstrumentValidate(False)
    End Sub

#End Region


#Region "ViewController Methods"

    ''' <summary>
    ''' Event raised when a command button's enabled status has changed.
    ''' </summary>
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) _
        Implements IFormView.UpdateCommand

    Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView

        ' set up the indicator lights and enable buttons for this connection
        UpdateCommandButtons()

    End Sub

    ''' <summary>
    ''' With a connection or one of its instruments selected, New adds an instrument to that
    ''' connection. With the root or nothing selected, it adds a serial connection.
    ''' </summary>
    Private Sub m_ctlView_CommandNew(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandNew

        ' create a new instrument or connection, depending on what is active
        If GetSelectedConnection() IsNot Nothing Then
            OnInstrumentAdd()
        Else
            OnConnAddSerial()
        End If

    End Sub

    Private Sub m_ctlView_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandSetup

        ' setup selected instrument , else setup selected connection
        If GetSelectedInstrumentContact() IsNot Nothing Then
            OnInstrumentSetup()
        ElseIf GetSelectedConnection() IsNot Nothing Then
            OnConnSetup()
        End If

    End Sub

    Private Sub m_ctlView_CommandDelete(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandDelete

        ' delete selected instrument , else delete selected connection
        If GetSelectedInstrumentContact() IsNot Nothing Then
            OnInstrumentDelete()
        ElseIf GetSelectedConnection() IsNot Nothing Then
            OnConnDelete()
        End If

    End Sub

#End Region


#Region "IFormView implementation"

    Public ReadOnly Property Controller As ViewController Implements IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property TaskPanel As IFormPanel Implements IFormView.TaskPanel
        Get
            Return m_frmTaskPanel
        End Get
    End Property

#End Region


#Region "Private Methods"

    ''' <summary>
    ''' Rebuilds the whole tree from the services. The computer node must be Nodes(0), because the
    ''' overload below and the added-item handlers read it by that index.
    ''' </summary>
    Private Sub UpdateTree()

        ' Init var
        Dim nodeComputer As TreeNode

        ' clear the tree
        treeSetup.Nodes.Clear()

        ' Add a node for the computer and assign the connection nodes to the computer node
        Dim idxComputer As Integer = 0
        nodeComputer = New TreeNode("Computer", idxComputer, idxComputer)

        If nodeComputer IsNot Nothing Then

            treeSetup.Nodes.Add(nodeComputer)

            ' BeginUpdate and EndUpdate suppress repainting while all connection and instrument
            ' nodes are added and sorted.
            treeSetup.BeginUpdate()
            UpdateTree(ConnectionServices.SerialConnections)
            UpdateTree(ConnectionServices.EthernetConnections)
            SortTree()
            treeSetup.EndUpdate()

            nodeComputer.Expand()
        End If

    End Sub

    ''' <summary>
    ''' Adds one node per connection under the computer node. For each connection it scans every
    ''' instrument contact, so the cost grows with connections times contacts.
    ''' </summary>
    Private Sub UpdateTree(ByVal colConnections As ConfigConnCollection)

        ' Init Var
        Dim nodeComputer As TreeNode
        Dim nodeConnection As TreeNode
        Dim nodeInstrument As TreeNode

        ' loop through connections       
        If colConnections IsNot Nothing AndAlso treeSetup.Nodes.Count > 0 Then

            ' Add all the connection nodes to the computer node thant was aleady add in the UpdateTree method
            nodeComputer = treeSetup.Nodes.Item(0)
            If nodeComputer IsNot Nothing Then
                For Each cfgConn As ConfigConn In colConnections
                    Dim idx As Integer
                    If cfgConn IsNot Nothing Then
                        idx = GetConnectionImageIndex(cfgConn)
                        nodeConnection = New TreeNode(cfgConn.Name, idx, idx)
                        If nodeConnection IsNot Nothing Then
                            nodeConnection.Tag = cfgConn
                            nodeComputer.Nodes.Add(nodeConnection)
                        End If

                        ' Add all the instruments contact nodes to the connection node that was already added in the computer node
                        For Each cfgContact As ConfigInstrumentContact In InstrumentContactServices.InstrumentContacts
                            If cfgContact IsNot Nothing Then
                                ' Contacts are matched on both ConnectionID and ConnectionType,
                                ' the same pair that GetConnection uses to find a connection.
                                If cfgContact.ConnectionID = cfgConn.ConnectionID AndAlso _
                                cfgContact.ConnectionType = cfgConn.ConnectionType Then
                                    Dim sName As String = GetInstrumentNodeName(cfgContact)
                                    idx = GetInstrumentImageIndex(cfgContact)
                                    nodeInstrument = New TreeNode(sName, idx, idx)
                                    If nodeConnection IsNot Nothing AndAlso nodeInstrument IsNot Nothing Then
                                        nodeInstrument.Tag = cfgContact
                                        nodeConnection.Nodes.Add(nodeInstrument)
                                    End If
                                End If
                            End If
                        Next

                        If nodeConnection IsNot Nothing Then nodeConnection.Expand()
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' TreeView.Sort can change the selected node and the scroll position. Both are saved before
    ''' the sort and restored after, so the user's view stays put.
    ''' </summary>
    Private Sub SortTree()
        Dim nodeSel As TreeNode
        ' USER32 exists on Windows only; elsewhere the sort runs without keeping the scroll position.
        Dim bWin32 As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT
        Dim ScrollVertValue As Integer = If(bWin32, GetScrollPos(CInt(treeSetup.Handle), eScrollBar.sbVertical), 0)
        Dim ScrollHorValue As Integer = If(bWin32, GetScrollPos(CInt(treeSetup.Handle), eScrollBar.sbHorizontal), 0)
        nodeSel = treeSetup.SelectedNode
        treeSetup.Sort()
        treeSetup.SelectedNode = nodeSel
        If bWin32 Then SetScrollPos(treeSetup.Handle, eScrollBar.sbVertical, ScrollVertValue, True)
        If bWin32 Then SetScrollPos(treeSetup.Handle, eScrollBar.sbHorizontal, ScrollHorValue, True)

    End Sub

    ''' <summary>
    ''' The base icon is Ethernet for ConfigConnEthernet and serial for every other type. A disabled
    ''' connection gets the Disabled overlay on top.
    ''' </summary>
    Private Function GetConnectionImageIndex(ByVal cfgConn As ConfigConn) As Integer
        Dim idx As Integer = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.SerialPort

        If cfgConn Is Nothing Then
            Return idx
        End If

        If TypeOf cfgConn Is ConfigConnEthernet Then
            idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Ethernet
        Else
            idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.SerialPort
        End If

        If cfgConn.Enabled = False Then
            idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.GetOverlayedImageIndex(idx, DortaTra.WinForms.ImageLists.RealTimeStatuses.Overlay.Disabled)
        End If

        Return idx
    End Function

    ''' <summary>
    ''' Picks an icon by searching the lower-cased model name for substrings. The tests run in order
    ''' and the first match wins. A name containing "hh" or "handheld" gets the handheld icon
    ''' whatever else it contains, and one containing "nc" never reaches the later branches. With no
    ''' status, no instrument record or no matching text, the icon stays Unassigned.
    ''' </summary>
    Private Function GetInstrumentImageIndex(ByVal cfgContact As ConfigInstrumentContact) As Integer
        Dim idx As Integer = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Unassigned
        Dim cfgInstrument As ConfigInstrument = Nothing
        Dim status As InstrumentContactStatus = Nothing

        If cfgContact Is Nothing Then
            Return idx
        End If

        status = InstrumentContactServices.GetInstrumentContactStatus(cfgContact.ContactID)
        If Not status Is Nothing Then
            cfgInstrument = InstrumentServices.Items(status.InstrumentID)
        End If

        If Not cfgInstrument Is Nothing Then
            Dim modelName As String = cfgInstrument.Model.ToLower()
            If modelName.IndexOf("handheld") >= 0 OrElse modelName.IndexOf("hh") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Handheld
            ElseIf modelName.IndexOf("solair") >= 0 Then
                ' "110" is tested before "200" and "350", so a name containing both takes the
                ' Solair110 icon.
                If modelName.IndexOf("110") >= 0 Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Solair110
                ElseIf modelName.IndexOf("200") >= 0 OrElse modelName.IndexOf("350") >= 0 Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Solair350
                Else
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Solair
                End If
            ElseIf modelName.IndexOf("boulder") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Solair
            ElseIf modelName.IndexOf("nanocount") >= 0 OrElse modelName.IndexOf("nc") >= 0 Then
                If modelName.IndexOf("+") >= 0 Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.NCPlus
                Else
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.NC
                End If
            ElseIf modelName.IndexOf("remote") >= 0 Then
                ' Inside "remote", the substring tests for lpc, ld and 110 run before the suffix
                ' tests. "4pn" is tested before "4p", and a bare "4" suffix last.
                If modelName.IndexOf("lpc") >= 0 Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.RemoteLPC
                ElseIf modelName.IndexOf("ld") >= 0 Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.RemoteLD
                ElseIf modelName.IndexOf("110") >= 0 Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Remote110
                ElseIf modelName.EndsWith("4pn") Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Remote4PN
                ElseIf modelName.EndsWith("4p") Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Remote4P
                ElseIf modelName.EndsWith("4v") Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Remote4V
                ElseIf modelName.EndsWith("4i") OrElse modelName.EndsWith("cems") Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Remote4V
                ElseIf modelName.EndsWith("4") Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Remote4
                End If
            ElseIf modelName.IndexOf("amc") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.AMC
            ElseIf modelName.IndexOf("manifold") >= 0 Then
                If modelName.IndexOf("mini") >= 0 OrElse modelName.IndexOf("6pt") >= 0 Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.ManifoldMini
                Else
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Manifold
                End If
            ElseIf modelName.IndexOf("multiplexer") >= 0 OrElse modelName.IndexOf("mux") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Multiplexer
            ElseIf modelName.IndexOf("rac") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Rac
            ElseIf modelName.IndexOf("neptune") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Neptune
            ElseIf modelName.IndexOf("apexr") >= 0 Then
                ' An apexr model whose name ends in "p" gets the ApexRp icon. The name cannot be
                ' empty here, because it contains "apexr".
                If modelName.Chars(modelName.Length - 1) = "p" Then
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.ApexRp
                Else
                    idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.ApexR
                End If
            ElseIf modelName.IndexOf("apexz") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.ApexZ
            ElseIf modelName.IndexOf("apexp") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.ApexP
            ElseIf modelName.IndexOf("vertex") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.Vertex
            ElseIf modelName.IndexOf("7017") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.LD7017
            ElseIf modelName.IndexOf("7045") >= 0 Then
                idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.SS_ImageIndex.LD7045
            End If
        End If

        Dim overlay As DortaTra.WinForms.ImageLists.RealTimeStatuses.Overlay = DortaTra.WinForms.ImageLists.RealTimeStatuses.Overlay.None
        ' Disabled takes precedence over Error. An enabled contact with no status, or with no
        ' error, gets Overlay.None.
        If cfgContact.Enabled = False Then
            overlay = DortaTra.WinForms.ImageLists.RealTimeStatuses.Overlay.Disabled

        ElseIf status IsNot Nothing AndAlso status.InError() Then
            overlay = DortaTra.WinForms.ImageLists.RealTimeStatuses.Overlay.Error
        End If
        idx = DortaTra.WinForms.ImageLists.RealTimeStatuses.GetOverlayedImageIndex(idx, overlay)

        Return idx
    End Function

    ''' <summary>
    ''' Node text is the instrument name plus the address padded to two digits, e.g. address 7 gives
    ''' "07". With no status, no instrument or an empty name, RTUnknownInstrumentName is used.
    ''' </summary>
    Private Function GetInstrumentNodeName(ByVal cfgContact As ConfigInstrumentContact) As String

        If cfgContact Is Nothing Then
            Return String.Empty
        End If

        Dim sName As String = String.Empty
        Dim cfgInstrument As ConfigInstrument = Nothing
        Dim status As InstrumentContactStatus = InstrumentContactServices.GetInstrumentContactStatus(cfgContact.ContactID)

        If Not status Is Nothing Then
            cfgInstrument = InstrumentServices.Items(status.InstrumentID)
            If Not cfgInstrument Is Nothing Then sName = cfgInstrument.Name
        End If

        If sName.Length <= 0 Then
            ' no instrument defined, use generic string
            sName = Strings.RTUnknownInstrumentName
        End If

        sName = String.Format(Strings.RTInstrumentContactInfoFormat, sName, _
         cfgContact.InstrumentAddress.ToString("00"))

        Return sName
    End Function

    ''' <summary>
    ''' For an instrument node this returns the contact's connection as found by the service, not
    ''' the parent node's Tag. The root node has no Tag and gives Nothing.
    ''' </summary>
    Private Function GetSelectedConnection() As ConfigConn

        Dim cfgConn As ConfigConn = Nothing

        ' From the selected node we read if it's a ConfigConn or a ConfigInstrumentContact
        Dim tagObject As Object

        If treeSetup.SelectedNode Is Nothing Then
            Return Nothing
        Else
            tagObject = treeSetup.SelectedNode.Tag
        End If

        If tagObject Is Nothing Then
            cfgConn = Nothing

        ElseIf TypeOf tagObject Is ConfigConn Then
            cfgConn = CType(tagObject, ConfigConn)

        ElseIf TypeOf tagObject Is ConfigInstrumentContact Then
            ' tagObject is a ConfigInstrumentContact
            Dim cfgContact = CType(tagObject, ConfigInstrumentContact)

            ' Get the Connection object that's linked to the ConfigInstrumentContact instrument
            If cfgContact IsNot Nothing Then
                cfgConn = ConnectionServices.GetConnection( _
                    cfgContact.ConnectionType, cfgContact.ConnectionID)
            End If

        End If

        Return cfgConn
    End Function

    ''' <summary>
    ''' Returns Nothing for the root and for connection nodes; only a ConfigInstrumentContact tag
    ''' counts.
    ''' </summary>
    Private Function GetSelectedInstrumentContact() As ConfigInstrumentContact
        If treeSetup.SelectedNode Is Nothing Then
            Return Nothing
        ElseIf treeSetup.SelectedNode.Tag Is Nothing Then
            Return Nothing
        Else
            If Not TypeOf treeSetup.SelectedNode.Tag Is ConfigInstrumentContact Then
                Return Nothing
            End If
        End If


        Return CType(treeSetup.SelectedNode.Tag, ConfigInstrumentContact)
    End Function
    ''' <summary>
    ''' Raises the UpdateCmd event for each command button to update its state.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateCommandButtons()

        ' New command is always enabled for this view
        Dim args As New EventArgsViewCommand( _
            ViewCommandType.New, True)
        RaiseEvent UpdateCommand(Me, args)

        ' Get the selected connection
        Dim cfgConn As ConfigConn = GetSelectedConnection()

        ' Setup command is always enabled for selected connection
        args = New EventArgsViewCommand( _
            ViewCommandType.Setup, cfgConn IsNot Nothing)
        ' Setup and Delete are enabled whenever a connection resolves, which includes the case
        ' where one of its instruments is selected. SaveAs, Print and PrintPreview are never
        ' enabled for this view.
        RaiseEvent UpdateCommand(Me, args)

        ' Delete command is always enabled for selected connection
        args = New EventArgsViewCommand( _
            ViewCommandType.Delete, cfgConn IsNot Nothing)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand( _
            ViewCommandType.SaveAs, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand( _
            ViewCommandType.Print, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand( _
            ViewCommandType.PrintPreview, False)
        RaiseEvent UpdateCommand(Me, args)

    End Sub

    ''' <summary>
    ''' Creates a serial connection and selects its node.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnConnAddSerial()

        ' create the connection
        Dim cfgConn As ConfigConnSerial = RealTimeWindowServices. _
            CreateSerialConnection()
        ' Nothing means no connection was created, and the selection is left alone.
        If cfgConn Is Nothing Then Return

        ' find the corresponding tree node
        Dim nodeConn As TreeNode = TreeViewItemTag.FindNode(cfgConn, treeSetup)
        ' The node is added by RealTimeServices_AddedConnection, not here. Selection happens only
        ' if that node already exists.
        If nodeConn IsNot Nothing Then
            ' select the new connection node
            treeSetup.SelectedNode = nodeConn
        End If
    End Sub
    ''' <summary>
    ''' Creates an ethernet connection and selects its node.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnConnAddEthernet()

        ' create the connection
        Dim cfgConn As ConfigConnEthernet = RealTimeWindowServices. _
            CreateEthernetConnection()
        If cfgConn Is Nothing Then Return

        ' find the corresponding tree node
        Dim nodeConn As TreeNode = TreeViewItemTag.FindNode(cfgConn, treeSetup)
        If nodeConn IsNot Nothing Then
            ' select the new connection node
            treeSetup.SelectedNode = nodeConn
        End If

        ' In production mode, a new Websocket connection also gets a default ApexZ contact, and
        ' the contact's node ends up selected instead of the connection's. The And operator
        ' evaluates both sides.
        If RealTimeServices.ProductionMode And _
           cfgConn.ConnectionType = ConnectionType.Websocket Then
            ' find the corresponding tree node
            nodeConn = TreeViewItemTag.FindNode(RealTimeWindowServices.CreateDefaultApexZContact(cfgConn), treeSetup)
            If nodeConn IsNot Nothing Then
                ' select the new connection node
                treeSetup.SelectedNode = nodeConn
            End If
        End If
    End Sub

    ''' <summary>
    ''' Discovers Apex instruments and creates their connections and contacts.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnDiscoverApexs()

        ' We discover the Apexs
        Dim discoveredApexs = ApexDiscoveryInfo.DiscoverApex(AppInfo.MainForm, True)

        ' Create connection and instrument contact based on discovery
        If discoveredApexs Is Nothing Then Return
        ' Each discovered unit gets a connection and a contact. If either creation returns
        ' Nothing, the whole method exits. The remaining units are then not processed, while those
        ' already created stay. The last created contact ends up selected.
        For Each apexInfo As ApexDiscoveryInfo In discoveredApexs

            ' Create the connection
            Dim cfgConn As ConfigConn = RealTimeWindowServices. _
                CreateDiscoveredEthernetConnection(apexInfo)
            If cfgConn Is Nothing Then Return

            ' Create InstrumentContact
            Dim cfgContact As ConfigInstrumentContact = RealTimeWindowServices.CreateDiscoveredInstrumentContact(cfgConn, apexInfo)
            If cfgContact Is Nothing Then Return

            ' find the corresponding tree node
            Dim nodeConn As TreeNode = TreeViewItemTag.FindNode(cfgContact, treeSetup)
            If nodeConn IsNot Nothing Then
                ' select the new connection node
                treeSetup.SelectedNode = nodeConn
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the setup of the selected connection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnConnSetup()

        ' get the selected connection
        Dim cfgConn As ConfigConn = GetSelectedConnection()
        If cfgConn Is Nothing Then Return

        ' check the connection type and setup the connection
        If cfgConn.ConnectionType = ConnectionType.ModbusEthernet Or _
            cfgConn.ConnectionType = ConnectionType.DconEthernet Or _
            cfgConn.ConnectionType = ConnectionType.Websocket Then
            ' ModbusEthernet, DconEthernet and Websocket open the Ethernet setup. Every
            ' other connection type opens the serial setup.
            RealTimeWindowServices.SetupEthernetConnection(cfgConn.ConnectionID)
        Else
            RealTimeWindowServices.SetupSerialConnection(cfgConn.ConnectionID)
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected connection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnConnDelete()

        ' get the selected connection
        Dim cfgConn As ConfigConn = GetSelectedConnection()
        ' The steps run in this order: Admin authority, confirmation, then password. A user
        ' without authority is never asked to confirm, and only a Yes result from the confirmation
        ' continues.
        If cfgConn Is Nothing Then Return

        ' check user authority
        If SecurityWindowServices.ValidateCurrentUserAuthority( _
            UserAuthorities.Admin) = False Then Return

        ' ask the user if it's ok to delete
        Dim sMsg = Strings.MessageRTConnectionOkToDelete
        If MessageBox.Show(sMsg, MessageBoxType.OKCancel) <> Windows.Forms.DialogResult.Yes Then Return

        ' check user password
        If SecurityWindowServices.AuthenticateCurrentUser() = False Then Return

        ' get the connection list
        Dim cfgConnList As ConfigConnCollection = ConnectionServices. _
            GetConnectionsByType(cfgConn.ConnectionType)
        If cfgConnList Is Nothing Then Return

        ' The connection is removed from the collection for its own type. Update and the log entry
        ' run only if Remove reports success.
        If cfgConnList.Remove(cfgConn.ConnectionID) Then

            RealTimeServices.Update()

            sMsg = String.Format(Strings.LogRTConnectionDeleted, cfgConn.Name)
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)

        End If

    End Sub
    ''' <summary>
    ''' Enables or disables the selected connection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnConnEnable(ByVal bEnable As Boolean)

        ' get the selected connection
        Dim cfgConn As ConfigConn = GetSelectedConnection()
        ' A request matching the current state returns before any authority or password prompt.
        ' This needs PowerUser, while deleting needs Admin.
        If cfgConn Is Nothing Then Return

        ' check that we're changing the connection enable state
        If bEnable = cfgConn.Enabled Then Return

        ' check user authority
        If SecurityWindowServices.ValidateCurrentUserAuthority( _
            UserAuthorities.PowerUser) = False Then Return

        ' check user password
        If SecurityWindowServices.AuthenticateCurrentUser() = False Then Return

        ' get a copy for the log message
        Dim cfgConnClone As ConfigConn = CType(cfgConn.Clone(), ConfigConn)

        ' update and log changes
        cfgConn.Enabled = bEnable
        ' The clone made above holds the state from before this change, so LogChanges can compare
        ' the old values with the new ones.
        RealTimeServices.Update()
        RealTimeServices.LogChanges(m_frmTaskPanel.SelectedConnection, cfgConnClone)

    End Sub
    ''' <summary>
    ''' Adds an instrument contact to the selected connection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnInstrumentAdd()

        ' create the instrument
        Dim cfgContact As ConfigInstrumentContact = RealTimeWindowServices.
            CreateInstrumentContact(GetSelectedConnection())
        ' The node is added by RealTimeServices_AddedInstrumentContact. Nothing is selected if it
        ' is not found.
        If cfgContact Is Nothing Then Return

        ' find the corresponding tree node
        Dim nodeConn As TreeNode = TreeViewItemTag.FindNode(cfgContact, treeSetup)
        If nodeConn IsNot Nothing Then

            ' select the new instrument contact node
            treeSetup.SelectedNode = nodeConn
        End If
    End Sub
    ''' <summary>
    ''' Opens the setup of the selected instrument contact.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnInstrumentSetup()

        ' get the selected instrument contact
        Dim cfgContact As ConfigInstrumentContact = GetSelectedInstrumentContact()
        If cfgContact Is Nothing Then Return

        ' setup the instrument contact - this will allow changes to enable/sampling/driver/address
        RealTimeWindowServices.SetupInstrumentContact(cfgContact.ContactID)

    End Sub
    ''' <summary>
    ''' Deletes the selected instrument contact.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnInstrumentDelete()

        ' get the selected instrument contact
        Dim cfgContact As ConfigInstrumentContact = GetSelectedInstrumentContact()
        If cfgContact Is Nothing Then Return

        ' get the connection info
        Dim cfgConn As ConfigConn = ConnectionServices.GetConnection(
            cfgContact.ConnectionType, cfgContact.ConnectionID)
        ' A contact whose connection cannot be found is not deleted. The connection name is needed
        ' for the log message.
        If cfgConn Is Nothing Then Return

        ' check user authority
        If SecurityWindowServices.ValidateCurrentUserAuthority( _
            UserAuthorities.Admin) = False Then Return

        ' ask the user if it's ok to delete
        Dim sMsg As String = Strings.MessageRTInstrumentContactOkToDelete
        If MessageBox.Show(sMsg, MessageBoxType.OKCancel) <> Windows.Forms.DialogResult.Yes Then Return

        ' check user password
        If SecurityWindowServices.AuthenticateCurrentUser() = False Then Return

        ' get the instrument list
        Dim bRemove As Boolean = InstrumentContactServices. _
                InstrumentContacts.Remove(cfgContact.ContactID)
        ' Removal is by ContactID from the shared contact collection. Update and logging run only
        ' when Remove succeeds.
        If bRemove Then
            RealTimeServices.Update()
            sMsg = String.Format(Strings.LogRTInstrumentContactDeleted, _
                cfgContact.InstrumentAddress.ToString(), cfgConn.Name)
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sMsg, False)
        End If

    End Sub
    ''' <summary>
    ''' Enables or disables the selected instrument contact.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnInstrumentEnable(ByVal bEnable As Boolean)

        ' get the selected instrument contact
        Dim cfgContact As ConfigInstrumentContact = GetSelectedInstrumentContact()
        ' Same order as OnConnEnable: no-change check, PowerUser authority, password, clone,
        ' change, update, log.
        If cfgContact Is Nothing Then Return

        ' check that we're changing the connection enable state
        If bEnable = cfgContact.Enabled Then Return

        ' check user authority
        If SecurityWindowServices.ValidateCurrentUserAuthority( _
            UserAuthorities.PowerUser) = False Then Return

        ' check user password
        If SecurityWindowServices.AuthenticateCurrentUser() = False Then Return

        ' get a copy for the log message
        Dim cfgContactClone As ConfigInstrumentContact = CType(cfgContact.Clone(), ConfigInstrumentContact)

        ' update and log changes
        cfgContact.Enabled = bEnable
        RealTimeServices.Update()
        RealTimeServices.LogChanges(cfgContact, cfgContactClone)
    End Sub
    ''' <summary>
    ''' Starts or stops sampling on the selected instrument contact.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnInstrumentSampling(ByVal bEnable As Boolean)

        ' get the selected instrument contact
        Dim cfgContact As ConfigInstrumentContact = GetSelectedInstrumentContact()
        If cfgContact Is Nothing Then Return

        ' check that we're changing the connection enable state
        If bEnable = cfgContact.Sampling Then Return

        ' check user authority
        If SecurityWindowServices.ValidateCurrentUserAuthority( _
            UserAuthorities.PowerUser) = False Then Return

        ' check user password
        If SecurityWindowServices.AuthenticateCurrentUser() = False Then Return

        ' get a copy for the log message
        Dim cfgContactClone As ConfigInstrumentContact = CType(cfgContact.Clone(), ConfigInstrumentContact)

        ' update and log changes
        cfgContact.Sampling = bEnable
        ' Stopping sampling also clears Pause, so a later start does not begin paused. The clone
        ' still holds the old Pause value for the log.
        If bEnable = False Then
            cfgContact.Pause = False
        End If

        ' Coarse Hack to Update only Neptune when updating Sampling/Pause
        InstrumentContactServices.UpdateRACDrivers(True, cfgContact)

        ' log changes
        RealTimeServices.LogChanges(cfgContact, cfgContactClone)

    End Sub
    ''' <summary>
    ''' Handles when user clicks on the pause/resume button.
    ''' </summary>
    ''' <param name="bPause">True for pause button, and false for resume</param>
    ''' <remarks></remarks>
    Private Sub OnInstrumentPause(ByVal bPause As Boolean)

        ' get the selected instrument contact
        Dim cfgContact As ConfigInstrumentContact = GetSelectedInstrumentContact()
        ' Only Pause changes here; Sampling is left as it is. The first argument to
        ' UpdateRACDrivers is True for sampling changes and False for pause changes.
        If cfgContact Is Nothing Then Return

        ' check that we're changing the connection enable state
        If bPause = cfgContact.Pause Then Return

        ' check user authority
        If SecurityWindowServices.ValidateCurrentUserAuthority( _
            UserAuthorities.PowerUser) = False Then Return

        ' check user password
        If SecurityWindowServices.AuthenticateCurrentUser() = False Then Return

        ' get a copy for the log message
        Dim cfgContactClone As ConfigInstrumentContact = CType(cfgContact.Clone(), ConfigInstrumentContact)

        ' update and log changes
        cfgContact.Pause = bPause

        ' Coarse Hack to Update only Neptune when updating Sampling/Pause
        InstrumentContactServices.UpdateRACDrivers(False, cfgContact)

        ' log changes
        RealTimeServices.LogChanges(cfgContact, cfgContactClone)

    End Sub

    ''' <summary>
    ''' The support and enabled checks run first and show a warning; only then is a no-change
    ''' request dropped. So a request to stop validation on a disabled contact still shows the
    ''' start-instrument warning. Changes are applied through UpdateInstrumentContacts.
    ''' </summary>
    Private Sub OnInstrumentValidate(ByVal bValidate As Boolean)
        Dim cfgContact = GetSelectedInstrumentContact()
        If cfgContact Is Nothing Then Return

        ' Make sure the driver supports Validation Mode 
        If Not cfgContact.SupportsValidationMode Then
            MessageBox.Show(Strings.MessageMapWarningNotSupportValidationMode, MessageBoxType.Warning)
            Return
        End If

        If Not cfgContact.Enabled Then
            MessageBox.Show(Strings.MessageMapWarningStartInstrumentToRunValidationMode, MessageBoxType.Warning)
            Return
        End If

        ' check that we're changing the connection enable state
        If bValidate = cfgContact.Validating Then Return

        ' check user authority
        If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.PowerUser) Then Return

        ' check user password
        If Not SecurityWindowServices.AuthenticateCurrentUser() Then Return

        ' get a copy for the log message
        Dim cfgContactClone = CType(cfgContact.Clone(), ConfigInstrumentContact)

        ' update and log changes
        cfgContact.Validating = bValidate
        InstrumentContactServices.UpdateInstrumentContacts(cfgContact)
        RealTimeServices.LogChanges(cfgContact, cfgContactClone)
    End Sub

    ''' <summary>
    ''' invoked when the real time services signals that a driver status changes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RealTimeServices_UpdatedDriverStatus(ByVal sender As Object, ByVal e As EventArgsInstrumentContactStatus)

        ' Check the args
        If e Is Nothing OrElse e.Status Is Nothing Then Return

        ' The contact is looked up again by ContactID so the node reflects the current
        ' configuration. A status for an unknown contact is ignored.
        Dim cfgContact As ConfigInstrumentContact = _
            InstrumentContactServices.InstrumentContacts(e.Status.ContactID)
        If cfgContact Is Nothing Then Exit Sub

        Dim nodeContact As TreeNode = TreeViewItemTag.FindNode(cfgContact, treeSetup)
        If nodeContact IsNot Nothing Then
            treeSetup.BeginUpdate()
            nodeContact.Text = GetInstrumentNodeName(cfgContact)
            nodeContact.ImageIndex = GetInstrumentImageIndex(cfgContact)
            ' SelectedImageIndex follows ImageIndex so the icon does not change when the node is
            ' selected.
            nodeContact.SelectedImageIndex = nodeContact.ImageIndex
            treeSetup.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' This handler only builds the item and queues it under the lock; LogViewUpdateHandler fills
    ''' lstLog. The timestamp is taken when the event arrives, not when the line is shown. Missing
    ''' or empty messages are dropped, and errors are shown in red.
    ''' </summary>
    Private Sub RealTimeServices_LoggingDriverEvent(ByVal sender As Object, ByVal e As EventArgsRtLog)
        Dim ts As DateTime = DateTime.Now

        If e IsNot Nothing AndAlso e.Message IsNot Nothing AndAlso e.Message.Length > 0 Then
            ' The timestamp is the short date in the current culture followed by a 24-hour time,
            ' such as " 14:05:09".
            Dim lvItem As New ListViewItem(ts.ToString("d") + ts.ToString(" HH:mm:ss"))
            lvItem.SubItems.Add(e.Message)
            If e.IsError Then
                lvItem.ForeColor = System.Drawing.Color.Red
            End If

            SyncLock (m_logEvents)
                m_logEvents.Add(lvItem)
            End SyncLock
        End If
    End Sub

    Private Sub LogViewUpdateHandler(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        Dim updateItems As List(Of ListViewItem)
        Dim scrollData As SCROLLINFO

        ' The timer is stopped while a batch is processed, so a slow Invoke cannot overlap the
        ' next Elapsed call. Every path must start it again.
        m_logViewUpdateWorker.Stop()
        Try
            SyncLock (m_logEvents)
                If m_logEvents.Count < 1 Then
                    ' This Return leaves through the Try without reaching the Start at the end, so
                    ' the timer is restarted here.
                    m_logViewUpdateWorker.Start()
                    Return
                End If

                ' At most 15 items move per tick. With the 60 ms interval, a backlog of 100 items
                ' takes 7 ticks to drain.
                Dim logUpdateSize As Integer = If(m_logEvents.Count >= 15, 15, m_logEvents.Count)

                updateItems = m_logEvents.GetRange(0, logUpdateSize)
                m_logEvents.RemoveRange(0, logUpdateSize)
            End SyncLock

            ' Invoke blocks this timer thread until the UI thread has run the update. If Invoke
            ' throws, the outer Catch writes the message and the timer still restarts.
            Me.Invoke(New MethodInvoker(Sub()

                                            Try
                                                lstLog.BeginUpdate()

                                                lstLog.Items.AddRange(updateItems.ToArray())
                                                ' The oldest rows are dropped until fewer than
                                                ' MaxLogSize remain, so at most 999 rows are kept.
                                                While lstLog.Items.Count >= MaxLogSize
                                                    lstLog.Items.RemoveAt(0)
                                                End While

                                                ' Scroll if the last item is visible, otherwise leave the scroll position alone
                                                scrollData.cbSize = Marshal.SizeOf(scrollData)
                                                scrollData.fMask = SIF_PAGE Or SIF_RANGE Or SIF_POS
                                                scrollData.nMax = 1
                                                scrollData.nPos = 0
                                                scrollData.nPage = 0

                                                ' Without USER32 (not Windows) the defaults above keep the last row in view.
                                                If Environment.OSVersion.Platform = PlatformID.Win32NT Then GetScrollInfo(lstLog.Handle.ToInt32(), SB_VERT, scrollData)

                                                ' Auto-scrolls only when the view was already at the
                                                ' bottom. For example, nMax 120, nPage 20 and nPos
                                                ' 99 give 99 + 20 + 1 = 120, so the new last item is
                                                ' scrolled into view. At nPos 50 the user's position
                                                ' is left alone.
                                                If scrollData.nMax <= scrollData.nPos + scrollData.nPage + 1 Then
                                                    updateItems.Last.EnsureVisible()
                                                End If
                                                lstLog.EndUpdate()

                                                ' When all rows fit without vertical scrolling, a
                                                ' width of -2 lets the message column fill the
                                                ' remaining width.
                                                If scrollData.nMax <= scrollData.nPage + 1 Then
                                                    clmMessage.Width = -2
                                                End If
                                            Catch ex As Exception
                                                Console.WriteLine(ex.Message)
                                            End Try
                                        End Sub
                                        ))


        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try
        m_logViewUpdateWorker.Start()
    End Sub
    ''' <summary>
    ''' invoked when the configuration services signals that a connection is added.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RealTimeServices_AddedConnection(ByVal sender As Object, _
        ByVal e As EventArgsConfigConn)

        ' return if there's no connection
        If e Is Nothing OrElse e.Config Is Nothing Then Return

        ' find the corresponding tree node
        Dim nodeConn As TreeNode = TreeViewItemTag.FindNode(e.Config, treeSetup)

        ' update the node information if the connection already exists
        If nodeConn Is Nothing Then
            ' connection does not exist yet - add a new one
            ' start with the computer node
            Dim nodeComp As TreeNode = treeSetup.Nodes.Item(0)
            ' A connection already in the tree is left alone, so a repeated event adds no
            ' duplicate node. A new connection node starts with no instrument children; those come
            ' from the instrument-contact events.
            If nodeComp IsNot Nothing Then

                ' create the new connection node and add it to the computer child nodes
                Dim idx As Integer = GetConnectionImageIndex(e.Config)
                nodeConn = New TreeNode(e.Config.Name, idx, idx)
                If nodeConn IsNot Nothing Then
                    treeSetup.BeginUpdate()
                    nodeConn.Tag = e.Config
                    nodeComp.Nodes.Add(nodeConn)
                    SortTree()
                    treeSetup.EndUpdate()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' invoked when the configuration services signals that a connection is modified.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RealTimeServices_ModifiedConnection(ByVal sender As Object, _
        ByVal e As EventArgsConfigConn)

        ' return if there's no connection
        If e Is Nothing OrElse e.Config Is Nothing Then Return

        ' find the corresponding tree node
        Dim nodeConn As TreeNode = TreeViewItemTag.FindNode(e.Config, treeSetup)

        ' update the node information if the connection already exists
        If nodeConn IsNot Nothing Then
            ' found the node - get the connection object and make sure it's
            ' showing the latest connection info
            treeSetup.BeginUpdate()
            ' The icon is always refreshed so enabled-state changes show at once. The tree is
            ' re-sorted only when the name changed.
            nodeConn.ImageIndex = GetConnectionImageIndex(e.Config)
            nodeConn.SelectedImageIndex = nodeConn.ImageIndex
            Dim sName As String = e.Config.Name
            If Not nodeConn.Text.Equals(sName) Then
                nodeConn.Text = sName
                SortTree()
            End If
            treeSetup.EndUpdate()
        End If
    End Sub
    ''' <summary>
    ''' invoked when the configuration services signals that a connection is removed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RealTimeServices_RemovedConnection(ByVal sender As Object, _
        ByVal e As EventArgsConfigConn)

        ' return if there's no connection
        If e Is Nothing OrElse e.Config Is Nothing Then Return

        ' remove all of the nodes
        TreeViewItemTag.RemoveNodes(e.Config, treeSetup)

        ' If the selected node was removed, select the computer node
        treeSetup.SelectedNode = treeSetup.Nodes(0)

    End Sub
    ''' <summary>
    ''' invoked when the configuration services signals that an instrument contact is added.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RealTimeServices_AddedInstrumentContact(ByVal sender As Object,
        ByVal e As EventArgsConfigInstrumentContact)

        ' return if there's no connection
        If e Is Nothing OrElse e.Config Is Nothing Then Return

        ' find the corresponding tree node
        Dim nodeContact As TreeNode = TreeViewItemTag.FindNode(e.Config, treeSetup)

        ' update the node information if the connection already exists
        If nodeContact Is Nothing Then
            ' instrument does not exist yet - find the connection
            Dim cfgConn As ConfigConn = ConnectionServices.GetConnection(
                e.Config.ConnectionType, e.Config.ConnectionID)
            ' An instrument is added only under an existing connection node. If the connection or
            ' its node is missing, the event is ignored.
            If cfgConn IsNot Nothing Then

                ' find the node for the connection object
                Dim nodeConn As TreeNode = TreeViewItemTag.FindNode(cfgConn, treeSetup)
                If nodeConn IsNot Nothing Then

                    ' create the new instrument node and add it to the connection child nodes
                    Dim name As String = GetInstrumentNodeName(e.Config)
                    Dim idx As Integer = GetInstrumentImageIndex(e.Config)
                    nodeContact = New TreeNode(name, idx, idx)
                    If nodeContact IsNot Nothing Then
                        treeSetup.BeginUpdate()
                        nodeContact.Tag = e.Config
                        nodeConn.Nodes.Add(nodeContact)
                        SortTree()
                        treeSetup.EndUpdate()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' invoked when the configuration services signals that an instrument contact is modified.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RealTimeServices_ModifiedInstrumentContact(ByVal sender As Object,
        ByVal e As EventArgsConfigInstrumentContact)

        ' return if there's no connection
        If e Is Nothing OrElse e.Config Is Nothing Then Return

        ' find the corresponding tree node
        Dim nodeContact As TreeNode = TreeViewItemTag.FindNode(e.Config, treeSetup)

        ' update the node information if the connection already exists
        If nodeContact IsNot Nothing Then
            ' found the node - get the connection object and make sure it's
            ' showing the latest connection info
            treeSetup.BeginUpdate()
            ' As for connections, the icon is always refreshed and the tree is re-sorted only when
            ' the node text changes.
            nodeContact.ImageIndex = GetInstrumentImageIndex(e.Config)
            nodeContact.SelectedImageIndex = nodeContact.ImageIndex
            Dim sName As String = GetInstrumentNodeName(e.Config)
            If Not nodeContact.Text.Equals(sName) Then
                nodeContact.Text = sName
                SortTree()
            End If
            treeSetup.EndUpdate()

        End If
    End Sub
    ''' <summary>
    ''' invoked when the configuration services signals that an instrument is removed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RealTimeServices_RemovedInstrumentContact(ByVal sender As Object,
        ByVal e As EventArgsConfigInstrumentContact)

        ' return if there's no connection
        If e Is Nothing OrElse e.Config Is Nothing Then Return

        ' remove all of the nodes
        TreeViewItemTag.RemoveNodes(e.Config, treeSetup)

        ' If the selected node was removed, select the computer node
        treeSetup.SelectedNode = treeSetup.Nodes(0)
    End Sub
    Private Sub m_menuItemViewApexStatus_Click(sender As Object, e As EventArgs) Handles m_menuItemViewApexStatus.Click
        Dim selCfgContact = GetSelectedInstrumentContact()
        ' The contact's driver is looked up among the Websocket I/O connections and cast to
        ' DriverRt. The menu item is shown only for enabled contacts with an RtLorledorApexZ driver. The
        ' dialog is modal.
        Dim myDriver = ConnectionServices.GetIoConnectionsByType(ConnectionType.Websocket)(selCfgContact.ConnectionID).Drivers.GetByDriverID(selCfgContact.DriverID)
        Dim myApexDriver = CType(myDriver, DriverRt)
        Using myForm = New FormApexRealtimeStatus(myApexDriver)
        myForm.ShowDialog()
        End Using
    End Sub

#End Region


End Class
End Namespace
