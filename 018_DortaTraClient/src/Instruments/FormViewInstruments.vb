' Shows every configured instrument as a row in a list view and keeps those rows in step with
' InstrumentServices. On load, the form fills the list, sets column sort rules and a view-mode
' combo box, and then subscribes to the service's add, modify and remove events; it drops those
' subscriptions when disposed. Each row's Tag holds its ConfigInstrument, and selection, setup and
' the service handlers all find instruments through it. Selection changes refresh the task panel
' and raise UpdateCommand to enable or disable Setup. Setup requests from the controller, from
' item activation and from the task panel all run through one handler.
Imports Bribelio.WinForms
Imports DortaTra.Client.Security
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.WinForms
Imports Security

Namespace Instruments
''' <summary>
''' Implements IFormView, so callers can reach the controller, the form itself and the task panel,
''' and can listen to UpdateCommand.
''' </summary>
Public Class FormViewInstruments
    Implements IFormView

#Region "Instance Variables"
#Region "Constructors and Destructors"
    ''' <summary>
    ''' Initializes a new instance of the Form class.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Events"
    ''' <summary>
    ''' Raised with a command type and an enabled flag. It fires once per command whenever the view
    ''' is shown or the selection changes.
    ''' </summary>
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

#End Region

#Region "Other"
    ''' <summary>
    ''' Built with this form. Its ShowedView, QueryCanShowView and CommandSetup events are handled
    ''' below through WithEvents.
    ''' </summary>
    Private WithEvents m_ctlView As New ViewController(Me)

    ' The view window's associated task panel
    Private WithEvents m_frmTaskPanel As New FormPanelInstruments

#End Region
#End Region

#Region "Properties"
#Region "Instance"
#End Region
#End Region

#Region "Constructors and Destructors"
#End Region

#Region "Methods"
#Region "Instance"
#Region "Form Events"
    Private Sub FormViewInstruments_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        With lstInstruments

            ' Configure the list view
            .BeginUpdate()
            .Items.Clear()
            ' Both view modes share the 48x48 list, so the ImageIndex set in AddInstrument is
            ' valid in Details and LargeIcon alike.
            .LargeImageList = DortaTra.WinForms.ImageLists.Instruments.ImageList_48x48
            .SmallImageList = DortaTra.WinForms.ImageLists.Instruments.ImageList_48x48

            ' Populate the list view
            For Each cfgInstrument As DortaTra.DataStructures.Instrumentation.Devices.ConfigInstrument In InstrumentServices.Items
                ' BeginUpdate and EndUpdate around the loop stop the list from redrawing once per
                ' added row.
                AddInstrument(cfgInstrument)
            Next

            .EndUpdate()

            ' Initialize the selection
            If (.Items.Count > 0) Then
                ' Selecting the first row raises SelectedIndexChanged, which loads that instrument
                ' into the task panel and enables Setup.
                .Items(0).Focused = True
                .Items(0).Selected = True

            Else
                ' An empty list raises no selection event, so the handler is called directly to
                ' clear the task panel and disable Setup.
                lstInstruments_SelectedIndexChanged(Me, EventArgs.Empty)
            End If
        End With

        ' Create the list view item sorter
        Dim sorter As New ListViewItemSorter(m_listViewExtender)
        Dim rule As ListViewSortColumnRules

        ' The sort rule for column 1 (model) falls back to column 0 (name). For example, two rows
        ' with the same model are then ordered by name.
        rule = New ListViewSortColumnRules(1)
        rule.SubSortColumnIndexes.Add(0)
        sorter.SortColumnRules.Add(rule)

        rule = New ListViewSortColumnRules(2)
        rule.SubSortColumnIndexes.Add(0)
        sorter.SortColumnRules.Add(rule)


        rule = New ListViewSortColumnRules(3)
        rule.SubSortColumnIndexes.Add(0)
        ' Column 3 shows text such as "12.50" plus a unit, which would sort as a string. The
        ' comparer works on the subitem Tag, which holds the raw FlowRate instead.
        rule.Comparer = New ListViewSubItemTagComparer()
        sorter.SortColumnRules.Add(rule)

        ' Column 4's Tag holds the LastDownload DateTime, so rows sort by time rather than by the
        ' formatted date text.
        rule = New ListViewSortColumnRules(4)
        rule.SubSortColumnIndexes.Add(0)
        rule.Comparer = New ListViewSubItemTagComparer()
        sorter.SortColumnRules.Add(rule)

        lstInstruments.ListViewItemSorter = sorter

        ' Setup the view menu items
        With cmbView

            Dim strText As String

            .BeginUpdate()
            .Items.Clear()

            strText = Strings.ListViewModeDetails
            ' Each ComboBoxItem pairs display text with a View value as its Data.
            ' cmbView_SelectedIndexChanged casts that Data back to a View.
            .Items.Add(New ComboBoxItem(strText, View.Details))

            strText = Strings.ListViewModeIcons
            .Items.Add(New ComboBoxItem(strText, View.LargeIcon))

            ' Picks the entry that matches the list's current mode. This also raises cmbView's
            ' SelectedIndexChanged, which sets the same mode again.
            .SelectedIndex = ComboBoxItem.FindItem(lstInstruments.View, cmbView)

            .EndUpdate()
        End With

        ' Subscribing after the list is filled is safe. The added handler skips any instrument
        ' already tagged on a row, so no duplicate row appears.
        AddHandler InstrumentServices.AddedInstrument, AddressOf InstrumentServices_AddedInstrument
        AddHandler InstrumentServices.ModifiedInstrument, AddressOf InstrumentServices_ModifiedInstrument
        AddHandler InstrumentServices.RemovedInstrument, AddressOf InstrumentServices_RemovedInstrument

    End Sub

    ''' <summary>
    ''' InstrumentServices outlives this form, so the handlers must be removed here. Otherwise the
    ''' service would keep calling them on a disposed list view.
    ''' </summary>
    Private Sub FormViewInstruments_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        RemoveHandler InstrumentServices.AddedInstrument, AddressOf InstrumentServices_AddedInstrument
        RemoveHandler InstrumentServices.ModifiedInstrument, AddressOf InstrumentServices_ModifiedInstrument
        RemoveHandler InstrumentServices.RemovedInstrument, AddressOf InstrumentServices_RemovedInstrument
    End Sub
