' Builds and maintains a Piccolo scene on a PCanvas that draws a configured map: a background
' image plus one icon node per map item, each with a text annotation, an optional rotating
' selection ellipse and an optional pulsing alarm spotlight. Every node created here carries a
' MapNodeTag giving its role and owning map item, and GetMapNodeByTag finds nodes again by role
' and item ID. Service events are hooked in the constructor and unhooked in Dispose, and Update
' rebuilds the whole scene when the canvas, configuration or canvas font changes. Data, alarm and
' status events funnel into UpdateMapItemStatus, which rewrites annotations and colors, while
' layer mouse handlers drive cursors, dragging, selection and double-click notification. A 50 ms
' timer, marshalled to the canvas thread, animates the selection and spotlights.
Imports System.ComponentModel

Imports DortaTra.Database.Alarming
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.Database.Statuses

Imports DortaTra.DataStructures.Alarming
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports DortaTra.DataStructures.Statuses

Imports Bribelio.DortaTra.Service.Maps

Imports UMD.HCIL.Piccolo
Imports UMD.HCIL.Piccolo.Event
Imports UMD.HCIL.Piccolo.Nodes
Imports UMD.HCIL.Piccolo.Util

Namespace Maps

	''' <summary>
	''' Owners must call Dispose, because the handlers attached in the constructor stay registered
	''' with the service events until Dispose removes them.
	''' </summary>
	Public Class MapController

		Implements IDisposable

#Region "Enumerated Types"

		''' <summary>
		''' Role of a scene node. Together with a ConfigMapItem, it is the key GetMapNodeByTag uses
		''' to find a node again, so every node created here is tagged with one of these values.
		''' </summary>
		Public Enum MapNodeTagType
			MapBackground
			MapItem
			MapItemAnnotation
			MapItemSelector
			MapItemAlarm
		End Enum

#End Region

#Region "Private Classes"

		''' <summary>
		''' Stored in PNode.Tag of each node this controller creates. Config is Nothing only for the
		''' background node, which is how the background is told apart from item nodes.
		''' </summary>
		Private Class MapNodeTag

			Public ReadOnly Type As MapNodeTagType
			Public ReadOnly Config As ConfigMapItem
			''' <summary>
			''' Only the animation timer reads or writes this, and only on spotlight tags: 0 means
			''' the spotlight centre is brightening and 1 means it is dimming.
			''' </summary>
			Public Param As Int32

			Public Sub New(ByVal typeNode As MapNodeTagType,
										 ByVal cfg As ConfigMapItem)
				MyBase.New()
				Me.Type = typeNode
				Me.Config = cfg
				Me.Param = 0
			End Sub

		End Class

