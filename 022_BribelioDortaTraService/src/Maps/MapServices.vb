Imports DortaTra.Core
Imports DortaTra.Database.Database
Imports DortaTra.DataStructures.Statuses
Imports DortaTra.Database.Statuses

Namespace Maps

    Public Class MapServices

#Region "Events"

        Public Shared Event AddedMap As EventHandler(Of EventArgsConfigMap)
        Public Shared Event ModifiedMap As EventHandler(Of EventArgsConfigMap)
        Public Shared Event RemovedMap As EventHandler(Of EventArgsConfigMap)

        Private Shared WithEvents m_colMaps As ConfigMapCollection

#End Region

#Region "Constructors"

        Private Sub New()

        End Sub

        Shared Sub New()

            '' init the map collection
            m_colMaps = New ConfigMapCollection

            ''
            '' subscribe to events
            ''
            AddHandler StatusServices.RemovedAlarmGroupStatus, AddressOf StatusServices_RemovedAlarmGroupStatus
            AddHandler StatusServices.RemovedRealTimeInstrumentStatus, AddressOf StatusServices_RemovedRealTimeInstrumentStatus
            AddHandler UserServices.ModifiedUser, AddressOf UserServices_ModifiedUser
            AddHandler UserServices.RemovedUser, AddressOf UserServices_RemovedUser

        End Sub

#End Region

#Region "Init Functions"

        Public Shared Sub Init()

            '' reset the map collection
            m_colMaps = New ConfigMapCollection

            ' Loaded maps are gathered in this local collection, not in m_colMaps. The AddingItem
            ' handler is bound only to the object held by the WithEvents field, so rows read here
            ' are not inserted into the database again.
            Dim colNewMaps As ConfigMapCollection
            Dim cfgMapNew As ConfigMap

            Dim reader As IDataReader = Nothing
            Dim sSql As String

            '' select all the records from the databse
            sSql = "SELECT id, owner_id, is_public, name, " & _
                   "map_type, background_file " &
                   "FROM map ORDER BY name"
            reader = DB.Main.SqlSelect(sSql)

            If reader IsNot Nothing Then

                '' init new system collection 
                colNewMaps = New ConfigMapCollection

                '' empty the current collection
                If colNewMaps IsNot Nothing Then

                    '' read all the records and build new system state collection
                    While reader.Read

                        '' create a new instance
                        cfgMapNew = New ConfigMap

                        '' add it to the new collection if it was properly created
                        If cfgMapNew IsNot Nothing Then

                            '' set its properties
                            cfgMapNew.MapID = reader.GetInt32(0)
                            cfgMapNew.OwnerID = reader.GetInt32(1)
                            ' is_public is read as a byte where any nonzero value means public.
                            cfgMapNew.IsPublic = (reader.GetByte(2) <> 0)
                            cfgMapNew.Name = reader.GetString(3)
                            ' LoadMapItems clears and refills the map's item collection from
                            ' map_item. A map whose items fail to load is still added, with
                            ' whatever items were read.
                            cfgMapNew.MapType = New MapType(reader.GetString(4))
                            cfgMapNew.BackgroundFileName = reader.GetString(5).Trim

                            '' get all its items
                            LoadMapItems(cfgMapNew)

                            '' not a new map anymore
                            cfgMapNew.IsNew = False
                            ' Both flags are cleared so a later save treats the map and its loaded
                            ' state as already stored.
                            cfgMapNew.WasModified = False

                            '' add the new map to the collection
                            colNewMaps.Add(cfgMapNew)

                        End If

                    End While

                End If

                '' close the reader
                reader.Close()
                reader.Dispose()

                '' set the maps collection
                m_colMaps = colNewMaps

            End If

        End Sub

#End Region