#End Region

#Region "cmbView Events"
    Private Sub cmbView_SelectedIndexChanged(ByVal sender As Object, e As EventArgs) Handles cmbView.SelectedIndexChanged
        ' SelectedItem is Nothing when no entry is chosen, and the view mode is then left as it
        ' is.
        If cmbView.SelectedItem IsNot Nothing Then
            With CType(cmbView.SelectedItem, ComboBoxItem)
                lstInstruments.View = DirectCast(.Data, View)
            End With
        End If
    End Sub

#End Region

#Region "lstInstruments Events"
    Private Sub lstInstruments_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
 Handles lstInstruments.SelectedIndexChanged
        Dim cfgInstrument As ConfigInstrument = Nothing

        ' A selected item is guaranteed with the list view's special selection handling 
        With lstInstruments
            ' Only the first selected row counts. With no selection, cfgInstrument stays Nothing,
            ' so the panel is cleared and Setup is raised as disabled.
            If (.SelectedItems.Count > 0) Then
                Dim item As ListViewItem = .SelectedItems(0)
                If item IsNot Nothing Then
                    cfgInstrument = DirectCast(item.Tag, ConfigInstrument)
                End If
            End If
        End With

        ' Update the task panel
        If m_frmTaskPanel IsNot Nothing Then
            m_frmTaskPanel.UpdateDetails(cfgInstrument)
        End If

        ' Update the commands
        Dim args As New EventArgsViewCommand(ViewCommandType.Setup, (cfgInstrument IsNot Nothing))
        RaiseEvent UpdateCommand(Me, args)
    End Sub

    ''' <summary>
    ''' Activating a row (for example, by double-click or Enter) opens the same setup as the Setup
    ''' command.
    ''' </summary>
    Private Sub lstInstruments_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles lstInstruments.ItemActivate

        ' Launch instrument setup
        m_ctlView_CommandSetup(sender, e)
    End Sub

#End Region