#End Region

		''' <summary>
		''' Raised by the SelectedItem setter after the selection really changes; the argument
		''' carries the new selection, which may be Nothing.
		''' </summary>
		Public Event SelectedItemChanged As EventHandler(Of EventArgsConfigMapItem)
		''' <summary>
		''' Raised only when the double-clicked node is a map item icon, never for the background.
		''' </summary>
		Public Event ItemDoubleClicked As EventHandler(Of EventArgsConfigMapItem)

#Region "Private Data Members"

		''' <summary>
		''' Declared WithEvents so the Handles clause on m_ctrlMap_Resize follows whichever canvas
		''' MapControl assigns.
		''' </summary>
		Private WithEvents m_ctrlMap As PCanvas
		Private m_cfgMap As ConfigMap
		Private m_bAllowPans As Boolean
		Private m_bAllowZooms As Boolean
		Private m_bAllowItemSelection As Boolean
		Private m_bAllowItemDragDrop As Boolean
		Private m_bAllowItemData As Boolean
		''' <summary>
		''' Compared by reference in the SelectedItem setter, while scene nodes for it are found by
		''' ID through GetMapNodeByTag.
		''' </summary>
		Private m_cfgSelectedItem As ConfigMapItem
		''' <summary>
		''' Declared WithEvents for the Elapsed handler. It runs only while a canvas is assigned,
		''' because MapControl starts and stops it.
		''' </summary>
		Private WithEvents m_timAnimate As Timers.Timer

#End Region

		''' <summary>
		''' Only sets defaults and subscribes to service events; no scene exists until both
		''' MapControl and MapConfig are assigned.
		''' </summary>
		Public Sub New()
			MyBase.New()

			Me.m_ctrlMap = Nothing
			Me.m_cfgMap = Nothing

			' Set the default map controls.
			Me.m_bAllowPans = True
			Me.m_bAllowZooms = True
			Me.m_bAllowItemSelection = True
			Me.m_bAllowItemDragDrop = False
			Me.m_bAllowItemData = True

			' Set the selected map item to be undefined.
			Me.m_cfgSelectedItem = Nothing

			' Setup a timer.
			Me.m_timAnimate = New Timers.Timer(50)
			' A 50 ms interval gives about 20 animation ticks per second. The timer stays stopped
			' here and is started only by the MapControl setter once a canvas exists.
			If (Me.m_timAnimate IsNot Nothing) Then
				Me.m_timAnimate.Stop()
			End If


			' These shared service events reach this instance for its whole life, so every handler
			' must tolerate a missing canvas or configuration; each one checks what it uses before
			' touching it.
			AddHandler DataSetServices.ReceivedCurrentData, AddressOf DataSetServices_ReceivedCurrentData
			AddHandler DataSetServices.ChangedCurrentDataUnits, AddressOf DataSetServices_ChangedCurrentDataUnits
			AddHandler DataSetServices.ChangedCurrentDataStatus, AddressOf DataSetServices_ChangedCurrentDataStatus

			AddHandler AlarmServices.ModifiedAlarmTrigger, AddressOf AlarmServices_ModifiedAlarmTrigger
			AddHandler AlarmServices.UpdatedAlarmStatusDataSet, AddressOf AlarmServices_UpdatedAlarmStatusDataSet

			AddHandler StatusServices.UpdatedAlarmGroupStatus, AddressOf StatusServices_UpdatedAlarmGroupStatus
			AddHandler StatusServices.UpdatedRealTimeInstrumentStatus, AddressOf StatusServices_UpdatedRealTimeInstrumentStatus
			AddHandler StatusServices.UpdatedRealTimeInstrumentID, AddressOf StatusServices_UpdatedRealTimeInstrumentID

			AddHandler InstrumentServices.ModifiedInstrumentName, AddressOf InstrumentServices_ModifiedInstrumentName
		End Sub

		''' <summary>
		''' The order matters: clearing MapControl first stops the timer and unhooks layer handlers,
		''' so the MapConfig setter's Update call then returns at its guard instead of rebuilding a
		''' scene.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose

			' Clean up the controls.
			Me.MapControl = Nothing

			' Clean up other data members.
			Me.MapConfig = Nothing

			' Dispose of the animation timer.
			If (Me.m_timAnimate IsNot Nothing) Then
				Me.m_timAnimate.Stop()
				' Dropping the synchronizing object releases the timer's reference to the canvas
				' before the timer is disposed.
				Me.m_timAnimate.SynchronizingObject = Nothing
				Me.m_timAnimate.Dispose()
			End If

			' Each RemoveHandler names the same method as its AddHandler in the constructor, so
			' the same delegate is detached.
			RemoveHandler DataSetServices.ReceivedCurrentData, AddressOf DataSetServices_ReceivedCurrentData
			RemoveHandler DataSetServices.ChangedCurrentDataUnits, AddressOf DataSetServices_ChangedCurrentDataUnits
			RemoveHandler DataSetServices.ChangedCurrentDataStatus, AddressOf DataSetServices_ChangedCurrentDataStatus

			RemoveHandler AlarmServices.ModifiedAlarmTrigger, AddressOf AlarmServices_ModifiedAlarmTrigger
			RemoveHandler AlarmServices.UpdatedAlarmStatusDataSet, AddressOf AlarmServices_UpdatedAlarmStatusDataSet

			RemoveHandler StatusServices.UpdatedAlarmGroupStatus, AddressOf StatusServices_UpdatedAlarmGroupStatus
			RemoveHandler StatusServices.UpdatedRealTimeInstrumentStatus, AddressOf StatusServices_UpdatedRealTimeInstrumentStatus
			RemoveHandler StatusServices.UpdatedRealTimeInstrumentID, AddressOf StatusServices_UpdatedRealTimeInstrumentID

			RemoveHandler InstrumentServices.ModifiedInstrumentName, AddressOf InstrumentServices_ModifiedInstrumentName
		End Sub

		''' <summary>
		''' Moves the controller from one canvas to another: handlers and the timer are detached
		''' from the old canvas, then attached to the new one, and the scene is rebuilt on it.
		''' </summary>
		Public Property MapControl As PCanvas
			Set(ByVal value As PCanvas)
				' Only switch the map control if it needs to change.
				If (Me.m_ctrlMap Is value) Then
					' Assigning the same canvas again does nothing, which avoids duplicate
					' AddHandler registrations and a needless rebuild.
					Return
				End If

				' Tear down the existing map control
				If (Me.m_ctrlMap IsNot Nothing) Then

					' Stop animating.
					If (Me.m_timAnimate IsNot Nothing) Then
						' The timer is stopped while no canvas is attached; it restarts only if a
						' new canvas follows below.
						Me.m_timAnimate.Stop()
						Me.m_timAnimate.SynchronizingObject = Nothing
					End If

					' Disconnect any control and layer event handlers.
					RemoveHandler Me.m_ctrlMap.FontChanged, AddressOf MapControl_FontChanged

					' Disconnect any layer event handlers.
					RemoveHandler Me.m_ctrlMap.Layer.MouseMove, AddressOf Layer_MouseMove
					RemoveHandler Me.m_ctrlMap.Layer.MouseDrag, AddressOf Layer_MouseDrag
					RemoveHandler Me.m_ctrlMap.Layer.MouseDown, AddressOf Layer_MouseDown
					RemoveHandler Me.m_ctrlMap.Layer.DoubleClick, AddressOf Layer_DoubleClick
				End If

				' Set the new map control.
				Me.m_ctrlMap = value

				' Setup the new map control
				If (Me.m_ctrlMap IsNot Nothing) Then

					' Allow a timer to change the colors of the bounding rectangle for the selected item.
					If (Me.m_timAnimate IsNot Nothing) Then
						' With the canvas as SynchronizingObject, Elapsed is marshalled onto the
						' canvas's UI thread through ISynchronizeInvoke, so the timer handler can
						' edit Piccolo nodes directly.
						Me.m_timAnimate.SynchronizingObject = Me.m_ctrlMap
						Me.m_timAnimate.Start()
					End If

					' Fill the background with white smoke by default.
					Me.m_ctrlMap.BackColor = Drawing.Color.WhiteSmoke

					' Set the pan and zoom modes.
					Me.AllowPans = Me.AllowPans
					' Assigning each stored flag to itself reruns the setter, so the new canvas
					' gets pan and zoom handlers that match flags chosen before it was attached.
					Me.AllowZooms = Me.AllowZooms

					' Add any event handlers to trap mouse input.
					AddHandler Me.m_ctrlMap.FontChanged, AddressOf MapControl_FontChanged
					AddHandler Me.m_ctrlMap.Layer.MouseMove, AddressOf Layer_MouseMove
					AddHandler Me.m_ctrlMap.Layer.MouseDrag, AddressOf Layer_MouseDrag
					AddHandler Me.m_ctrlMap.Layer.MouseDown, AddressOf Layer_MouseDown
					' Update, called next, rebuilds items only if a configuration is already set;
					' otherwise it returns and the scene is filled when MapConfig is assigned.
					AddHandler Me.m_ctrlMap.Layer.DoubleClick, AddressOf Layer_DoubleClick

					' Clear the map items.
					Me.Update()
				End If
			End Set
			Get
				Return Me.m_ctrlMap
			End Get
		End Property

		''' <summary>
		''' Switches which configuration drives the scene and keeps its item collection's add,
		''' remove and clear events wired to this controller.
		''' </summary>
		Public Property MapConfig As ConfigMap
			Set(ByVal cfg As ConfigMap)
				' Only switch the map configuration to a different one.
				If (Me.m_cfgMap Is cfg) Then
					Return
				End If

				' Disconnect existing configuration events.
				If (Me.m_cfgMap IsNot Nothing) AndAlso (Me.m_cfgMap.Items IsNot Nothing) Then
					' The old collection is unhooked so its later changes no longer add or remove
					' nodes on this map.
					RemoveHandler Me.m_cfgMap.Items.AddedItem, AddressOf ConfigMapItemCollection_AddedItem
					RemoveHandler Me.m_cfgMap.Items.RemovedItem, AddressOf ConfigMapItemCollection_RemovedItem
					RemoveHandler Me.m_cfgMap.Items.Clearing, AddressOf ConfigMapItemCollection_Clearing
				End If

				' Set the new configuration.
				Me.m_cfgMap = cfg

				' If a new configuration was set then update it.
				If (Me.m_cfgMap IsNot Nothing) AndAlso (Me.m_cfgMap.Items IsNot Nothing) Then
					' A configuration whose Items is Nothing is still stored, but no collection
					' events are hooked for it.
					AddHandler Me.m_cfgMap.Items.AddedItem, AddressOf ConfigMapItemCollection_AddedItem
					AddHandler Me.m_cfgMap.Items.RemovedItem, AddressOf ConfigMapItemCollection_RemovedItem
					' Update runs next. When the new configuration is Nothing, Update returns at
					' its guard and the layer keeps the nodes it already had.
					AddHandler Me.m_cfgMap.Items.Clearing, AddressOf ConfigMapItemCollection_Clearing
				End If

				' Clear the map items.
				Me.Update()
			End Set
			Get
				Return Me.m_cfgMap
			End Get
		End Property

		''' <summary>
		''' The flag is stored even with no canvas attached; the MapControl setter applies it when a
		''' canvas arrives.
		''' </summary>
		Public Property AllowPans As Boolean
			Set(ByVal bAllowPans As Boolean)
				Me.m_bAllowPans = bAllowPans

				' Set the PPanEventHandler property to enable panning.
				If (Me.m_ctrlMap IsNot Nothing) Then
					If (Me.m_bAllowPans) Then
						' An existing pan handler is kept rather than replaced, so enabling twice
						' does not install a second one.
						If (Me.m_ctrlMap.PanEventHandler Is Nothing) Then
							Me.m_ctrlMap.PanEventHandler = New PPanEventHandler()
						End If
					Else
						' Setting the handler to Nothing is what turns panning off on the canvas.
						Me.m_ctrlMap.PanEventHandler = Nothing
					End If
				End If
			End Set
			Get
				Return Me.m_bAllowPans
			End Get
		End Property

		Public Property AllowZooms As Boolean
			Set(ByVal bAllowZooms As Boolean)
				' Same pattern as AllowPans, applied to the canvas's zoom handler.
				Me.m_bAllowZooms = bAllowZooms

				' Set the PZoomEventHandler property to enable zooming.
				If (Me.m_ctrlMap IsNot Nothing) Then
					If (Me.m_bAllowZooms) Then
						If (Me.m_ctrlMap.ZoomEventHandler Is Nothing) Then
							Me.m_ctrlMap.ZoomEventHandler = New PZoomEventHandler()
						End If
					Else
						Me.m_ctrlMap.ZoomEventHandler = Nothing
					End If
				End If
			End Set
			Get
				Return Me.m_bAllowZooms
			End Get
		End Property

		''' <summary>
		''' Read by SelectedItem and the mouse handlers. Turning it off keeps the current selection,
		''' and while it is off, the SelectedItem setter ignores every change, including clearing.
		''' </summary>
		Public Property AllowItemSelection As Boolean
			Set(ByVal bAllowSelection As Boolean)
				Me.m_bAllowItemSelection = bAllowSelection
			End Set
			Get
				Return Me.m_bAllowItemSelection
			End Get
		End Property

		''' <summary>
		''' Read only by Layer_MouseDrag and Layer_MouseMove; it is off by default.
		''' </summary>
		Public Property AllowItemDragDrop As Boolean
			Set(ByVal bAllowDragDrop As Boolean)
				Me.m_bAllowItemDragDrop = bAllowDragDrop
			End Set
			Get
				Return Me.m_bAllowItemDragDrop
			End Get
		End Property

		''' <summary>
		''' Gates all status, data and color updates. Turning it off leaves existing annotations and
		''' colors as they were, because UpdateMapItemStatus returns at once while the flag is
		''' false.
		''' </summary>
		Public Property AllowItemData As Boolean
			Set(ByVal bAllowItemData As Boolean)
				' Only update the setting if it changed.
				If (Me.m_bAllowItemData = bAllowItemData) Then
					' Skipping an unchanged value avoids a full status pass over every item.
					Return
				End If

				' Register the new setting and refresh the status of every map item.
				Me.m_bAllowItemData = bAllowItemData
				' The refresh needs both a configuration and a canvas; without a canvas, there are
				' no nodes to update.
				If (Me.m_cfgMap IsNot Nothing) Then
					If (Me.m_ctrlMap IsNot Nothing) Then
						If (Me.m_cfgMap.Items IsNot Nothing) Then
							For Each cfgItem In Me.m_cfgMap.Items
								Me.UpdateMapItemStatus(cfgItem)
							Next
						End If
					End If
				End If
			End Set
			Get
				Return Me.m_bAllowItemData
			End Get
		End Property

		''' <summary>
		''' Moves the dashed selection ellipse from the old item's node to the new one and raises
		''' SelectedItemChanged. Assigning Nothing clears the selection.
		''' </summary>
		Public Property SelectedItem As ConfigMapItem
			Set(ByVal value As ConfigMapItem)
				' The new selection may be Nothing to clear the selection.
				Dim cfgItem As ConfigMapItem = value

				' Only allow this source to change the selected item if item selection is enabled and when 
				' the selection changes.
				If (Not Me.m_bAllowItemSelection) OrElse (Me.m_cfgSelectedItem Is cfgItem) Then
					' Reference equality means assigning the same item again raises no event.
					Return
				End If

				' Remove any selection indicator for the current item.
				If (Me.m_cfgSelectedItem IsNot Nothing) Then
					' A canvas must be attached whenever the selection changes, because the layer
					' is used here without a check.
					Dim ctrlItem As PNode = Me.GetMapNodeByTag(Me.m_ctrlMap.Layer.AllNodes,
																										 MapNodeTagType.MapItem,
																										 Me.m_cfgSelectedItem)
					If (ctrlItem IsNot Nothing) Then
						' The selector is a child of the item node, so only that item's subtree is
						' searched.
						Dim ctrlItemSelector As PNode = Me.GetMapNodeByTag(ctrlItem.AllNodes,
																																MapNodeTagType.MapItemSelector,
																																Me.m_cfgSelectedItem)
						If (ctrlItemSelector IsNot Nothing) Then
							ctrlItem.RemoveChild(ctrlItemSelector)
						End If
					End If
				End If

				' Add a selection indicator for the new selected item.
				If (cfgItem IsNot Nothing) Then
					Dim ctrlItem As PNode = Me.GetMapNodeByTag(Me.m_ctrlMap.Layer.AllNodes,
																										 MapNodeTagType.MapItem,
																										 cfgItem)
					If (ctrlItem IsNot Nothing) Then
						' The ellipse is 25% larger than the icon's longer side; for a 32 by 32
						' icon, it is 40 by 40.
						Dim fltSelectionBounds As Single = Math.Max(ctrlItem.Width, ctrlItem.Height) * 1.25F
						' The ellipse is created at the item's local origin and centred
						' afterwards, so it lives in the item's coordinate space and moves with
						' the item.
						Dim ctrlItemSelector As PPath = PPath.CreateEllipse(0, 0, fltSelectionBounds, fltSelectionBounds)
						If (ctrlItemSelector IsNot Nothing) Then
							' A semi-transparent black, 3-pixel dashed pen; the timer's rotation
							' makes the dashes appear to circle the item.
							Dim pSelector As Pen = New Pen(Color.FromArgb(165, Color.Black), 3)
							If (pSelector IsNot Nothing) Then
								pSelector.DashStyle = Drawing2D.DashStyle.Dash
								pSelector.DashCap = Drawing2D.DashCap.Round
								pSelector.DashOffset = 9
								ctrlItemSelector.Pen = pSelector
							End If

							' Set the brush to be transparent so it won't capture mouse events. 
							ctrlItemSelector.Brush = Brushes.Transparent
							' Not pickable, so hovering and clicking pass through the ellipse to
							' the icon underneath. For a 32 by 32 icon, centring on (16, 16) makes
							' the 40-wide ellipse span from -4 to 36.
							ctrlItemSelector.Pickable = False

							' Align the center of the selection box with the center of the map item.
							ctrlItemSelector.CenterBoundsOnPoint(ctrlItem.Width * 0.5F,
																									 ctrlItem.Height * 0.5F)

							' Have the selection box point to the same configuration.
							ctrlItemSelector.Tag = New MapNodeTag(MapNodeTagType.MapItemSelector, cfgItem)

							' Add the selection box to the map item.
							ctrlItem.AddChild(ctrlItemSelector)
						End If
					End If
				End If

				' Remember the new selected item and fire the selected item changed event.
				Me.m_cfgSelectedItem = cfgItem
				' The field is updated before the event, so handlers that read SelectedItem see
				' the new value.
				RaiseEvent SelectedItemChanged(Me, New EventArgsConfigMapItem(Me.m_cfgSelectedItem))
			End Set
			Get
				Return Me.m_cfgSelectedItem
			End Get
		End Property

		''' <summary>
		''' Discards every node on the layer and rebuilds the background and all item nodes from the
		''' configuration. It needs both a canvas and a configuration.
		''' </summary>
		Public Overloads Sub Update()
			If (Me.m_ctrlMap Is Nothing) OrElse (Me.m_cfgMap Is Nothing) Then
				Return
			End If

			Dim ctrlLayer As PLayer = Me.m_ctrlMap.Layer
			' The old background is located before the layer is cleared, so its image can still be
			' disposed after the node is removed.
			Dim ctrlOldBackground As PImage = TryCast(Me.GetMapNodeByTag(ctrlLayer.AllNodes,
																																		MapNodeTagType.MapBackground,
																																		Nothing), PImage)
			' Removing the item nodes also removes their annotations, selectors and spotlights.
			' m_cfgSelectedItem is left unchanged, and the rebuilt nodes carry no selector
			' ellipse.
			ctrlLayer.RemoveAllChildren()
			If (ctrlOldBackground IsNot Nothing) AndAlso (ctrlOldBackground.Image IsNot Nothing) Then
				' Image.FromFile keeps the file open until the image is disposed, so the old
				' background image is released here.
				ctrlOldBackground.Image.Dispose()
			End If

			' Add a background to the map.
			Dim ctrlBackground As PImage = New PImage()
			If (ctrlBackground IsNot Nothing) Then
				' BackgroundFileName must not be Nothing. An empty name still yields a background
				' node, just without an image.
				If (Me.m_cfgMap.BackgroundFileName.Length > 0) Then
					Try
						' A file that cannot be loaded is ignored, and the map shows no background
						' image.
						ctrlBackground.Image = Drawing.Image.FromFile(Me.m_cfgMap.BackgroundFileName)
					Catch
					End Try
				End If
				' The Nothing config is what lets GetMapNodeByTag find the background with a
				' Nothing item.
				ctrlBackground.Tag = New MapNodeTag(MapNodeTagType.MapBackground, Nothing)
				' Pickable, so a click on empty map space picks the background; Layer_MouseDown
				' then sees a non-item tag and clears the selection.
				ctrlBackground.Pickable = True
				ctrlLayer.AddChild(ctrlBackground)
			End If

			' Items are appended in collection order, so later items are drawn above earlier ones.
			' After the loop, the resize handler stretches the background and positions every
			' item.
			For Each cfgItem In Me.m_cfgMap.Items
				Me.AddMapItem(cfgItem)
			Next

			' Resize the map background.
			Me.m_ctrlMap_Resize(Me, EventArgs.Empty)
		End Sub

		''' <summary>
		''' Swaps only the background image in place, leaving item nodes and selection untouched.
		''' </summary>
		Public Overloads Sub UpdateBackground()
			If (Me.m_ctrlMap Is Nothing) OrElse (Me.m_cfgMap Is Nothing) Then
				Return
			End If

			' Find the background node and change it's file name.
			For Each ctrlNode As PNode In Me.m_ctrlMap.Layer.AllNodes
				' Only the first background node found is changed, and the method returns right
				' after it.
				If (ctrlNode IsNot Nothing) AndAlso (TypeOf ctrlNode.Tag Is MapNodeTag) AndAlso
					 (DirectCast(ctrlNode.Tag, MapNodeTag).Type = MapNodeTagType.MapBackground) Then
					' The cast holds because Update always creates the background as a PImage.
					Dim ctrlBackground As PImage = CType(ctrlNode, PImage)
					If (Me.m_cfgMap.BackgroundFileName.Length > 0) Then
						Try
							ctrlBackground.Image = Drawing.Image.FromFile(Me.m_cfgMap.BackgroundFileName)
						Catch
						End Try
					Else
						' An empty file name removes the picture but keeps the background node, so
						' clicks on empty space still clear the selection.
						ctrlBackground.Image = Nothing
					End If

					' Resize the map background.
					Me.m_ctrlMap_Resize(Me, EventArgs.Empty)
					Return
				End If
			Next
		End Sub

