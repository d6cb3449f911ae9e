' Keeps the in-memory collection of data table configurations and mirrors changes to that
' collection into the data_table table. Init replaces the collection with rows read from the
' database. When the collection raises AddingItem or RemovedItem, the handlers below store the
' table's data set list and insert the row, or delete the list and the row. Update writes an
' existing table's fields back, and LogChanges compares two configurations of one table to write
' modification log entries. Shared events report added, modified and removed tables, and the
' static constructor subscribes to user events so that owner changes and removals reach the
' tables.
Imports DortaTra.Core
Imports DortaTra.Database.Database
Imports DortaTra.Database.DataSets

Namespace DataTables
Public Class DataTableServices

#Region "Variables"

    ''' <summary>
    ''' Because the field is WithEvents, the Handles clauses below follow whatever instance it
    ''' holds; Init assigns a new collection, which moves the handlers to that instance. Any
    ''' reference obtained from Items before Init then points at a collection whose events are no
    ''' longer handled.
    ''' </summary>
    Private Shared WithEvents m_colTables As New ConfigDataTableCollection

#End Region

#Region "Events"

    ''' <summary>
    ''' All three events are raised with a Nothing sender, so listeners must take the table from the
    ''' event arguments.
    ''' </summary>
    Public Shared Event AddedDataTable As EventHandler(Of EventArgsDataTable)
    Public Shared Event ModifiedDataTable As EventHandler(Of EventArgsDataTable)
    Public Shared Event RemovedDataTable As EventHandler(Of EventArgsDataTable)

#End Region