#Region "Update Functions"

        ''' <summary>
        ''' Saves a map that is already in Items. It returns False when the ID is not in the
        ''' collection or when the map row update affects no rows. In both cases items are left
        ''' unsaved and ModifiedMap is not raised. The UPDATE does not include map_type.
        ''' </summary>
        Public Shared Function Update(ByVal iMapID As Integer) As Boolean

            Dim cfgMapToUpdate As ConfigMap
            Dim sbSql As Text.StringBuilder

            '' get the map to update from the collection
            cfgMapToUpdate = m_colMaps(iMapID)

            If cfgMapToUpdate Is Nothing Then
                Return False
            End If

            '' update map itself first
            sbSql = New Text.StringBuilder
            sbSql.Append("UPDATE map SET ")
            sbSql.Append("owner_id = " & cfgMapToUpdate.OwnerID.ToString & ", ")
            sbSql.Append("is_public = " & DB.Main.Convert.BoolToSql(cfgMapToUpdate.IsPublic) & ", ")
            sbSql.Append("name = " & DB.Main.Convert.StringToSql(cfgMapToUpdate.Name) & ", ")
            sbSql.Append("background_file = " & DB.Main.Convert.StringToSql(cfgMapToUpdate.BackgroundFileName) & " ")
            sbSql.Append("WHERE id = " & cfgMapToUpdate.MapID.ToString)

            If DB.Main.SqlExecute(sbSql.ToString) <= 0 Then
                Return False
            End If

            '' update all the map's items
            UpdateMapItems(cfgMapToUpdate)

            '' item is no longer new
            cfgMapToUpdate.IsNew = False
            cfgMapToUpdate.WasModified = False

            '' raise modified event
            RaiseEvent ModifiedMap(Nothing, New EventArgsConfigMap(cfgMapToUpdate))

            Return True

        End Function

#End Region

#Region "Collections"

        Public Shared ReadOnly Property Items() As ConfigMapCollection
            Get
                Return m_colMaps
            End Get
        End Property

#End Region

#Region "Unique Map Name Functions"

        ''' <summary>
        ''' Returns "owner full name: map name", for example "Admin: Lobby" for the map Lobby owned
        ''' by a user whose NameFull is Admin. It returns an empty string when the map is Nothing.
        ''' </summary>
        Public Shared Function BuildUniqueName(ByVal cfgMap As ConfigMap) As String
            If cfgMap Is Nothing Then Return String.Empty
            Return BuildUniqueName(cfgMap.Name, cfgMap.OwnerID)
        End Function
        Public Shared Function BuildUniqueName(ByVal sMapName As String, ByVal iOwnerID As Integer) As String

            Dim cfgUserOwner As ConfigUser

            '' make sure we have both a owner name and map name to uniquedly qualify the map
            cfgUserOwner = UserServices.Items.Item(iOwnerID)
            ' An empty result means the owner is not in UserServices.Items, the map name is
            ' Nothing or empty, or the owner's full name is empty.
            If cfgUserOwner Is Nothing Then Return String.Empty
            If sMapName Is Nothing Then Return String.Empty
            If (sMapName.Length <= 0) OrElse (cfgUserOwner.NameFull.Length <= 0) Then Return String.Empty

            '' build unique name
            Return cfgUserOwner.NameFull & ": " & sMapName

        End Function
        ''' <summary>
        ''' The comparison ignores case, so "Admin: Lobby" and "admin: LOBBY" count as a clash. Pass
        ''' the map's own ID as iIgnoreMapID when renaming, so the map does not clash with itself.
        ''' </summary>
        Public Shared Function IsNameUnique(ByVal sMapName As String, ByVal iOwnerID As Integer, ByVal iIgnoreMapID As Integer) As Boolean

            Dim sStringToTest As String
            Dim cfgMap As ConfigMap

            '' build unique name
            sStringToTest = BuildUniqueName(sMapName, iOwnerID).ToLower

            '' look and see if there is an existing map with the same owner and name
            For Each cfgMap In Items

                If cfgMap Is Nothing Then Continue For
                If iIgnoreMapID = cfgMap.MapID Then Continue For

                '' compare names
                If BuildUniqueName(cfgMap).ToLower.Equals(sStringToTest) Then
                    Return False
                End If

            Next

            '' no other map fits the my criteria
            Return True

        End Function

#End Region
        ''' <summary>
        ''' Logs each difference between two copies of the same map, matched by MapID. Nothing is
        ''' logged when either copy is Nothing, when the IDs differ, when either owner is unknown,
        ''' or when the new unique name is empty. Every message names the map by its new owner and
        ''' new name.
        ''' </summary>
        Public Shared Sub LogChanges(ByVal cfgMapNew As ConfigMap, ByVal cfgMapOld As ConfigMap)

            Const LogType As LogEntryType = LogEntryType.Modify
            Dim sLogMessage As String

            Dim cfgUserOwnerNew As ConfigUser
            Dim cfgUserOwnerOld As ConfigUser

            Dim cfgItemNew As ConfigMapItem
            Dim cfgItemOld As ConfigMapItem

            Dim sOwnerAndMap As String

            '' verify we have both configs
            If cfgMapNew Is Nothing OrElse cfgMapOld Is Nothing Then Return

            '' make sure the same obejct from memory
            If cfgMapNew.MapID <> cfgMapOld.MapID Then Return

            '' init the owner objects
            cfgUserOwnerNew = UserServices.Items().Item(cfgMapNew.OwnerID)
            cfgUserOwnerOld = UserServices.Items().Item(cfgMapOld.OwnerID)

            '' these should have been verified at an earlier step, but check any-way
            If cfgUserOwnerNew Is Nothing OrElse cfgUserOwnerOld Is Nothing Then Return

            '' get the current unique map name
            sOwnerAndMap = BuildUniqueName(cfgMapNew)

            '' make sure we have a owner and map to log
            If sOwnerAndMap.Length <= 0 Then Return

            '' Map Name Change
            If Not cfgMapNew.Name.Equals(cfgMapOld.Name) Then
                sLogMessage = String.Format(Strings.LogMapNameChanged, _
                                            BuildUniqueName(cfgMapOld), _
                                            sOwnerAndMap)
                LogServices.Write(LogType, sLogMessage, False)
            End If

            '' Owner name change
            If cfgMapNew.OwnerID <> cfgMapOld.OwnerID Then
                sLogMessage = String.Format(Strings.LogMapOwnerChanged, _
                                            cfgUserOwnerOld.NameFull, cfgUserOwnerNew.NameFull, _
                                            sOwnerAndMap)
                LogServices.Write(LogType, sLogMessage, False)
            End If

            '' Public vis level chnages
            If cfgMapNew.IsPublic <> cfgMapOld.IsPublic Then
                sLogMessage = String.Format(Strings.LogMapPublicAccessChanged, _
                                            Eval.IIf(cfgMapNew.IsPublic, 1, -1), _
                                            sOwnerAndMap)
                LogServices.Write(LogType, sLogMessage, False)
            End If

            '' background file name
            If Not cfgMapNew.BackgroundFileName.Equals(cfgMapOld.BackgroundFileName) Then
                sLogMessage = String.Format(Strings.LogMapBackgroundChanged, _
                                            Eval.IIf(cfgMapOld.BackgroundFileName.Length > 0, cfgMapOld.BackgroundFileName, Strings.MapBackgroundBlank), _
                                            Eval.IIf(cfgMapNew.BackgroundFileName.Length > 0, cfgMapNew.BackgroundFileName, Strings.MapBackgroundBlank), _
                                            sOwnerAndMap)
                LogServices.Write(LogType, sLogMessage, False)
            End If

            '' make sure we have a map configs and its collection of items
            If cfgMapNew.Items Is Nothing OrElse cfgMapOld.Items Is Nothing Then Return

            '' Added items
            For Each cfgItemNew In cfgMapNew.Items
                If cfgItemNew Is Nothing Then Continue For

                '' make sure the old one was not found in the list
                If cfgMapOld.Items.Contains(cfgItemNew.ID) Then Continue For
                cfgItemNew.LogAdd(sOwnerAndMap)
            Next

            '' Modified items
            For Each cfgItemNew In cfgMapNew.Items
                If cfgItemNew Is Nothing Then Continue For

                '' get the object from the list
                cfgItemOld = cfgMapOld.Items.Item(cfgItemNew.ID)

                '' make sure the we found the older one
                If (cfgItemOld Is Nothing) Then Continue For
                cfgItemNew.LogChanges(sOwnerAndMap, cfgItemOld)
            Next

            '' Removed items
            For Each cfgItemOld In cfgMapOld.Items
                If cfgItemOld Is Nothing Then Continue For

                '' make sure the new one was not found in the list
                If cfgMapNew.Items.Contains(cfgItemOld.ID) Then Continue For
                cfgItemOld.LogRemove(sOwnerAndMap)
            Next

        End Sub

#Region "Private Helper Funtions"

        ''' <summary>
        ''' Replaces the map's items with the map_item rows for its MapID. It returns False when the
        ''' map, its item collection or the reader is Nothing. In that case the map is left
        ''' unchanged, except that Items has already been cleared if the failure is the reader.
        ''' </summary>
        Private Shared Function LoadMapItems(ByVal cfgMap As ConfigMap) As Boolean

            Dim colOldItems As ConfigMapItemCollection
            Dim cfgMapItemNew As ConfigMapItem

            Dim reader As IDataReader = Nothing
            Dim sSql As String

            '' init the map item collection
            colOldItems = New ConfigMapItemCollection

            '' make sure the map config object is not nothing
            If cfgMap Is Nothing Then Return False

            '' make sure the map item colleciton is not nothing
            If cfgMap.Items Is Nothing Then Return False

            '' keep the current items, then empty the map collection
            colOldItems.CopyFrom(cfgMap.Items)
            cfgMap.Items.Clear()

            '' select all the records from the databse
            sSql = "SELECT id, item_type, x, y, width, height, param1, param2 " & _
                   "FROM map_item " & _
                   "WHERE map_id = " & cfgMap.MapID.ToString
            reader = DB.Main.SqlSelect(sSql)

            If reader Is Nothing Then Return False

            '' read all the records and build the collection of items in the map map
            While reader.Read
                Try

                    '' create a new instance based on the type of map item it is
                    Select Case reader.GetString(1)

                        '' data set
                        Case "DataSet"
                            cfgMapItemNew = New ConfigMapItemDataSet(Integer.Parse(reader.GetString(6)))

                            '' alarm group
                        Case "AlarmGroup"
                            cfgMapItemNew = New ConfigMapItemAlarmGroup(Integer.Parse(reader.GetString(6)))

                            '' instrument
                        Case "Instrument"
                            cfgMapItemNew = New ConfigMapItemInstrument(Integer.Parse(reader.GetString(6)))

                            '' web cam
                        Case "WebCam"
                            cfgMapItemNew = New ConfigMapItemWebCam(reader.GetString(6), reader.GetString(7))

                            '' unkown
                        Case Else
                            Continue While
                    End Select

                    '' assign the properties that were read in
                    cfgMapItemNew.ID = New Guid(reader.GetString(0))
                    cfgMapItemNew.PositionX = reader.GetDouble(2)
                    cfgMapItemNew.PositionY = reader.GetDouble(3)
                    cfgMapItemNew.Width = reader.GetDouble(4)
                    cfgMapItemNew.Height = reader.GetDouble(5)
                    cfgMapItemNew.IsNew = False
                    cfgMapItemNew.WasModified = False

                    '' add it to the collection parent
                    cfgMap.Items.Add(cfgMapItemNew)

                Catch ex As Exception
                    DiagnosticServices.Log(ex)
                End Try

            End While

            '' close the reader
            reader.Close()
            reader.Dispose()

            '' delete all those items that are in the old collection but not in the new one
            For Each cfgMapItemNew In cfgMap.Items
                colOldItems.Remove(cfgMapItemNew.ID)
            Next
            DeleteMapItems(colOldItems)

            Return True

        End Function
        ''' <summary>
        ''' Writes the map's items. It first deletes removed items, then inserts new items and
        ''' updates the modified ones. Unmodified existing items cause no SQL. SqlExecute results
        ''' are not checked.
        ''' </summary>
        Private Shared Function UpdateMapItems(ByVal cfgMap As ConfigMap) As Boolean

            Dim cfgMapItem As ConfigMapItem
            Dim sbSql As Text.StringBuilder

            '' make sure the map config object is not nothing
            If cfgMap Is Nothing Then Return False

            '' make sure the map item colleciton is not nothing
            If cfgMap.Items Is Nothing Then Return False

            '' delete anything that has been removed from the database
            If cfgMap.RemovedItems IsNot Nothing Then
                DeleteMapItems(cfgMap.RemovedItems)
                ' RemovedItems is cleared so the same rows are not deleted again on the next save.
                cfgMap.RemovedItems.Clear()
            End If

            '' insert and update all the items
            For Each cfgMapItem In cfgMap.Items

                If cfgMapItem Is Nothing Then Continue For

                If cfgMapItem.IsNew Then

                    '' insert an item into the database
                    sbSql = New Text.StringBuilder
                    sbSql.Append("INSERT INTO map_item ")
                    sbSql.Append("(id, map_id, item_type, x, y, width, height, param1, param2) ")
                    sbSql.Append("VALUES (")
                    sbSql.Append(DB.Main.Convert.StringToSql(cfgMapItem.ID.ToString()) & ", ")
                    ' The insert uses the item's own MapID, not cfgMap.MapID.
                    sbSql.Append(cfgMapItem.MapID.ToString() & ", ")
                    sbSql.Append(DB.Main.Convert.StringToSql(cfgMapItem.ItemType()) & ", ")
                    sbSql.Append(DB.Main.Convert.FloatToSql(cfgMapItem.PositionX) & ", ")
                    sbSql.Append(DB.Main.Convert.FloatToSql(cfgMapItem.PositionY) & ", ")
                    sbSql.Append(DB.Main.Convert.FloatToSql(cfgMapItem.Width) & ", ")
                    sbSql.Append(DB.Main.Convert.FloatToSql(cfgMapItem.Height) & ", ")
                    sbSql.Append(DB.Main.Convert.StringToSql(cfgMapItem.GetParam1) & ", ")
                    sbSql.Append(DB.Main.Convert.StringToSql(cfgMapItem.GetParam2) & ")")
                    DB.Main.SqlExecute(sbSql.ToString())

                Else
                    '' update a item in the database, only run the update if the item was modified
                    If cfgMapItem.WasModified Then

                        sbSql = New Text.StringBuilder
                        sbSql.Append("UPDATE map_item SET ")
                        sbSql.Append("item_type = " & DB.Main.Convert.StringToSql(cfgMapItem.ItemType()) & ", ")
                        sbSql.Append("x = " & DB.Main.Convert.FloatToSql(cfgMapItem.PositionX) & ", ")
                        sbSql.Append("y = " & DB.Main.Convert.FloatToSql(cfgMapItem.PositionY) & ", ")
                        sbSql.Append("width = " & DB.Main.Convert.FloatToSql(cfgMapItem.Width) & ", ")
                        sbSql.Append("height = " & DB.Main.Convert.FloatToSql(cfgMapItem.Height) & ", ")
                        sbSql.Append("param1 = " & DB.Main.Convert.StringToSql(cfgMapItem.GetParam1) & ", ")
                        sbSql.Append("param2 = " & DB.Main.Convert.StringToSql(cfgMapItem.GetParam2) & " ")
                        sbSql.Append("WHERE id = " & DB.Main.Convert.StringToSql(cfgMapItem.ID.ToString))
                        DB.Main.SqlExecute(sbSql.ToString())

                    End If

                End If

                '' no longer new and not modified since the database was updated
                cfgMapItem.IsNew = False
                cfgMapItem.WasModified = False

            Next

            Return True

        End Function
        ''' <summary>
        ''' Deletes each item by its ID, one statement per item. A Nothing collection or a Nothing
        ''' entry is ignored.
        ''' </summary>
        Private Shared Sub DeleteMapItems(ByVal colMapItems As ConfigMapItemCollection)
            If colMapItems Is Nothing Then Return

            '' delete each item one at a time
            For Each cfgMapItem As ConfigMapItem In colMapItems
                DeleteMapItem(cfgMapItem)
            Next
        End Sub
        Private Shared Sub DeleteMapItem(ByVal cfgMapItem As ConfigMapItem)

            Dim sSql As String

            '' if the input is nothing then bail
            If cfgMapItem Is Nothing Then Return

            '' delete the map item from the database
            sSql = "DELETE FROM map_item " & _
                   "WHERE id = " & DB.Main.Convert.StringToSql(cfgMapItem.ID.ToString())
            DB.Main.SqlExecute(sSql)

        End Sub

#End Region

#Region "Map Collection Event Handlers"

        ''' <summary>
        ''' Inserts the map row and its items. If the insert affects no rows, the map keeps its
        ''' current ID and flags, and its items are not written.
        ''' </summary>
        Private Shared Sub m_colMaps_AddingItem(ByVal sender As Object, ByVal e As EventArgsConfigMap) Handles m_colMaps.AddingItem

            Dim cfgMap As ConfigMap
            Dim sbSql As Text.StringBuilder
            Dim sSql As String
            Dim reader As IDataReader = Nothing

            '' make sure I have something to add
            If e Is Nothing Then Exit Sub
            cfgMap = e.Map
            If cfgMap Is Nothing Then Exit Sub

            '' create an insert into the database 
            sbSql = New Text.StringBuilder
            sbSql.Append("INSERT INTO map ")
            sbSql.Append("(owner_id, is_public, name, map_type, background_file) ")
            sbSql.Append("VALUES (")
            sbSql.Append(cfgMap.OwnerID.ToString() & ", ")
            sbSql.Append(DB.Main.Convert.BoolToSql(cfgMap.IsPublic) & ", ")
            sbSql.Append(DB.Main.Convert.StringToSql(cfgMap.Name) & ", ")
            sbSql.Append(DB.Main.Convert.StringToSql(cfgMap.MapType.Type) & ", ")
            sbSql.Append(DB.Main.Convert.StringToSql(cfgMap.BackgroundFileName) & ")")

            '' stop if nothing was inserted
            If DB.Main.SqlExecute(sbSql.ToString()) <= 0 Then
                Exit Sub
            End If

            '' get the new IDs 
            sSql = "SELECT id FROM map " & _
                   "WHERE owner_id = " & cfgMap.OwnerID.ToString & " " & _
                   "AND name = " & DB.Main.Convert.StringToSql(cfgMap.Name)
            reader = DB.Main.SqlSelect(sSql)
            If reader IsNot Nothing Then

                '' read the id of the new map
                If reader.Read Then

                    '' set the ID's of the map and its items
                    cfgMap.MapID = reader.GetInt32(0)

                End If

                '' close the reader
                reader.Close()
                reader.Dispose()

            End If

            '' add all the map items to the database
            UpdateMapItems(cfgMap)

            '' item is no longer new
            cfgMap.IsNew = False
            cfgMap.WasModified = False

        End Sub
        Private Shared Sub m_colMaps_AddedItem(ByVal sender As Object, ByVal e As EventArgsConfigMap) Handles m_colMaps.AddedItem
            RaiseEvent AddedMap(Nothing, e)
        End Sub
        ''' <summary>
        ''' The map row and all its map_item rows are deleted by MapID. RemovedMap is raised
        ''' whatever the statements return.
        ''' </summary>
        Private Shared Sub m_colMaps_RemovedItem(ByVal sender As Object, ByVal e As EventArgsConfigMap) Handles m_colMaps.RemovedItem

            Dim cfgMap As ConfigMap
            Dim sbSql As Text.StringBuilder
            Dim sSql As String

            '' make sure I have something to remove
            If e Is Nothing Then Exit Sub
            cfgMap = e.Map
            If cfgMap Is Nothing Then Exit Sub

            '' delete the map itself from the database
            sbSql = New Text.StringBuilder
            sbSql.Append("DELETE FROM map ")
            sbSql.Append("WHERE id = " & cfgMap.MapID.ToString)
            sSql = sbSql.ToString
            DB.Main.SqlExecute(sSql)

            '' delete all the items
            sbSql = New Text.StringBuilder
            sbSql.Append("DELETE FROM map_item ")
            sbSql.Append("WHERE map_id = " & cfgMap.MapID.ToString)
            sSql = sbSql.ToString
            DB.Main.SqlExecute(sSql)

            '' raise the removed event
            RaiseEvent RemovedMap(Nothing, e)

        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' Affected maps are collected during the scan and saved afterwards, so each map is updated
        ''' once after Items has been fully walked. GetFromCollection returns one item, so only one
        ''' matching alarm group is removed per map per event.
        ''' </summary>
        Private Shared Sub StatusServices_RemovedAlarmGroupStatus(ByVal sender As Object, ByVal e As EventArgsCurrentCompositeStateStatus(Of CurrentAlarmGroupStatus))

            '' init a new collection of maps that are going to be affected
            Dim colMapsAffected As New ConfigMapCollection
            Dim cfgMapItemAlarmGroup As ConfigMapItem
            Dim cfgMap As ConfigMap

            '' bail if there is no current status
            If e Is Nothing OrElse e.Status Is Nothing Then Exit Sub

            '' go through every single map that has the alarm group on it, and remove it
            For Each cfgMap In Items

                '' get the alarm group item object from the map
                cfgMapItemAlarmGroup = ConfigMapItemAlarmGroup.GetFromCollection(cfgMap.Items, e.Status.AlarmGroupID)

                '' if the map has the alarm group then remove it
                If cfgMapItemAlarmGroup IsNot Nothing Then

                    '' remove item from map
                    cfgMap.Items().Remove(cfgMapItemAlarmGroup.ID)

                    '' add map to affected list
                    colMapsAffected.Add(cfgMap)

                End If

            Next

            '' update each map that was affected by removing the items
            For Each cfgMap In colMapsAffected
                Update(cfgMap.MapID)
            Next

        End Sub
        Private Shared Sub StatusServices_RemovedRealTimeInstrumentStatus(ByVal sender As Object, ByVal e As EventArgsCurrentCompositeStateStatus(Of CurrentRealTimeInstrumentStatus))

            '' init a new collection of maps that are going to be affected
            Dim colMapsAffected As New ConfigMapCollection
            Dim cfgMapItemInstrument As ConfigMapItem
            Dim cfgMap As ConfigMap

            '' bail if there is no current status
            If e Is Nothing OrElse e.Status Is Nothing Then Exit Sub

            '' go through every single map that has the instrument on it, and remove it
            For Each cfgMap In Items

                '' get the instrument item object from the map
                cfgMapItemInstrument = ConfigMapItemInstrument.GetFromCollection(cfgMap.Items, e.Status.InstrumentContactID)

                '' if the map has the instrument then remove it
                If cfgMapItemInstrument IsNot Nothing Then

                    '' remove iten from map
                    cfgMap.Items().Remove(cfgMapItemInstrument.ID)

                    '' add map to affected list
                    colMapsAffected.Add(cfgMap)

                End If

            Next

            '' update each map that was affected by removing the items
            For Each cfgMap In colMapsAffected
                Update(cfgMap.MapID)
            Next

        End Sub
        ''' <summary>
        ''' ModifiedMap is raised for every map, not only the user's own maps, so listeners can
        ''' rebuild owner-qualified names. No database write happens here.
        ''' </summary>
        Private Shared Sub UserServices_ModifiedUser(ByVal sender As Object, ByVal e As EventArgsUser)

            Dim cfgMap As ConfigMap

            '' make sure the user is not nothing
            If e Is Nothing OrElse e.User Is Nothing Then Exit Sub

            '' raise modified event on every single map to update owner name
            For Each cfgMap In Items
                If cfgMap Is Nothing Then Continue For
                RaiseEvent ModifiedMap(Nothing, New EventArgsConfigMap(cfgMap))
            Next

        End Sub
        ''' <summary>
        ''' Maps owned by the removed user are taken out of Items by owner ID.
        ''' </summary>
        Private Shared Sub UserServices_RemovedUser(ByVal sender As Object, ByVal e As EventArgsUser)

            '' make sure the user is not nothing
            If e Is Nothing OrElse e.User Is Nothing Then Exit Sub

            '' remove any maps that are asocciated with this user
            Items.RemoveByOwner(e.User.UserID)

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Wraps a map type string. Equality is an ordinal, case-sensitive comparison of that string.
    ''' </summary>
    Public Structure MapType