#Region "Map Control Event Handlers"

		''' <summary>
		''' Annotations copy the canvas font when they are created, so a font change needs a full
		''' rebuild.
		''' </summary>
		Private Sub MapControl_FontChanged(ByVal sender As Object, ByVal e As EventArgs)
			Me.Update()
		End Sub

		''' <summary>
		''' Shows a hand cursor over map items while no button is pressed. It does nothing unless
		''' selection or drag-and-drop is enabled.
		''' </summary>
		Private Sub Layer_MouseMove(ByVal sender As Object, ByVal e As PInputEventArgs)
			' Check for nothing condition.
			If (Not Me.m_bAllowItemSelection) AndAlso (Not Me.m_bAllowItemDragDrop) OrElse
					((e Is Nothing) AndAlso (Me.m_ctrlMap Is Nothing)) Then
				Return
			End If

			' Change the cursor while the mouse is hovering over a map item.
			If (e.Button = MouseButtons.None) AndAlso (Me.m_bAllowItemSelection) Then
				' The cursor is reset on every plain move, so leaving an item restores the default
				' cursor.
				Dim ctlCursor As Cursor = Cursors.Default

				' Change the mouse cursor if hovering over a map item or the background when item
				' selection is possible.
				Dim ctrlItemNode As PNode = e.PickedNode
				If (ctrlItemNode IsNot Nothing) AndAlso (ctrlItemNode.Tag IsNot Nothing) AndAlso
					 (TypeOf ctrlItemNode.Tag Is MapNodeTag) Then
					Dim cfgTag As MapNodeTag = CType(ctrlItemNode.Tag, MapNodeTag)
					' Annotations, selectors and spotlights are not pickable, so in practice only
					' item icons reach here and show the hand.
					If (cfgTag.Type <> MapNodeTagType.MapBackground) Then
						ctlCursor = Cursors.Hand
					End If
				End If

				' Update the map control's appearance.
				Me.m_ctrlMap.Cursor = ctlCursor
			End If
		End Sub

		''' <summary>
		''' Moves an item icon under the cursor while the left button drags it, and stores the new
		''' position in the item's configuration.
		''' </summary>
		Private Sub Layer_MouseDrag(ByVal sender As Object, ByVal e As PInputEventArgs)
			' Check for nothing condition.
			If (Not Me.m_bAllowItemDragDrop) OrElse (e Is Nothing) OrElse (e.PickedNode Is Nothing) OrElse (e.Button <> MouseButtons.Left) OrElse
					(e.PickedNode.Tag Is Nothing) OrElse (Not TypeOf e.PickedNode.Tag Is MapNodeTag) Then
				Return
			End If

			' Move the item if a user clicked and dragged on a map item.
			Dim cfgTag As MapNodeTag = CType(e.PickedNode.Tag, MapNodeTag)
			' Only item icons move; the background is excluded by both its type and its Nothing
			' config.
			If (cfgTag.Config IsNot Nothing) AndAlso (cfgTag.Type = MapNodeTagType.MapItem) Then
				' The canvas position becomes the icon's top-left corner, so the icon jumps to put
				' that corner under the cursor rather than keeping the grab offset.
				Dim ptNew As PointF = e.CanvasPosition

				' Limit the new point to the map control dimensions.
				ptNew.X = Math.Max(ptNew.X, 0)
				' The icon is clamped so it stays fully inside the canvas; on an 800-wide canvas
				' with a 32-wide icon, X stays between 0 and 768.
				ptNew.X = Math.Min(ptNew.X, Me.m_ctrlMap.Width - e.PickedNode.Width)
				ptNew.Y = Math.Max(ptNew.Y, 0)
				' After clamping, the point is stored as fractions of the canvas size; for
				' example, (400, 150) on 800 by 600 becomes (0.5, 0.25), so the position survives
				' resizes.
				ptNew.Y = Math.Min(ptNew.Y, Me.m_ctrlMap.Height - e.PickedNode.Height)

				' Set a new relative coordinate based on the new item position on the map control.
				cfgTag.Config.Point = New PointF(ptNew.X / Me.m_ctrlMap.Width,
																				 ptNew.Y / Me.m_ctrlMap.Height)

				' Translate the map item node.
				Me.UpdateMapItemPosition(e.PickedNode)
				' Marks the drag as handled, so listeners that respect Handled do not also act on
				' it.
				e.Handled = True
			End If
		End Sub

		''' <summary>
		''' Sets the selection from a left or right click: an item icon selects its item, and
		''' anything else, including empty map space, clears the selection.
		''' </summary>
		Private Sub Layer_MouseDown(ByVal sender As Object, ByVal e As PInputEventArgs)
			' Check for nothing conditions.
			If (Not Me.m_bAllowItemSelection) OrElse (e Is Nothing) OrElse (Me.m_ctrlMap Is Nothing) OrElse
					(e.Button <> MouseButtons.Left) AndAlso (e.Button <> MouseButtons.Right) Then
				Return
			End If

			' Set or clear the selected item.
			Dim cfgItem As ConfigMapItem = Nothing

			' Find the map item of the clicked node.
			If (e.PickedNode IsNot Nothing) Then
				' Only MapItem tags select. Other tagged nodes, such as the background, leave
				' cfgItem as Nothing.
				If (TypeOf e.PickedNode.Tag Is MapNodeTag) Then
					Dim cfgTag As MapNodeTag = CType(e.PickedNode.Tag, MapNodeTag)
					If (cfgTag.Type = MapNodeTagType.MapItem) Then
						cfgItem = cfgTag.Config
					End If
				End If

				' Give the control the focus.
				Me.m_ctrlMap.Focus()
			End If

			' Goes through the property, so the selector ellipse and SelectedItemChanged follow;
			' clicking the already selected item changes nothing.
			Me.SelectedItem = cfgItem
		End Sub

		''' <summary>
		''' Requires selection to be enabled, the same as single clicks.
		''' </summary>
		Private Sub Layer_DoubleClick(ByVal sender As Object, ByVal e As PInputEventArgs)
			If (Not Me.m_bAllowItemSelection) OrElse (e Is Nothing) OrElse (Me.m_ctrlMap Is Nothing) OrElse
					(e.PickedNode Is Nothing) OrElse (Not TypeOf e.PickedNode.Tag Is MapNodeTag) Then
				Return
			End If

			Dim cfgTag As MapNodeTag = CType(e.PickedNode.Tag, MapNodeTag)
			If (cfgTag.Type = MapNodeTagType.MapItem) Then

				' Notify listeners that the map item was double-clicked.
				RaiseEvent ItemDoubleClicked(Me, New EventArgsConfigMapItem(cfgTag.Config))
			End If
		End Sub

		''' <summary>
		''' Also called directly by Update and UpdateBackground with Me as sender. It walks every
		''' node: the background is stretched to the canvas, for example to 800 by 600, and each
		''' item is repositioned from its fractional point.
		''' </summary>
		Private Sub m_ctrlMap_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctrlMap.Resize
			' Make a rectangle that fills the map space and always keeps the background 
			' to fill the entire map.
			For Each ctrlItem As PNode In Me.m_ctrlMap.Layer.AllNodes
				' AllNodes also yields annotations, selectors and spotlights, which have a Config,
				' but UpdateMapItemPosition ignores anything that is not a MapItem.
				If (ctrlItem IsNot Nothing) AndAlso (TypeOf ctrlItem.Tag Is MapNodeTag) Then
					Dim ctrlTag As MapNodeTag = CType(ctrlItem.Tag, MapNodeTag)
					If (ctrlTag.Type = MapNodeTagType.MapBackground) Then
						ctrlItem.SetBounds(0, 0,
															 Me.m_ctrlMap.Width, Me.m_ctrlMap.Height)
					ElseIf (ctrlTag.Config IsNot Nothing) Then
						Me.UpdateMapItemPosition(ctrlItem)
					End If
				End If
			Next
		End Sub