#Region "m_ctlView Events"
    Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView
        ' Update the commands
        Dim args As EventArgsViewCommand

        ' New, Delete, SaveAs, Print and PrintPreview are always disabled for this view, and Setup
        ' is enabled here.
        args = New EventArgsViewCommand(ViewCommandType.New, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Setup, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Delete, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.SaveAs, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Print, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
        RaiseEvent UpdateCommand(Me, args)

        ' Runs last, so it overrides the unconditional Setup enable above. Setup ends up disabled
        ' when no row is selected.
        lstInstruments_SelectedIndexChanged(Nothing, EventArgs.Empty)
    End Sub

    Private Sub m_ctlView_QueryCanShowView(ByVal sender As Object, ByVal e As EventArgsViewLinkCanShow) _
 Handles m_ctlView.QueryCanShowView

        ' Users without Admin authority make the controller's query report that this view cannot
        ' be shown.
        If (Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin)) Then
            If e IsNot Nothing Then e.CanShow = False
        End If
    End Sub

    ''' <summary>
    ''' The single setup path. It passes the selected instrument's InstrumentID, not the object, and
    ''' does nothing when there is no selection or the Tag is empty.
    ''' </summary>
    Private Sub m_ctlView_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) _
        Handles m_ctlView.CommandSetup
        With lstInstruments
            If (.SelectedItems.Count > 0) Then
                Dim item As ListViewItem = .SelectedItems(0)
                If item IsNot Nothing Then
                    Dim cfgInstrument As ConfigInstrument = DirectCast(item.Tag, ConfigInstrument)
                    If (cfgInstrument IsNot Nothing) Then InstrumentWindowServices.SetupInstrument(cfgInstrument.InstrumentID)
                End If
            End If
        End With
    End Sub
#End Region

#Region "m_frmTaskPanel Events"
    Private Sub m_frmTaskPanel_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) _
        Handles m_frmTaskPanel.CommandSetup
        ' The task panel's Setup button reuses the controller's handler, so both act on the list's
        ' current selection.
        m_ctlView_CommandSetup(sender, e)
    End Sub
#End Region

#Region "InstrumentServices Events"
    Private Sub InstrumentServices_AddedInstrument(ByVal sender As Object, e As EventArgsInstrument)
        If e IsNot Nothing Then
            ' IndexOf looks the instrument up by row Tag. A negative result means it is not yet
            ' shown, so exactly one row is added.
            If (e.Instrument IsNot Nothing) AndAlso (ListViewItemTag.IndexOf(e.Instrument, lstInstruments) < 0) Then
                AddInstrument(e.Instrument)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates in place the row whose Tag matches. Columns 0, 3, 4, 5 and 6 are rewritten, while
    ''' model, serial number and image stay as first added.
    ''' </summary>
    Private Sub InstrumentServices_ModifiedInstrument(ByVal sender As Object, e As EventArgsInstrument)
        If e IsNot Nothing Then
            Dim cfgInstrument As ConfigInstrument
            cfgInstrument = e.Instrument

            If cfgInstrument IsNot Nothing Then
                Dim item As ListViewItem = ListViewItemTag.FindItem(cfgInstrument, lstInstruments)

                If item IsNot Nothing Then
                    Dim subItem As ListViewItem.ListViewSubItem

                    subItem = item.SubItems(0)
                    If subItem IsNot Nothing Then
                        subItem.Text = cfgInstrument.Name
                    End If

                    subItem = item.SubItems(3)
                    ' A positive rate of 2.5 gives "2.50 " followed by the unit's short name, with
                    ' 2.5 kept in the Tag for sorting. A zero or negative rate blanks both text
                    ' and Tag.
                    If subItem IsNot Nothing AndAlso cfgInstrument.FlowRate > 0 Then
                        subItem.Text = cfgInstrument.FlowRate.ToString("0.00") + " " + cfgInstrument.FlowRateUnits.NameShort
                        subItem.Tag = cfgInstrument.FlowRate
                    Else
                        subItem.Text = String.Empty
                        subItem.Tag = Nothing
                    End If


                    subItem = item.SubItems(4)
                    If subItem IsNot Nothing Then
                        If cfgInstrument.HasDownloadedData Then
                            ' Combines the culture's short date with a 24-hour time, for example "
                            ' 14:05". The escaped colon is written literally instead of as the
                            ' culture's time separator.
                            subItem.Text = cfgInstrument.LastDownload.ToString("d") + cfgInstrument.LastDownload.ToString(" HH\:mm")
                            subItem.Tag = cfgInstrument.LastDownload
                        Else
                            subItem.Text = Strings.InstrumentLastDownloadNever
                            subItem.Tag = Nothing
                        End If
                    End If

                    ' Update the cal due date.
                    subItem = item.SubItems(5)
                    If subItem IsNot Nothing Then
                        subItem.Text = cfgInstrument.CalDueDate
                    End If


                    ' Update the firmware version.
                    subItem = item.SubItems(6)
                    If subItem IsNot Nothing Then
                        ' Uses the same arguments as AddInstrument, so a modified row shows the
                        ' same firmware text as a newly added one.
                        subItem.Text = InstrumentServices.GetFirmwareVersion(cfgInstrument.FirmwareVersion,
                                                                             Short.MinValue,
                                                                             Strings.VersionUnknown)
                    End If

                    ' The task panel is refreshed only when the changed instrument is the selected
                    ' row; otherwise the panel keeps showing another instrument.
                    If item.Selected Then
                        If m_frmTaskPanel IsNot Nothing Then
                            ' Update the task panel.
                            m_frmTaskPanel.UpdateDetails(cfgInstrument)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub InstrumentServices_RemovedInstrument(ByVal sender As Object, e As EventArgsInstrument)
        If (e IsNot Nothing) AndAlso (e.Instrument) IsNot Nothing Then
            ' Removes every row tagged with this instrument, not just the first match.
            ListViewItemTag.RemoveAllItems(e.Instrument, lstInstruments)
        End If
    End Sub