#Region "Variables"

        Private m_sType As String

#End Region

#Region "Constructors"

        Public Sub New(ByVal sType As String)
            ' Nothing is stored as an empty string so Equals and Type never see Nothing. A
            ' default-initialized MapType skips this constructor and holds Nothing.
            If sType Is Nothing Then sType = String.Empty
            m_sType = sType
        End Sub

#End Region

#Region "Property"

        Public ReadOnly Property Type() As String
            Get
                Return m_sType
            End Get
        End Property

        ''' <summary>
        ''' Only the 2D type has a display name. Every other type string yields an empty Name and an
        ''' empty ToString.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                If MapTypes.Type2D.Type.Equals(m_sType) Then
                    Return "2D"
                End If
                Return String.Empty
            End Get
        End Property

#End Region

#Region "Methods"

        Public Overrides Function ToString() As String
            Return Name
        End Function
        Public Overloads Function Equals(ByVal typeMap As MapType) As Boolean
            Return m_sType.Equals(typeMap.m_sType)
        End Function
        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If Not TypeOf obj Is MapType Then Return False
            Return Equals(DirectCast(obj, MapType))
        End Function

#End Region

    End Structure

    ''' <summary>
    ''' Registry of the known map types. It currently holds only Type2D, and Collection returns a
    ''' one-element array.
    ''' </summary>
    Public Class MapTypes

#Region "Variables"

        Private Const StringType2D As String = "2D"

#End Region

#Region "Static Types"

        Private Shared s_arrTypes() As MapType

        Public Shared ReadOnly Type2D As MapType

#End Region

#Region "Constructors"

        Private Sub New()

        End Sub

        ''' <summary>
        ''' Type2D must be created before it is stored in the array, otherwise the array slot would
        ''' hold the default MapType.
        ''' </summary>
        Shared Sub New()

            '' 2D
            Type2D = New MapType(StringType2D)

            '' set the array
            ReDim s_arrTypes(0)
            s_arrTypes(0) = Type2D

        End Sub

#End Region

#Region "Collection"

        Public Shared ReadOnly Property Collection() As ICollection
            Get
                Return s_arrTypes
            End Get
        End Property

#End Region

    End Class

End Namespace