#End Region

#Region "Timer Event Handlers"

		''' <summary>
		''' Runs on the canvas's UI thread through the timer's synchronizing object. Each tick
		''' rotates the selector and pulses every alarm spotlight.
		''' </summary>
		Private Sub m_timAnimate_Elapsed(ByVal sender As Object,
																		 ByVal e As Timers.ElapsedEventArgs) Handles m_timAnimate.Elapsed

			' Make sure the map control is available.
			If (Me.m_ctrlMap Is Nothing) OrElse (Not Me.m_ctrlMap.Visible) Then
				' A hidden canvas is not animated, but the timer keeps ticking.
				Return
			End If

			' Rotate a selection box.
			If (Me.m_cfgSelectedItem IsNot Nothing) Then
				Dim ctrlItem As PNode = Me.GetMapNodeByTag(Me.m_ctrlMap.Layer.AllNodes,
																									 MapNodeTagType.MapItem,
																									 Me.m_cfgSelectedItem)
				If (ctrlItem IsNot Nothing) Then
					Dim ctrlItemSelector As PNode = Me.GetMapNodeByTag(ctrlItem.AllNodes,
																															MapNodeTagType.MapItemSelector,
																															Me.m_cfgSelectedItem)
					If (ctrlItemSelector IsNot Nothing) Then
						' Each tick rotates the selector 5 degrees about the icon centre; at 50 ms
						' per tick, a full turn takes 72 ticks, about 3.6 seconds.
						ctrlItemSelector.RotateBy(5, ctrlItem.Width * 0.5F, ctrlItem.Height * 0.5F)
					End If
				End If
			End If

			' Animate the colors of any bounding rectangles when they appear for a map item.
			For Each ctrlItem As PNode In Me.m_ctrlMap.Layer.AllNodes
				If (ctrlItem IsNot Nothing) AndAlso (TypeOf ctrlItem.Tag Is MapNodeTag) Then
					Dim ctrlGradient As PNode
					Dim ctrlTag = CType(ctrlItem.Tag, MapNodeTag)

					If (ctrlTag.Type = MapNodeTagType.MapItem) Then
						ctrlGradient = Me.GetMapNodeByTag(ctrlItem.AllNodes,
																							MapNodeTagType.MapItemAlarm,
																							ctrlTag.Config)
						If (ctrlGradient IsNot Nothing) Then
							' From here, ctrlTag is the spotlight's own tag, whose Param holds
							' that spotlight's pulse direction.
							ctrlTag = ctrlGradient.Tag
							' The cast holds because UpdateMapItemColors always gives spotlights a
							' PathGradientBrush.
							Dim pbGradient As Drawing2D.PathGradientBrush = CType(ctrlGradient.Brush, Drawing2D.PathGradientBrush)

							' This event is raised on the UI thread through the timer's synchronizing object.
							If (ctrlTag.Param = 0) Then
								#Disable Warning BC42016 ' Conversion from 'Integer' to 'Byte' may result in loss of precision.
								' Only the centre colour's alpha changes; its RGB is kept.
								' Brightening adds 20 per tick and caps at 255.
								pbGradient.CenterColor = Color.FromArgb(Math.Min(pbGradient.CenterColor.A + 20, 255), pbGradient.CenterColor)
								#Enable Warning BC42016 ' Conversion from 'Integer' to 'Byte' may result in loss of precision.
							Else
								#Disable Warning BC42016 ' Conversion from 'Integer' to 'Byte' may result in loss of precision.
								' Dimming subtracts 20 per tick and stops at 128, so the centre
								' never fades below half opacity.
								pbGradient.CenterColor = Color.FromArgb(Math.Max(pbGradient.CenterColor.A - 20, 128), pbGradient.CenterColor)
								#Enable Warning BC42016 ' Conversion from 'Integer' to 'Byte' may result in loss of precision.
							End If
							' Starting from 192, set by UpdateMapItemColors, alpha runs 212, 232,
							' 252, 255, then flips to dimming and runs 235, 215 and so on down to
							' 128, then flips back.
							If (pbGradient.CenterColor.A >= 255) Then
								ctrlTag.Param = 1
							ElseIf (pbGradient.CenterColor.A <= 128) Then
								ctrlTag.Param = 0
							End If
							' The brush was changed in place, so the node must be told to repaint.
							ctrlGradient.InvalidatePaint()
						End If
					End If
				End If
			Next
			PCanvas.CURRENT_PCANVAS = Me.m_ctrlMap
		End Sub