#Region "Constructor"

    Private Sub New()
        ' not creatable
    End Sub

    ''' <summary>
    ''' Runs once before the class's shared members are first used, so the user subscriptions exist
    ''' before Init or any other call.
    ''' </summary>
    Shared Sub New()
        AddHandler UserServices.ModifiedUser, AddressOf UserServices_ModifiedUser
        AddHandler UserServices.RemovedUser, AddressOf UserServices_RemovedUser
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Loads every data_table row, sorted by name, into a new collection; call it before reading
    ''' Items, which is otherwise an empty collection.
    ''' </summary>
    Public Shared Sub Init()

        ' init
        m_colTables = New ConfigDataTableCollection

        ' query
        Const s_SQL As String = "SELECT id, owner_id, is_public, name, show_instrument, show_location, show_channel, duration_type, static_start_time, static_end_time, rolling_duration, data_set_list_id FROM data_table ORDER BY name"
        ' If the query returns Nothing, m_colTables keeps the empty collection assigned just
        ' above, so a failed load leaves Items empty rather than holding the previous tables.
        Dim r_data As IDataReader = DatabaseServices.DB.Main.SqlSelect(s_SQL)
        If r_data IsNot Nothing Then
            ' Rows are added to a local collection, not to the WithEvents field, so the AddingItem
            ' handler does not run during loading and no rows are inserted again.
            Dim configuration_tables As New ConfigDataTableCollection
            If configuration_tables IsNot Nothing Then
                While r_data.Read
                    Dim cfgTable As New ConfigDataTable
                    If cfgTable IsNot Nothing Then

                        ' get the data set list and sort the items
                        Dim cfgList As ConfigDataSetList = DataSetListServices.Items.Item(r_data.GetInt32(11))
                        ' When the stored data_set_list_id does not resolve to a known list, the
                        ' table keeps the DataSetList it was constructed with, if any.
                        If cfgList Is Nothing Then cfgList = cfgTable.DataSetList
                        If cfgList IsNot Nothing Then
                            If cfgList.Items IsNot Nothing Then
                                ' Sorting acts on the list object shared with DataSetListServices,
                                ' so its order changes for every holder of that list.
                                cfgList.Items.Sort()
                            End If
                        End If

                        ' load
                        cfgTable.DataTableID = r_data.GetInt32(0)
                        cfgTable.OwnerID = r_data.GetInt32(1)
                        ' The flag columns are read as bytes, and any nonzero value counts as
                        ' true.
                        cfgTable.IsPublic = (r_data.GetByte(2) <> 0)
                        cfgTable.Name = r_data.GetString(3)
                        cfgTable.ShowInstrument = (r_data.GetByte(4) <> 0)
                        cfgTable.ShowLocation = (r_data.GetByte(5) <> 0)
                        cfgTable.ShowChannel = (r_data.GetByte(6) <> 0)
                        ' duration_type holds the enum's numeric value; GetDurationTypeName
                        ' returns an empty string for values other than Static and Rolling.
                        cfgTable.DurationType = CType(r_data.GetByte(7), DurationType)
                        cfgTable.StartTime = r_data.GetDateTime(8)
                        cfgTable.EndTime = r_data.GetDateTime(9)
                        ' rolling_duration is stored in whole seconds; for example, 90061 becomes
                        ' 1 day, 01:01:01.
                        cfgTable.RollingDuration = New TimeSpan(0, 0, r_data.GetInt32(10))
                        cfgTable.DataSetList = cfgList
                        ' Clearing both flags marks a freshly loaded table as already stored and
                        ' unchanged.
                        cfgTable.IsNew = False
                        cfgTable.WasModified = False

                        ' add
                        configuration_tables.Add(cfgTable)

                    End If
                End While
            End If
            ' The reader is closed and disposed before the new collection is swapped in, and only
            ' after the whole result set has been read.
            r_data.Close()
            r_data.Dispose()
            m_colTables = configuration_tables
        End If

    End Sub

    ''' <summary>
    ''' Writes the current fields of a table that is already in Items back to its row. The method
    ''' returns False if the table or its data set list cannot be found, if saving the list throws,
    ''' or if no row is changed. ModifiedDataTable is raised only on success.
    ''' </summary>
    Public Shared Function Update(ByVal iDataTableID As Int32) As Boolean

        Dim cfgTable As ConfigDataTable = m_colTables.Item(iDataTableID)
        If cfgTable Is Nothing Then Return False

        Dim cfgList As ConfigDataSetList = cfgTable.DataSetList
        If cfgList Is Nothing Then Return False

        ' data set list
        Try
            ' The data set list is saved first so data_set_list_id points at a stored list. A
            ' failure here is logged, and the table row is not updated.
            With DataSetListServices.Items
                ' A list unknown to DataSetListServices is added there. A known list is rewritten
                ' only when it is modified or has removed items, so an unchanged list causes no
                ' list write.
                If (.Contains(cfgList.ListID) = False) Then
                    .Add(cfgList)
                ElseIf (cfgList.WasModified OrElse (cfgList.RemovedItems.Count > 0)) Then
                    DataSetListServices.Update(cfgList.ListID)
                End If
            End With
        Catch ex As System.Exception
            Logging.DiagnosticServices.Log(ex)
            Return False
        End Try

        ' execute
        Dim s_SQL As String = "UPDATE data_table SET " &
                              "owner_id = " & cfgTable.OwnerID.ToString & ", " &
                              "is_public = " & DatabaseServices.DB.Main.Convert.BoolToSql(cfgTable.IsPublic) & ", " &
                              "name = " & DatabaseServices.DB.Main.Convert.StringToSql(cfgTable.Name) & ", " &
                              "show_instrument = " & DatabaseServices.DB.Main.Convert.BoolToSql(cfgTable.ShowInstrument) & ", " &
                              "show_location = " & DatabaseServices.DB.Main.Convert.BoolToSql(cfgTable.ShowLocation) & ", " &
                              "show_channel = " & DatabaseServices.DB.Main.Convert.BoolToSql(cfgTable.ShowChannel) & ", " &
                              "duration_type = " & CInt(cfgTable.DurationType).ToString & ", " &
                              "static_start_time = " & DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgTable.StartTime) & ", " &
                              "static_end_time = " & DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgTable.EndTime) & ", " &
                              "rolling_duration = " & CInt(cfgTable.RollingDuration.TotalSeconds).ToString & ", " &
                              "data_set_list_id = " & cfgList.ListID.ToString & " " &
                              "WHERE id = " & cfgTable.DataTableID.ToString
        ' rolling_duration is written as whole seconds, so 1.01:01:01 becomes 90061, which matches
        ' how Init reads it. A result of zero or less means no row with this id was changed; in
        ' that case the method returns False and leaves IsNew and WasModified as they were.
        If DatabaseServices.DB.Main.SqlExecute(s_SQL) <= 0 Then Return False

        ' update
        cfgTable.IsNew = False
        ' The flags are cleared only after the row write has succeeded.
        cfgTable.WasModified = False

        ' raise event
        RaiseEvent ModifiedDataTable(Nothing, New EventArgsDataTable(cfgTable))
        Return True

    End Function

    ''' <summary>
    ''' Returns the live collection; adding or removing through it runs the handlers below, which
    ''' write to the database.
    ''' </summary>
    Public Shared ReadOnly Property Items() As ConfigDataTableCollection
        Get
            Return m_colTables
        End Get
    End Property

    Public Shared Function BuildUniqueName(ByVal cfgTable As ConfigDataTable) As String

        ' A Nothing table gives an empty string, like any other case where no name can be built.
        If cfgTable Is Nothing Then Return String.Empty
        Return BuildUniqueName(cfgTable.Name, cfgTable.OwnerID)

    End Function

    ''' <summary>
    ''' Builds a unique name for a data table
    ''' </summary>
    ''' <param name="sTableName">The name of the data table</param>
    ''' <param name="iOwnerID">The user identification number of the owner of a data table</param>
    ''' <returns>The unique, case-sensitive name of the data table</returns>
    Public Shared Function BuildUniqueName(ByVal sTableName As String, ByVal iOwnerID As Int32) As String

        ' An owner id that no loaded user matches gives an empty string.
        Dim cfgOwner As Security.ConfigUser = UserServices.Items.Item(iOwnerID)
        If cfgOwner Is Nothing Then Return String.Empty
        If sTableName Is Nothing Then Return String.Empty
        ' Joins the owner's full name and the table name; for example, owner "Operator" and table
        ' "Pressure" give "Operator: Pressure". The result is empty if either part is empty.
        If (sTableName.Length > 0) AndAlso (cfgOwner.NameFull.Length > 0) Then
            Return cfgOwner.NameFull & ": " & sTableName
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Indicates whether a data table name is unique
    ''' </summary>
    ''' <param name="sTableName">The name of the data table</param>
    ''' <param name="iOwnerID">The user identification number of the owner of a data table</param>
    ''' <param name="iIgnoreDataTableID">The table to ignore</param>
    ''' <returns>True if no other data table has the same name</returns>
    Public Shared Function IsNameUnique(ByVal sTableName As String, ByVal iOwnerID As Int32, ByVal iIgnoreDataTableID As Int32) As Boolean

        ' get my name
        Dim s_my_name As String = BuildUniqueName(sTableName, iOwnerID).ToLower

        ' compare to the other versions
        For Each cfgTable As ConfigDataTable In Items
            ' Skipping iIgnoreDataTableID keeps a table that is being renamed from matching
            ' itself. Both sides are lower-cased, so "Operator: Pressure" and "operator: pressure"
            ' collide. An empty built name equals any other table whose built name is also empty.
            If (cfgTable IsNot Nothing) AndAlso (iIgnoreDataTableID <> cfgTable.DataTableID) Then
                If BuildUniqueName(cfgTable).ToLower.Equals(s_my_name) Then
                    Return False
                End If
            End If
        Next

        ' unique
        Return True

    End Function

    ''' <summary>
    ''' Returns the localized label used in the duration-type log entry, or an empty string for any
    ''' other value.
    ''' </summary>
    Public Shared Function GetDurationTypeName(ByVal iType As DurationType) As String
        Select Case iType
            Case DurationType.Static : Return Strings.DataTableDurationStatic
            Case DurationType.Rolling : Return Strings.DataTableDurationRolling
            Case Else : Return String.Empty
        End Select
    End Function