#End Region

#End Region

#End Region

#Region "Interfaces Implemented"
#Region "IFormView Implementation"
    Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form() As Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
        Get
            ' Returns the panel created with the form. That same instance receives UpdateDetails
            ' calls from the selection and modify handlers.
            Return m_frmTaskPanel
        End Get
    End Property
#End Region

#End Region ' Interfaces Implemented

#Region "Helpers"
#Region "Shared"
#End Region

#Region "Instance"
    ''' <summary>
    ''' Adds an instrument to the instruments list view.
    ''' </summary>
    ''' <param name="cfgInstrument"></param>
    ''' <remarks></remarks>
    Private Sub AddInstrument(ByVal cfgInstrument As ConfigInstrument)
        ' A Nothing instrument is ignored. Subitems are added in column order, and indexes 1
        ' through 6 must match the sort rules and the modify handler.
        If cfgInstrument IsNot Nothing Then
            Dim item As New ListViewItem()

            ' Create the item.
            If item IsNot Nothing Then

                ' Set up the item parameters.
                item.Text = cfgInstrument.Name
                ' The Tag is the single link from a row back to its instrument. Selection, setup
                ' and every service-event lookup depend on it.
                item.Tag = cfgInstrument
                item.ImageIndex = DortaTra.WinForms.ImageLists.Instruments.GetImageIndexFrom(cfgInstrument.Model)

                ' Create the sub items.
                item.SubItems.Add(cfgInstrument.Model)
                item.SubItems.Add(cfgInstrument.SerialNumber)

                ' Update the flow rate
                Dim subItem As New ListViewItem.ListViewSubItem()

                If cfgInstrument.FlowRate > 0 Then
                    subItem.Text = cfgInstrument.FlowRate.ToString("0.00") + " " +
                                   cfgInstrument.FlowRateUnits.NameShort
                    subItem.Tag = cfgInstrument.FlowRate
                Else
                    subItem.Text = String.Empty
                    subItem.Tag = Nothing
                End If
                ' The subitem is built first, so its Tag can hold the numeric rate that column 3's
                ' comparer sorts on.
                item.SubItems.Add(subItem)

                ' Update the last download time.
                subItem = New ListViewItem.ListViewSubItem()
                If (subItem IsNot Nothing) Then

                    If cfgInstrument.HasDownloadedData Then
                        subItem.Text = cfgInstrument.LastDownload.ToString("d") +
                                       cfgInstrument.LastDownload.ToString(" HH\:mm")
                        ' Keeping the DateTime in the Tag lets column 4 sort chronologically. Rows
                        ' that were never downloaded have a Nothing Tag.
                        subItem.Tag = cfgInstrument.LastDownload

                    Else
                        subItem.Text = Strings.InstrumentLastDownloadNever
                        subItem.Tag = Nothing

                    End If
                End If

                item.SubItems.Add(subItem)

                ' Update the cal due date.
                item.SubItems.Add(cfgInstrument.CalDueDate)

                ' Update the firmware version.
                item.SubItems.Add(InstrumentServices.GetFirmwareVersion(cfgInstrument.FirmwareVersion,
                                                                        Short.MinValue,
                                                                        Strings.VersionUnknown))

                ' Added at the end of the list. Adding a row does not change the current selection
                ' or the task panel.
                lstInstruments.Items.Add(item)

            End If
        End If
    End Sub
#End Region
#End Region ' Helpers
End Class
End Namespace