#End Region

#Region "ConfigMapItemCollection Event Handlers"

		''' <summary>
		''' A newly added configuration item gets its node on top of the existing ones, without a
		''' full rebuild.
		''' </summary>
		Private Sub ConfigMapItemCollection_AddedItem(ByVal sender As Object, ByVal e As EventArgsConfigMapItem)
			If (e Is Nothing) Then
				Return
			End If

			Me.AddMapItem(e.MapItem)
		End Sub

		''' <summary>
		''' Removes the item's node, with its annotation, selector and spotlight, when the item
		''' leaves the collection.
		''' </summary>
		Private Sub ConfigMapItemCollection_RemovedItem(ByVal sender As Object, ByVal e As EventArgsConfigMapItem)
			If (e Is Nothing) OrElse (Me.m_ctrlMap Is Nothing) OrElse (e.MapItem Is Nothing) Then
				Return
			End If

			Dim ctrlItem As PNode = Me.GetMapNodeByTag(Me.m_ctrlMap.Layer.AllNodes,
																								 MapNodeTagType.MapItem,
																								 e.MapItem)
			If (ctrlItem IsNot Nothing) Then
				' The selection is cleared first through the property, so its indicator goes away
				' and listeners hear of it. While selection is disabled, the setter ignores this,
				' and the field keeps the removed item.
				If (e.MapItem.Equals(Me.SelectedItem)) Then
					Me.SelectedItem = Nothing
				End If
				' Removing the item node also removes all of its child nodes.
				Me.m_ctrlMap.Layer.RemoveChild(ctrlItem)
			End If
		End Sub

		''' <summary>
		''' Relies on the sender still holding its items when this runs, and removes each one as if
		''' it had been removed on its own.
		''' </summary>
		Private Sub ConfigMapItemCollection_Clearing(ByVal sender As Object, ByVal e As EventArgs)
			If (sender Is Nothing) OrElse (Not TypeOf sender Is ConfigMapItemCollection) Then
				Return
			End If

			For Each cfgItem In CType(sender, ConfigMapItemCollection)
				Me.ConfigMapItemCollection_RemovedItem(sender, New EventArgsConfigMapItem(cfgItem))
			Next
		End Sub

#End Region

#Region "Map Item Helper Functions"

		''' <summary>
		''' Maps the renamed instrument's ID to its real-time status, then refreshes every
		''' instrument item bound to that status's contact ID.
		''' </summary>
		Private Sub InstrumentServices_ModifiedInstrumentName(ByVal sender As Object, ByVal e As EventArgsInstrument)
			If (e Is Nothing) OrElse (Me.m_cfgMap Is Nothing) OrElse (e.Instrument Is Nothing) Then
				Return
			End If

			Dim cfgStatus As CurrentRealTimeInstrumentStatus = StatusServices.RealTimeInstrumentStatuses.GetByInstrumentID(e.Instrument.InstrumentID)
			' An instrument with no current real-time status has no map items to refresh.
			If (cfgStatus Is Nothing) Then
				Return
			End If

			' Update all matching real time instrument items.
			For Each cfgItem In Me.m_cfgMap.Items
				' Unlike the single-item lookups elsewhere, this loop updates every matching
				' instrument item.
				If (cfgItem IsNot Nothing) AndAlso (TypeOf cfgItem Is ConfigMapItemInstrument) AndAlso
					 (DirectCast(cfgItem, ConfigMapItemInstrument).InstrumentContactID = cfgStatus.InstrumentContactID) Then
					Me.UpdateMapItemStatus(cfgItem)
				End If
			Next
		End Sub

#Region "Data Event Handlers"

		''' <summary>
		''' Builds the annotation text for the map item bound to the data set: name, optional
		''' aggregate suffix, current value with units, and status messages, each on its own line.
		''' </summary>
		Private Sub DataSetServices_ReceivedCurrentData(ByVal sender As Object, ByVal e As EventArgsCurrentData)
			If (Not Me.m_bAllowItemData) OrElse (e Is Nothing) OrElse (Me.m_ctrlMap Is Nothing) OrElse
					(Me.m_cfgMap Is Nothing) OrElse (e.CurrentData Is Nothing) OrElse (e.CurrentData.Config Is Nothing) Then
				Return
			End If

			' Update both the status and annotation on any related map data items.
			Dim cfgItemDataSet As ConfigMapItemDataSet = ConfigMapItemDataSet.GetFromCollection(Me.m_cfgMap.Items,
																																													e.CurrentData.Config.DataSetID)
			' GetFromCollection returns a single item, so when several map items show the same
			' data set, only the returned one is updated.
			If (cfgItemDataSet IsNot Nothing) Then
				' The decimal format comes from the units for this data type and shapes how the
				' value is printed.
				Dim sFormat As String = e.CurrentData.Units.DecimalFormat(e.CurrentData.Config.DataType)
				Dim sName As String = e.CurrentData.Config.DataType.FullName
				If (e.CurrentData.Config.IsAggregateData) Then
					' Aggregate data sets get the aggregate type name appended after the shared
					' separator, matching the name built in AddMapItem.
					sName &= Global.DortaTra.Core.Strings.DataSetNameSeparator & e.CurrentData.Config.AggregateType.Name
				End If

				If (e.CurrentData.HasDataPoint) Then
					' The value line appears only when a data point exists; without one, the label
					' shows just the name and any status messages.
					sName &= Environment.NewLine & e.CurrentData.DataPoint.Value.ToString(sFormat)
					' The units suffix is added only when the units have a short name, formatted
					' through the shared parenthesis pattern.
					If (e.CurrentData.Units.NameShort.Length > 0) Then
						sFormat = Global.DortaTra.Core.Strings.UnitsInParenthesis
						sName &= " " & String.Format(sFormat,
																				 e.CurrentData.Units.NameShort)
					End If
				End If
				' Status messages are joined with newlines, so each one occupies its own line
				' under the icon.
				If (e.CurrentData.StatusMessages.Count > 0) Then
					sName &= Environment.NewLine & e.CurrentData.StatusMessages.ToString(Environment.NewLine)
				End If
				' Only the text changes here; colors are handled by UpdateMapItemStatus.
				Me.UpdateMapItemAnnotation(cfgItemDataSet, sName)
			End If
		End Sub

		''' <summary>
		''' A units change only alters how the value is printed, so the annotation is rebuilt the
		''' same way.
		''' </summary>
		Private Sub DataSetServices_ChangedCurrentDataUnits(ByVal sender As Object, ByVal e As EventArgsCurrentData)
			Me.DataSetServices_ReceivedCurrentData(sender, e)
		End Sub

		''' <summary>
		''' Refreshes the label first, then the colors and spotlight for the matching data set item.
		''' </summary>
		Private Sub DataSetServices_ChangedCurrentDataStatus(ByVal sender As Object, ByVal e As EventArgsCurrentData)
			If (e Is Nothing) OrElse (Me.m_cfgMap Is Nothing) OrElse (e.CurrentData Is Nothing) Then
				Return
			End If

			' Update both the annotation and border color on any related map data items.
			Me.DataSetServices_ReceivedCurrentData(sender, e)
			' The lookup may return Nothing, which UpdateMapItemStatus accepts and ignores.
			Dim cfgItemDataSet As ConfigMapItemDataSet = ConfigMapItemDataSet.GetFromCollection(Me.m_cfgMap.Items,
																																													e.CurrentData.Config.DataSetID)
			Me.UpdateMapItemStatus(cfgItemDataSet)
		End Sub

		''' <summary>
		''' An alarm status change for a data set recolours its map item through the common status
		''' path.
		''' </summary>
		Private Sub AlarmServices_UpdatedAlarmStatusDataSet(ByVal sender As Object, ByVal e As EventArgsCurrentStatusDataSet)
			If (e Is Nothing) OrElse (Me.m_cfgMap Is Nothing) OrElse (e.CurrentStatus Is Nothing) Then
				Return
			End If

			' Update both the annotation and border color on any related map data items.
			Dim cfgItemDataSet As ConfigMapItemDataSet = ConfigMapItemDataSet.GetFromCollection(Me.m_cfgMap.Items,
																																													e.CurrentStatus.DataSetID)
			Me.UpdateMapItemStatus(cfgItemDataSet)
		End Sub

		''' <summary>
		''' A modified trigger refreshes the alarm group item whose lookup matches the trigger ID.
		''' </summary>
		Private Sub AlarmServices_ModifiedAlarmTrigger(ByVal sender As Object, ByVal e As EventArgsConfigAlarmTrigger)
			If (e Is Nothing) OrElse (Me.m_cfgMap Is Nothing) OrElse (e.AlarmTrigger Is Nothing) Then
				Return
			End If

			' Update both the annotation and border color on any related alarm groups.
			Dim cfgItemAlarmGroup As ConfigMapItemAlarmGroup = ConfigMapItemAlarmGroup.GetFromCollection(Me.m_cfgMap.Items,
																																																		e.AlarmTrigger.AlarmTriggerID)
			Me.UpdateMapItemStatus(cfgItemAlarmGroup)
		End Sub

		''' <summary>
		''' Refreshes the matching alarm group item's label, icon and colors.
		''' </summary>
		Private Sub StatusServices_UpdatedAlarmGroupStatus(ByVal sender As Object, ByVal e As EventArgsCurrentCompositeStateStatus(Of CurrentAlarmGroupStatus))
			If (e Is Nothing) OrElse (Me.m_cfgMap Is Nothing) OrElse (e.Status Is Nothing) Then
				Return
			End If

			' Update both the annotation and border color on any related alarm groups.
			Dim cfgItemAlarmGroup As ConfigMapItemAlarmGroup = ConfigMapItemAlarmGroup.GetFromCollection(Me.m_cfgMap.Items,
																																																		e.Status.AlarmGroupID)
			Me.UpdateMapItemStatus(cfgItemAlarmGroup)
		End Sub

		''' <summary>
		''' Refreshes the instrument item bound to the status's contact ID.
		''' </summary>
		Private Sub StatusServices_UpdatedRealTimeInstrumentStatus(ByVal sender As Object, ByVal e As EventArgsCurrentCompositeStateStatus(Of CurrentRealTimeInstrumentStatus))
			If (e Is Nothing) OrElse (Me.m_cfgMap Is Nothing) OrElse (e.Status Is Nothing) Then
				Return
			End If

			' Update both the annotation and border color on any related instruments.
			Dim cfgItemInstrument As ConfigMapItemInstrument = ConfigMapItemInstrument.GetFromCollection(Me.m_cfgMap.Items,
																																																	 e.Status.InstrumentContactID)
			Me.UpdateMapItemStatus(cfgItemInstrument)
		End Sub

		''' <summary>
		''' Only the icon is swapped, because the instrument model and therefore its image can
		''' change once an ID is reported.
		''' </summary>
		Private Sub StatusServices_UpdatedRealTimeInstrumentID(ByVal sender As Object, ByVal e As EventArgsCurrentCompositeStateStatus(Of CurrentRealTimeInstrumentStatus))
			If (Me.m_cfgMap Is Nothing) OrElse (Me.m_ctrlMap Is Nothing) OrElse (e Is Nothing) OrElse (e.Status Is Nothing) Then
				Return
			End If

			Dim cfgItemInstrument As ConfigMapItemInstrument = ConfigMapItemInstrument.GetFromCollection(Me.m_cfgMap.Items,
																																																	 e.Status.InstrumentContactID)

			' Update the instrument when the instrument communicates an ID.
			Me.UpdateMapItemImage(cfgItemInstrument)
		End Sub