#End Region

#Region "LogChanges"

    ''' <summary>
    ''' Logs the changes between two groups of configurations
    ''' </summary>
    ''' <param name="cfgTableNew">The new group of configurations</param>
    ''' <param name="cfgTableOld">The older group of configurations</param>
    Public Shared Sub LogChanges(ByVal cfgTableNew As ConfigDataTable, ByVal cfgTableOld As ConfigDataTable)

        ' make sure we have what we need
        If cfgTableNew Is Nothing Then Exit Sub
        ' Nothing is logged unless both configurations exist and share one DataTableID.
        If cfgTableOld Is Nothing Then Exit Sub
        If cfgTableNew.DataTableID <> cfgTableOld.DataTableID Then Exit Sub

        ' get
        Dim cfgListNew As ConfigDataSetList = cfgTableNew.DataSetList
        Dim cfgListOld As ConfigDataSetList = cfgTableOld.DataSetList
        ' Both data set lists are required, even though the scalar fields below do not use them.
        If cfgListNew Is Nothing Then Exit Sub
        If cfgListOld Is Nothing Then Exit Sub

        ' get the owner
        Dim cfgOwnerNew As Security.ConfigUser = UserServices.Items.Item(cfgTableNew.OwnerID)
        Dim cfgOwnerOld As Security.ConfigUser = UserServices.Items.Item(cfgTableOld.OwnerID)
        ' Both owners must resolve in UserServices, or the method exits without logging anything.
        If cfgOwnerNew Is Nothing Then Exit Sub
        If cfgOwnerOld Is Nothing Then Exit Sub

        ' get the description
        Dim sDataTableDesc As String = BuildUniqueName(cfgTableNew)
        ' Every entry ends with this description, built from the new name and owner; if it is
        ' empty, nothing is logged.
        If sDataTableDesc.Length <= 0 Then Exit Sub

        ' name
        If cfgTableNew.Name.Equals(cfgTableOld.Name) = False Then
            ' The name comparison is case-sensitive, so a rename that only changes letter case is
            ' logged. The old description is built from the old name and the old owner.
            Dim s_template As String = Strings.LogDataTableNameChanged
            Dim s_entry As String = String.Format(s_template, BuildUniqueName(cfgTableOld), sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' owner
        If cfgTableNew.OwnerID <> cfgTableOld.OwnerID Then
            Dim s_template As String = Strings.LogDataTableOwnerChanged
            ' The entry gives the old owner's full name first, then the new owner's, then the
            ' table.
            Dim s_entry As String = String.Format(s_template, cfgOwnerOld.NameFull, cfgOwnerNew.NameFull, sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' is public
        If cfgTableNew.IsPublic <> cfgTableOld.IsPublic Then
            Dim s_template As String = Strings.LogDataTablePublicAccessChanged
            ' The template receives 1 when the flag is now set and -1 when it is cleared, a number
            ' rather than a Boolean.
            Dim s_entry As String = String.Format(s_template, Eval.IIf(cfgTableNew.IsPublic, 1, -1), sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' show instrument
        If cfgTableNew.ShowInstrument <> cfgTableOld.ShowInstrument Then
            Dim s_template As String = Strings.LogDataTableShowInstrumentChanged
            ' Uses the same 1 or -1 convention as the public-access entry.
            Dim s_entry As String = String.Format(s_template, Eval.IIf(cfgTableNew.ShowInstrument, 1, -1), sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' show location
        If cfgTableNew.ShowLocation <> cfgTableOld.ShowLocation Then
            Dim s_template As String = Strings.LogDataTableShowLocationChanged
            Dim s_entry As String = String.Format(s_template, Eval.IIf(cfgTableNew.ShowLocation, 1, -1), sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' show channel
        If cfgTableNew.ShowChannel <> cfgTableOld.ShowChannel Then
            Dim s_template As String = Strings.LogDataTableShowChannelChanged
            Dim s_entry As String = String.Format(s_template, Eval.IIf(cfgTableNew.ShowChannel, 1, -1), sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' duration type
        If cfgTableNew.DurationType <> cfgTableOld.DurationType Then
            Dim s_template As String = Strings.LogDataTableDurationTypeChanged
            ' Gives the old and new duration labels, each empty for an unknown enum value.
            Dim s_entry As String = String.Format(s_template, GetDurationTypeName(cfgTableOld.DurationType), GetDurationTypeName(cfgTableNew.DurationType), sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' start time
        If cfgTableNew.StartTime.Equals(cfgTableOld.StartTime) = False Then
            ' Uses the current culture's short date pattern plus 24-hour time with seconds, for
            ' example "M/d/yyyy HH:mm:ss" under en-US.
            Dim s_format As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " HH:mm:ss"
            Dim s_template As String = Strings.LogDataTableStartTimeChanged
            Dim s_entry As String = String.Format(s_template, cfgTableOld.StartTime.ToString(s_format), cfgTableNew.StartTime.ToString(s_format), sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' end time
        If cfgTableNew.EndTime.Equals(cfgTableOld.EndTime) = False Then
            ' Uses the same format as the start-time entry, so both times read alike in the log.
            Dim s_format As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " HH:mm:ss"
            Dim s_template As String = Strings.LogDataTableEndTimeChanged
            Dim s_entry As String = String.Format(s_template, cfgTableOld.EndTime.ToString(s_format), cfgTableNew.EndTime.ToString(s_format), sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' rolling time
        If TimeSpan.Equals(cfgTableNew.RollingDuration, cfgTableOld.RollingDuration) = False Then
            ' Splits each duration into whole days and a remainder; for example, 1.01:01:01 is
            ' logged as "1" and "01:01:01".
            Dim t1 As TimeSpan = New TimeSpan(cfgTableOld.RollingDuration.Days, 0, 0, 0)
            Dim t2 As TimeSpan = New TimeSpan(cfgTableNew.RollingDuration.Days, 0, 0, 0)
            t1 = cfgTableOld.RollingDuration.Subtract(t1)
            t2 = cfgTableNew.RollingDuration.Subtract(t2)
            Dim s_template As String = Strings.LogDataTableRollingDurationChanged
            Dim s_entry As String = String.Format(s_template, cfgTableOld.RollingDuration.Days.ToString("0"), t1.ToString, cfgTableNew.RollingDuration.Days.ToString("0"), t2.ToString, sDataTableDesc)
            LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
        End If

        ' data set list
        If (cfgListNew.Items IsNot Nothing) AndAlso (cfgListOld.Items IsNot Nothing) Then

            ' loop over the new items
            Dim c_item_new As ConfigDataSetListItem
            Dim i_configuration_item_id As Int32
            Dim i_display_order As Int16
            ' First pass: each new item whose DataSetID has no match in the old list is logged as
            ' added. Its position is one-based, so DataOrder 0 shows as 1.
            For i_index As Int32 = 0 To cfgListNew.Items.Count - 1

                ' get the item; find it in the old list
                c_item_new = cfgListNew.Items.Item(i_index)
                If c_item_new IsNot Nothing Then

                    Dim sTemplate As String
                    Dim sEntry As String

                    ' find the data set in the old list
                    Dim c_item_old = cfgListOld.Items.GetByDataSetID(c_item_new.DataSetID)
                    If c_item_old Is Nothing Then

                        ' added
                        sTemplate = Strings.LogDataTableAddedDataSet
                        ' The data set object is passed straight to String.Format, so its ToString
                        ' supplies the text.
                        sEntry = String.Format(sTemplate, DataSetServices.Items.Item(c_item_new.DataSetID), (c_item_new.DataOrder + 1S).ToString, sDataTableDesc)
                        LogServices.Write(Logging.LogEntryType.Modify, sEntry, False)

                    End If

                End If
            Next

            ' loop over the old items
            For i_index As Int32 = 0 To cfgListOld.Items.Count - 1

                ' get the item; find it in the new list
                c_item_new = cfgListOld.Items.Item(i_index)
                ' Second pass: here c_item_new holds an old item and c_item_old holds its match in
                ' the new list. An old item with no match is logged as removed.
                If c_item_new IsNot Nothing Then

                    Dim sTemplate As String
                    Dim sEntry As String

                    ' find the data set in the new list
                    Dim c_item_old = cfgListNew.Items.GetByDataSetID(c_item_new.DataSetID)
                    If c_item_old Is Nothing Then

                        ' removed
                        sTemplate = Strings.LogDataTableRemovedDataSet
                        sEntry = String.Format(sTemplate, DataSetServices.Items.Item(c_item_new.DataSetID), sDataTableDesc)
                        LogServices.Write(Logging.LogEntryType.Modify, sEntry, False)

                    End If

                End If
            Next

            ' loop over the new items
            For i_index As Int32 = 0 To cfgListNew.Items.Count - 1

                ' get the item; find it in the old list
                c_item_new = cfgListNew.Items.Item(i_index)
                If c_item_new IsNot Nothing Then

                    Dim s_template As String
                    Dim s_entry As String

                    ' load its data so we can reset the find
                    i_configuration_item_id = c_item_new.DataSetID
                    i_display_order = c_item_new.DataOrder

                    ' find the data set in the old list
                    Dim c_ditem_old = cfgListOld.Items.GetByDataSetID(i_configuration_item_id)
                    ' A changed order is logged with one-based positions; for example, DataOrder 2
                    ' becoming 0 reads as "3" to "1". Inserting an item ahead of others shifts
                    ' their orders, so each shifted item is also logged as moved.
                    If (c_ditem_old IsNot Nothing) AndAlso (i_display_order <> c_ditem_old.DataOrder) Then

                        ' moved
                        s_template = Strings.LogDataTableMovedDataSet
                        s_entry = String.Format(s_template, DataSetServices.Items.Item(i_configuration_item_id), c_ditem_old.DataOrder + 1S, i_display_order + 1S, sDataTableDesc)
                        LogServices.Write(Logging.LogEntryType.Modify, s_entry, False)
                    End If

                End If
            Next

        End If

    End Sub

#End Region

#Region "m_colTables"

    ''' <summary>
    ''' Runs when the collection raises AddingItem. It stores the data set list first, so the
    ''' inserted row can refer to its ListID, then inserts the row and reads back the new id.
    ''' </summary>
    Private Shared Sub m_colTables_AddingItem(ByVal sender As System.Object, ByVal e As EventArgsDataTable) Handles m_colTables.AddingItem

        ' check
        If e Is Nothing Then Exit Sub

        ' get the data set list
        Dim cfgTable As ConfigDataTable = e.DataTable
        If cfgTable Is Nothing Then Exit Sub

        ' data set list
        Dim cfgList As ConfigDataSetList = cfgTable.DataSetList
        If cfgList Is Nothing Then Exit Sub

        ' data set list
        Try
            With DataSetListServices.Items
                ' Unlike Update, a failure while saving the list is only logged, and the insert
                ' still goes ahead.
                If (.Contains(cfgList.ListID) = False) Then
                    .Add(cfgList)
                ElseIf (cfgList.WasModified OrElse (cfgList.RemovedItems.Count > 0)) Then
                    DataSetListServices.Update(cfgList.ListID)
                End If
            End With
        Catch ex As System.Exception
            Logging.DiagnosticServices.Log(ex)
        End Try

        ' prepare
        Dim s_SQL As String = "INSERT INTO data_table (" &
                              "owner_id, " &
                              "is_public, " &
                              "name, " &
                              "show_instrument, " &
                              "show_location, " &
                              "show_channel, " &
                              "duration_type, " &
                              "static_start_time, " &
                              "static_end_time, " &
                              "rolling_duration, " &
                              "data_set_list_id) VALUES (" &
                              cfgTable.OwnerID.ToString & ", " &
                              DatabaseServices.DB.Main.Convert.BoolToSql(cfgTable.IsPublic) & ", " &
                              DatabaseServices.DB.Main.Convert.StringToSql(cfgTable.Name) & ", " &
                              DatabaseServices.DB.Main.Convert.BoolToSql(cfgTable.ShowInstrument) & ", " &
                              DatabaseServices.DB.Main.Convert.BoolToSql(cfgTable.ShowLocation) & ", " &
                              DatabaseServices.DB.Main.Convert.BoolToSql(cfgTable.ShowChannel) & ", " &
                              CByte(cfgTable.DurationType).ToString & ", " &
                              DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgTable.StartTime) & ", " &
                              DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgTable.EndTime) & ", " &
                              CInt(cfgTable.RollingDuration.TotalSeconds).ToString & ", " &
                              cfgList.ListID.ToString & ")"

        ' insert
        If DatabaseServices.DB.Main.SqlExecute(s_SQL) <= 0 Then Exit Sub

        ' prepare the query for the most recently added row
        s_SQL = "SELECT id FROM data_table WHERE " &
                "owner_id = " & cfgTable.OwnerID.ToString & " AND " &
                "name = " & DatabaseServices.DB.Main.Convert.StringToSql(cfgTable.Name)

        ' final query
        Dim c_data As IDataReader = DatabaseServices.DB.Main.SqlSelect(s_SQL)
        ' Reached only when the INSERT changed at least one row; a failed insert exits earlier
        ' with IsNew still set and DataTableID unchanged. The id comes from matching owner_id and
        ' name and is taken from the first returned row, so it points at the new row when that
        ' pair is unique.
        If c_data IsNot Nothing Then
            '  get the id of the data table
            If c_data.Read Then cfgTable.DataTableID = c_data.GetInt32(0)
            c_data.Close()
            c_data.Dispose()
        End If

        ' config table
        cfgTable.IsNew = False
        ' Both flags are cleared even when the id query returns no row, and DataTableID then keeps
        ' its previous value.
        cfgTable.WasModified = False

    End Sub

    ''' <summary>
    ''' Forwards the collection's AddedItem with the same arguments and a Nothing sender; it
    ''' performs no database work.
    ''' </summary>
    Private Shared Sub m_colTables_AddedItem(ByVal sender As System.Object, ByVal e As EventArgsDataTable) Handles m_colTables.AddedItem

        ' pass
        RaiseEvent AddedDataTable(Nothing, e)

    End Sub

    ''' <summary>
    ''' Removes the table's data set list from DataSetListServices, then deletes the row by id. The
    ''' delete result is not checked, and RemovedDataTable is raised in every case that passes the
    ''' null checks.
    ''' </summary>
    Private Shared Sub m_colTables_RemovedItem(ByVal sender As System.Object, ByVal e As EventArgsDataTable) Handles m_colTables.RemovedItem

        ' check
        If e Is Nothing Then Exit Sub

        ' get the data set list
        Dim cfgTable As ConfigDataTable = e.DataTable
        If cfgTable Is Nothing Then Exit Sub

        ' data set list
        If cfgTable.DataSetList IsNot Nothing Then
            DataSetListServices.Items.Remove(cfgTable.DataSetList.ListID)
        End If

        ' table
        DatabaseServices.DB.Main.SqlExecute("DELETE FROM data_table WHERE id = " & cfgTable.DataTableID.ToString)

        ' fire event
        RaiseEvent RemovedDataTable(Nothing, e)

    End Sub

#End Region

#Region "UserServices"

    ''' <summary>
    ''' Handles modifications to existing users
    ''' </summary>
    Private Shared Sub UserServices_ModifiedUser(ByVal sender As Object, ByVal e As Security.EventArgsUser)

        ' ensure
        If e Is Nothing Then Exit Sub
        ' The event is raised for every table, not only those owned by e.User. Owner full names
        ' are part of BuildUniqueName, so any user change can alter a displayed name. Nothing is
        ' written to the database here.
        If e.User Is Nothing Then Exit Sub

        ' report every table in the collection as modified
        For Each c_table As ConfigDataTable In Items
            If (c_table IsNot Nothing) Then
                RaiseEvent ModifiedDataTable(Nothing, New EventArgsDataTable(c_table))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Handles the user removal event
    ''' </summary>
    Private Shared Sub UserServices_RemovedUser(ByVal sender As Object, ByVal e As Security.EventArgsUser)
        If e Is Nothing Then Exit Sub
        If e.User Is Nothing Then Exit Sub
        ' Tables are removed through the collection, so any RemovedItem it raises deletes their
        ' lists and rows through the handler above.
        Items.RemoveByOwner(e.User.UserID)
    End Sub

#End Region

End Class
End Namespace