#End Region


		''' <summary>
		''' Creates the icon node for one configuration item, positions it, labels it and applies
		''' its current status. Item types other than the four handled here get no node.
		''' </summary>
		Private Sub AddMapItem(ByVal cfgMapItem As ConfigMapItem)
			Dim ctrlMapItem As PNode = Nothing
			Dim sName As String = String.Empty

			' Check for nothing condition.
			If (cfgMapItem Is Nothing) OrElse (Me.m_ctrlMap Is Nothing) Then
				Return
			End If

			' Add a new item based on the configuration type.
			If (TypeOf cfgMapItem Is ConfigMapItemDataSet) Then
				Dim cfgItem As ConfigMapItemDataSet = cfgMapItem
				' A data set item whose data set is not known to the service gets no node at all.
				Dim cfgDataSet As ConfigDataSet = DataSetServices.Items(cfgItem.DataSetID)
				If (cfgDataSet Is Nothing) Then
					Return
				End If
				' The icon comes from the data type's entry in the 32-pixel data type image list.
				Dim iImage As Int32 = Global.DortaTra.WinForms.ImageLists.DataTypes.GetImageIndexFrom(cfgDataSet.DataType)

				ctrlMapItem = New PImage(Global.DortaTra.WinForms.ImageLists.DataTypes.ImageList_32x32.Images(iImage))
				sName = cfgDataSet.DataType.FullName
				If (cfgDataSet.IsAggregateData) Then
					sName &= Global.DortaTra.Core.Strings.DataSetNameSeparator & cfgDataSet.AggregateType.Name
				End If
			ElseIf (TypeOf cfgMapItem Is ConfigMapItemInstrument) Then
				Dim cfgItem As ConfigMapItemInstrument = cfgMapItem

				ctrlMapItem = New PImage(Me.GetInstrumentImageFor(cfgItem))
				sName = cfgItem.Name
			ElseIf (TypeOf cfgMapItem Is ConfigMapItemAlarmGroup) Then
				Dim cfgItem As ConfigMapItemAlarmGroup = cfgMapItem

				ctrlMapItem = New PImage(Me.GetAlarmGroupImageFor(cfgItem))
				sName = cfgItem.Name
			ElseIf (TypeOf cfgMapItem Is ConfigMapItemWebCam) Then
				Dim cfgItem As ConfigMapItemWebCam = cfgMapItem

				ctrlMapItem = New PImage(Images.Camera_32x32)
				sName = cfgItem.Name
			End If
			If (ctrlMapItem Is Nothing) Then
				Return
			End If

			' Assign any descriptive tag and make sure the item is pickable.
			ctrlMapItem.Tag = New MapNodeTag(MapNodeTagType.MapItem, cfgMapItem)
			ctrlMapItem.Pickable = True

			' Add the item to the map.
			Me.m_ctrlMap.Layer.AddChild(ctrlMapItem)

			' Set the initial position.
			Me.UpdateMapItemPosition(ctrlMapItem)

			' Update any annotation.
			If (sName IsNot Nothing) AndAlso (sName.Length > 0) Then
				' An empty name leaves the item without an annotation node, and
				' UpdateMapItemColors then skips its text color and spotlight.
				Me.AddMapItemAnnotation(ctrlMapItem, cfgMapItem, sName)
			End If

			' Initialize any status warnings.
			Me.UpdateMapItemStatus(cfgMapItem)
		End Sub

		''' <summary>
		''' Adds a centred text label as a child of an item node, so it moves with the item, then
		''' positions it below the icon.
		''' </summary>
		Private Sub AddMapItemAnnotation(ByVal nodeParent As PNode,
																		 ByVal cfgMapItem As ConfigMapItem,
																		 ByVal sText As String)
			If (nodeParent Is Nothing) Then
				Return
			End If

			' Make a new node of text.
			Dim ctrlText As PText = New PText(sText)
			If (ctrlText Is Nothing) Then
				Return
			End If

			' Set the text properties.
			ctrlText.Font = Me.m_ctrlMap.Font
			ctrlText.Tag = New MapNodeTag(MapNodeTagType.MapItemAnnotation, cfgMapItem)
			ctrlText.TextAlignment = StringAlignment.Center
			' Not pickable, so the label never triggers hover, selection or dragging.
			ctrlText.Pickable = False
			' White fill behind black text by default. UpdateMapItemColors later replaces the text
			' brush with a status color.
			ctrlText.Brush = Brushes.White
			ctrlText.TextBrush = Brushes.Black

			' Add the node to the parent node.
			nodeParent.AddChild(ctrlText)

			' Set the initial text on the annotation.
			Me.UpdateMapItemAnnotation(nodeParent, sText)
		End Sub

		''' <summary>
		''' Finds the item node by the configuration's ID, then delegates to the node overload; it
		''' does nothing when the item has no node.
		''' </summary>
		Private Sub UpdateMapItemAnnotation(ByVal cfgMapItem As ConfigMapItem,
																				ByVal sText As String)
			If (cfgMapItem Is Nothing) OrElse (Me.m_ctrlMap Is Nothing) Then
				Return
			End If

			' Find the corresponding text annotation.
			Dim ctrlItem As PNode = Me.GetMapNodeByTag(Me.m_ctrlMap.Layer.AllNodes,
																								 MapNodeTagType.MapItem,
																								 cfgMapItem)
			If (ctrlItem IsNot Nothing) Then
				Me.UpdateMapItemAnnotation(ctrlItem, sText)
			End If
		End Sub

		''' <summary>
		''' Sets the label text and recentres it, because a new text changes the label's size.
		''' </summary>
		Private Sub UpdateMapItemAnnotation(ByVal nodeParent As PNode,
																				ByVal sText As String)
			If (nodeParent Is Nothing) Then
				Return
			End If
			Dim ctrlText As PText
			Dim cfgMapItem As ConfigMapItem = Nothing
			' The parent's own config is used, so the label found belongs to the same map item.
			If (TypeOf nodeParent.Tag Is MapNodeTag) Then
				cfgMapItem = CType(nodeParent.Tag, MapNodeTag).Config
			End If

			' Find the text annotation and give it the message.
			ctrlText = Me.GetMapNodeByTag(nodeParent.AllNodes,
																		MapNodeTagType.MapItemAnnotation,
																		cfgMapItem)
			' The PNode result is narrowed to PText. Items without an annotation are left
			' unchanged.
			If (ctrlText IsNot Nothing) Then
				If (sText Is Nothing) Then
					' A Nothing text becomes empty, so the label node stays in place with no text.
					sText = String.Empty
				End If
				ctrlText.Text = sText
				' The label is centred under the icon with a 2-unit gap; for a 32 by 32 icon and a
				' 15-high label, its centre is (16, 41.5), so its top sits at 34.
				ctrlText.CenterBoundsOnPoint(nodeParent.Width * 0.5F,
																		 nodeParent.Height + 2 + ctrlText.Height * 0.5F)
			End If
		End Sub

		''' <summary>
		''' Moves an item node so its top-left lands on the configuration's fractional point scaled
		''' to the current canvas size.
		''' </summary>
		Private Sub UpdateMapItemPosition(ByVal node As PNode)
			If (node Is Nothing) OrElse (Me.m_ctrlMap Is Nothing) OrElse
					(node.Tag Is Nothing) OrElse (Not TypeOf node.Tag Is MapNodeTag) Then
				Return
			End If

			' Set the position of the map item.
			Dim cfgTag As MapNodeTag = CType(node.Tag, MapNodeTag)
			' Only item icons are placed; their child nodes follow through the parent transform.
			If (cfgTag.Type = MapNodeTagType.MapItem) Then
				' For example, (0.5, 0.25) on an 800 by 600 canvas gives (400, 150).
				Dim ptAbsolute As PointF = New PointF(cfgTag.Config.Point.X * Me.m_ctrlMap.Width,
																							cfgTag.Config.Point.Y * Me.m_ctrlMap.Height)
				' This is the node's current top-left in parent coordinates, used to work out how
				' far to move.
				Dim ptLocal As PointF = node.LocalToParent(New PointF(node.X, node.Y))

				' Translating by the difference makes repeated calls with unchanged values a
				' no-op.
				node.TranslateBy(ptAbsolute.X - ptLocal.X,
												 ptAbsolute.Y - ptLocal.Y)
			End If
		End Sub

		''' <summary>
		''' Applies status colors to an item: recolours the label text and adds, refreshes or
		''' removes the radial spotlight depending on bShowSpotlight.
		''' </summary>
		Private Sub UpdateMapItemColors(ByVal cfgMapItem As ConfigMapItem,
																		ByVal colors As StatusColors,
																		ByVal bShowSpotlight As Boolean)
			If (Not Me.m_bAllowItemData) OrElse (Me.m_ctrlMap Is Nothing) OrElse (cfgMapItem Is Nothing) OrElse
					(colors Is Nothing) Then
				Return
			End If

			' Find the appropriate map item.
			Dim ctrlItem As PNode = Me.GetMapNodeByTag(Me.m_ctrlMap.Layer.AllNodes,
																								 MapNodeTagType.MapItem,
																								 cfgMapItem)
			If (ctrlItem Is Nothing) Then
				Return
			End If

			' Set the text annotation color.
			Dim ctrlText As PNode = Me.GetMapNodeByTag(ctrlItem.AllNodes,
																								 MapNodeTagType.MapItemAnnotation,
																								 cfgMapItem)
			' Everything below, including the spotlight, runs only when the item has a text
			' annotation.
			If (TypeOf ctrlText Is PText) Then
				Dim brOldText As Brush = DirectCast(ctrlText, PText).TextBrush
				DirectCast(ctrlText, PText).TextBrush = New SolidBrush(colors.ControlText)
				' The replaced brush is disposed unless it is the shared Brushes.Black set by
				' AddMapItemAnnotation, since system brushes are shared.
				If (brOldText IsNot Nothing) AndAlso (brOldText IsNot Brushes.Black) Then
					brOldText.Dispose()
				End If

				' Set the alarm spotlight.
				ctrlText = Me.GetMapNodeByTag(ctrlItem.AllNodes,
																			MapNodeTagType.MapItemAlarm,
																			cfgMapItem)
				' The spotlight node is reused if present and created otherwise, so each item has
				' at most one spotlight.
				If (bShowSpotlight) Then
					Dim ctrlSpotlight As PPath

					If (ctrlText Is Nothing) Then
						' The spotlight is twice the icon's size; for a 32 by 32 icon, it is 64 by
						' 64, and once centred on (16, 16) it spans -16 to 48.
						ctrlSpotlight = PPath.CreateEllipse(0, 0, ctrlItem.Width * 2, ctrlItem.Height * 2)
						If (ctrlSpotlight Is Nothing) Then
							Return
						End If
						ctrlSpotlight.CenterBoundsOnPoint(ctrlItem.Width * 0.5F,
																						ctrlItem.Height * 0.5F)
						' Transparent pen and no picking, so only the gradient shows and mouse
						' input passes through to the icon.
						ctrlSpotlight.Pen = Pens.Transparent
						ctrlSpotlight.Pickable = False
						' The tag is what the timer and later calls search for under the item
						' node.
						ctrlSpotlight.Tag = New MapNodeTag(MapNodeTagType.MapItemAlarm, cfgMapItem)
						ctrlItem.AddChild(ctrlSpotlight)
					Else
						ctrlSpotlight = CType(ctrlText, PPath)
					End If
					If (ctrlSpotlight IsNot Nothing) Then
						Dim pgpAlarm As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath()
						' The gradient path is the spotlight's own ellipse, so the colour fades
						' out exactly at its edge.
						pgpAlarm.AddEllipse(ctrlSpotlight.Bounds)

						Dim pbGradient As Drawing2D.PathGradientBrush = New Drawing2D.PathGradientBrush(pgpAlarm)
						pgpAlarm.Dispose()
						Dim clrSpotlight As Color = colors.Highlight
						' Alpha 192 at the centre fading to 0 at the rim. Every status refresh
						' resets the pulse to 192, and the timer animates it from there.
						pbGradient.CenterColor = Color.FromArgb(192, clrSpotlight)
						pbGradient.SurroundColors = New Color() {Color.FromArgb(0, clrSpotlight)}
						Dim brOldSpotlight As Brush = ctrlSpotlight.Brush
						ctrlSpotlight.Brush = pbGradient
						' The old gradient is disposed only after the new brush is in place.
						If (TypeOf brOldSpotlight Is Drawing2D.PathGradientBrush) Then
							brOldSpotlight.Dispose()
						End If
					End If
				ElseIf (ctrlText IsNot Nothing) Then
					' Without a warning, the spotlight node is removed entirely rather than
					' hidden.
					ctrlItem.RemoveChild(ctrlText)
				End If
			End If
		End Sub

		''' <summary>
		''' Refreshes an item's label, colors and spotlight from the current service data. The
		''' branch is chosen by the ItemType string, so items matching none of the three strings,
		''' such as web cameras, are left as they are.
		''' </summary>
		Private Sub UpdateMapItemStatus(ByVal cfgMapItem As ConfigMapItem)
			Dim clrColors As StatusColors
			Dim sMessage As String
			Dim bWarning As Boolean = False

			If Not Me.m_bAllowItemData OrElse (cfgMapItem Is Nothing) Then
				Return
			End If
			If (cfgMapItem.ItemType.Equals("DataSet")) Then
				Dim cfgItem As ConfigMapItemDataSet = cfgMapItem


				Dim curData As CurrentData = DataSetServices.CurrentData(cfgItem.DataSetID)
				Dim status As Global.DortaTra.DataStructures.Alarming.CurrentStatus = AlarmServices.DataSetStatuses(cfgItem.DataSetID)
				' Both current data and an alarm status are required; otherwise the item keeps its
				' previous appearance.
				If (curData IsNot Nothing) AndAlso (status IsNot Nothing) Then

					' Update the annotation.
					Me.DataSetServices_ChangedCurrentDataUnits(Me,
																										 New EventArgsCurrentData(curData))

					' Update the alarm spotlight.
					If (curData.HasDataPoint) Then
						' With a data point, the alarm status decides the colors, and any status
						' ordered above Normal raises the spotlight.
						clrColors = status.AlarmStatus.Colors
						bWarning = status.AlarmStatus.CompareTo(AlarmStatuses.Normal) > 0
					Else
						' Without a data point, the collection status decides the colors, and only
						' a failed collection raises the spotlight.
						clrColors = curData.StatusColors
						bWarning = curData.HasDataCollectionFailed
					End If

					' Change the border status color.
					Me.UpdateMapItemColors(cfgItem, clrColors, bWarning)
				End If
			ElseIf (cfgMapItem.ItemType.Equals("Instrument")) Then
				Dim cfgItem As ConfigMapItemInstrument = cfgMapItem

				' Get the current status.
				Dim cfgStatus As CurrentRealTimeInstrumentStatus = StatusServices.RealTimeInstrumentStatuses.GetByInstrumentContactID(cfgItem.InstrumentContactID)
				' The label lists the configured name, the current instrument's name, the driver
				' message and any errors, each on its own line.
				If (cfgStatus IsNot Nothing) Then
					' Update the annotation.
					sMessage = cfgItem.Name
					If (cfgStatus.CurrentInstrument IsNot Nothing) Then
						sMessage &= Environment.NewLine & cfgStatus.CurrentInstrument.Name
					End If
					' DriverMessage is read without a Nothing check, so the status must supply a
					' string.
					If cfgStatus.DriverMessage.Length > 0 Then
						sMessage &= Environment.NewLine & cfgStatus.DriverMessage
					End If
					If (cfgStatus.ErrorMessages.Count > 0) Then
						sMessage &= Environment.NewLine & cfgStatus.ErrorMessages.ToString(Environment.NewLine)
					End If
					Me.UpdateMapItemAnnotation(cfgItem, sMessage)

					' Get the status colors.
					clrColors = cfgStatus.StatusColors
					' Errors, a fault, or an alarm status above Normal each turn the spotlight on.
					If (cfgStatus.ErrorMessages.Count > 0) OrElse (cfgStatus.AlarmStatus.InFault) OrElse
						 (cfgStatus.AlarmStatus.CompareTo(AlarmStatuses.Normal) > 0) Then
						bWarning = True
					End If

					' Update the colors.
					Me.UpdateMapItemColors(cfgItem, clrColors, bWarning)
				Else
					' With no status found, the item is labelled Deleted, gets shutdown colors and
					' loses any spotlight.
					sMessage = cfgItem.Name & Environment.NewLine & "Deleted"
					clrColors = StateTypes.Shutdown.StatusColors
					bWarning = False
					Me.UpdateMapItemAnnotation(cfgItem, sMessage)
					Me.UpdateMapItemColors(cfgItem, clrColors, bWarning)
				End If
			ElseIf (cfgMapItem.ItemType.Equals("AlarmGroup")) Then
				Dim cfgItem As ConfigMapItemAlarmGroup = cfgMapItem

				' Get the current status.
				Dim cfgStatus As CurrentAlarmGroupStatus = StatusServices.AlarmGroupStatuses.GetByAlarmGroupID(cfgItem.AlarmGroupID)
				If (cfgStatus IsNot Nothing) Then
					' Update the annotation.
					sMessage = cfgItem.Name & Environment.NewLine & cfgStatus.StatusMessage
					If (cfgStatus.ErrorMessages.Count > 0) Then
						sMessage &= Environment.NewLine & cfgStatus.ErrorMessages.ToString(Environment.NewLine)
					End If
					' The alarm group icon is refreshed next, since its image reflects the same
					' status.
					Me.UpdateMapItemAnnotation(cfgItem, sMessage)

					' Update the icon.
					Me.UpdateMapItemImage(cfgItem)

					' Get the status colors.
					clrColors = cfgStatus.StatusColors
					' The same warning rule as for instruments: a fault, errors, or a status above
					' Normal.
					If (cfgStatus.AlarmStatus.InFault) OrElse (cfgStatus.ErrorMessages.Count > 0) OrElse
						 (cfgStatus.AlarmStatus.CompareTo(AlarmStatuses.Normal) > 0) Then
						bWarning = True
					End If

					'Update the colors.
					Me.UpdateMapItemColors(cfgItem, clrColors, bWarning)

				Else
					sMessage = cfgItem.Name & Environment.NewLine & "Deleted"
					clrColors = StateTypes.Shutdown.StatusColors
					bWarning = False
					Me.UpdateMapItemAnnotation(cfgItem, sMessage)
					Me.UpdateMapItemColors(cfgItem, clrColors, bWarning)
				End If
			End If
		End Sub

		''' <summary>
		''' Replaces the icon of an instrument or alarm group node with the image that matches its
		''' current status; other item types keep their icon.
		''' </summary>
		Private Sub UpdateMapItemImage(ByVal cfgMapItem As ConfigMapItem)
			If (Me.m_ctrlMap Is Nothing) OrElse (cfgMapItem Is Nothing) Then
				Return
			End If

			' Find the corresponding item node.
			Dim ctrlNode As PNode = Me.GetMapNodeByTag(Me.m_ctrlMap.Layer.AllNodes,
																								 MapNodeTagType.MapItem,
																								 cfgMapItem)
			If TypeOf ctrlNode Is PImage Then
				Dim ctrlItem As PImage = ctrlNode
				If cfgMapItem.ItemType.Equals("Instrument") Then
					Dim cfgItem As ConfigMapItemInstrument = cfgMapItem

					' Set the expected image.
					ctrlItem.Image = Me.GetInstrumentImageFor(cfgItem)
				ElseIf cfgMapItem.ItemType.Equals("AlarmGroup") Then
					Dim cfgItem As ConfigMapItemAlarmGroup = cfgMapItem

					' Set the expected image.
					ctrlItem.Image = Me.GetAlarmGroupImageFor(cfgItem)
				End If
			End If
		End Sub

		''' <summary>
		''' Looks up the image for the current instrument model, falling back to the generic
		''' 48-pixel instrument image when there is no status, no current instrument, or a looked-up
		''' index of 0.
		''' </summary>
		Private Function GetInstrumentImageFor(ByVal cfgMapItemInstrument As ConfigMapItemInstrument) As Image
			Dim iImage As Int32

			If (cfgMapItemInstrument IsNot Nothing) Then
				Dim cfgInstrument As CurrentRealTimeInstrumentStatus = StatusServices.RealTimeInstrumentStatuses.GetByInstrumentContactID(cfgMapItemInstrument.InstrumentContactID)

				If (cfgInstrument IsNot Nothing) AndAlso (cfgInstrument.CurrentInstrument IsNot Nothing) Then
					iImage = Global.DortaTra.WinForms.ImageLists.Instruments.GetImageIndexFrom(cfgInstrument.CurrentInstrument.Model)
					If (iImage <> 0) Then
						Return Global.DortaTra.WinForms.ImageLists.Instruments.ImageList_48x48.Images(iImage)
					End If
				End If
			End If

			Return Images.InstrumentGeneric_48x48
		End Function

		''' <summary>
		''' Index 0 is used when item data is disabled or no status exists, the fixed index 4 when
		''' the status has error messages, and otherwise the index mapped from the alarm status.
		''' </summary>
		Private Function GetAlarmGroupImageFor(ByVal cfgAlarmGroupItem As ConfigMapItemAlarmGroup) As Image
			Dim cfgAlarmGroupStatus As CurrentAlarmGroupStatus
			Dim iImage As Int32 = 0

			If (Me.m_bAllowItemData) AndAlso (cfgAlarmGroupItem IsNot Nothing) Then
				cfgAlarmGroupStatus = StatusServices.AlarmGroupStatuses.GetByAlarmGroupID(cfgAlarmGroupItem.AlarmGroupID)
				If (cfgAlarmGroupStatus IsNot Nothing) Then
					If (cfgAlarmGroupStatus.ErrorMessages.Count > 0) Then
						iImage = 4
					Else
						iImage = Global.DortaTra.WinForms.ImageLists.AlarmGroups.GetImageIndexFor(cfgAlarmGroupStatus.AlarmStatus)
					End If
				End If
			End If

			Return Global.DortaTra.WinForms.ImageLists.AlarmGroups.ImageList_32x32.Images(iImage)
		End Function

		''' <summary>
		''' Linear search returning the first node in list order whose tag has the given role. A
		''' Nothing item matches only tags without a config, which is how the background is found;
		''' otherwise configs are matched by ID with Equals, so a different instance with the same
		''' ID also matches.
		''' </summary>
		Private Function GetMapNodeByTag(ByVal colNodes As PNodeList,
																		 ByVal typeNode As MapNodeTagType,
																		 ByVal cfgMapItem As ConfigMapItem) As PNode
			If (colNodes Is Nothing) Then
				Return Nothing
			End If

			For Each ctrlNode As PNode In colNodes
				If (ctrlNode IsNot Nothing) AndAlso (TypeOf ctrlNode.Tag Is MapNodeTag) Then
					Dim cfgTag As MapNodeTag = CType(ctrlNode.Tag, MapNodeTag)

					If (cfgTag.Type = typeNode) Then
						If (cfgMapItem Is Nothing) Then
							If (cfgTag.Config Is Nothing) Then
								Return ctrlNode
							End If
						Else
							If (cfgTag.Config IsNot Nothing) Then
								If (cfgMapItem.ID.Equals(cfgTag.Config.ID)) Then
									Return ctrlNode
								End If
							End If
						End If
					End If
				End If
			Next
			Return Nothing
		End Function

#End Region

	End Class

End Namespace
