Imports DortaTra.Database.Extensions

Namespace Alarming
''' <summary>
''' A form that is used to edit the settings of a group.
''' </summary>
Public Class FormSetupAlarmGroup
   ''' <summary>
   ''' Callback when the form is loaded.
   ''' </summary>
   Private Sub FormSetupAlarmGroup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      ' Make sure we have a configuration, limits, data types and locations
      If (m_cfgTrigger Is Nothing OrElse m_cfgTrigger.Limits Is Nothing OrElse m_cfgTrigger.DataTypes Is Nothing OrElse m_cfgTrigger.Locations Is Nothing) Then
         ' Setting DialogResult while the form is loading closes it. The caller gets Abort when
         ' the trigger or any of its collections is missing, so the code below can use them
         ' without checks.
         Me.DialogResult = DialogResult.Abort
         Return
      End If

      ' Initialize fields with information from the trigger
      Me.chkEnable.Checked = m_cfgTrigger.Enabled

      ' Initialize the name
      Me.txtName.MaxLength = 32
      ' MaxLength only limits what the user types. A stored name longer than 32 characters is
      ' still shown in full.
      Me.txtName.Text = m_cfgTrigger.Name
      Me.ActiveControl = Me.txtName

      ' Initialize the data type filter
      Dim s As String
      With Me.lstDataTypes
         .BeginUpdate()
         .Items.Clear()
         For Each dtSource As DataStructures.Alarming.ConfigAlarmTriggerSourceDataType In m_cfgTrigger.DataTypes
            If (dtSource IsNot Nothing) Then
               Dim dtRef As DataStructures.DataSets.DataType = dtSource.DataType
               s = dtRef.FullName
               .Items.Add(New WinForms.ListBoxItem(s, dtSource.DataType))
            End If
         Next
         ' Selecting the first item gives the Remove button a target straight away.
         If (.Items.Count > 0) Then
            .SelectedIndex = 0
         End If
         .EndUpdate()
      End With

      Me.radDataTypesAll.Checked = (m_cfgTrigger.DataTypes.Count <= 0)
      Me.radDataTypesSelected.Checked = (Not Me.radDataTypesAll.Checked)
      ' Setting Checked to a value it already has raises no CheckedChanged event. The handler is
      ' called directly so the list and buttons always match the loaded option.
      Me.radDataTypesAll_CheckedChanged(Me, EventArgs.Empty)

      ' Initialize the location filter
      With Me.lstLocations
         .BeginUpdate()
         .Items.Clear()
         For Each locSource As DataStructures.Alarming.ConfigAlarmTriggerSourceLocation In m_cfgTrigger.Locations
            If (locSource IsNot Nothing) Then
               s = locSource.LocationName()
               .Items.Add(New WinForms.ListBoxItem(s, locSource.LocationID))
            End If
         Next
         If (.Items.Count > 0) Then
            .SelectedIndex = 0
         End If
         .EndUpdate()
      End With

      Me.radLocationsAll.Checked = (m_cfgTrigger.Locations.Count <= 0)
      Me.radLocationsSelected.Checked = (Not Me.radLocationsAll.Checked)
      Me.radLocationsAll_CheckedChanged(Me, EventArgs.Empty)
   End Sub

   ''' <summary>
   ''' Callback when the all data types option is changed.
   ''' </summary>
   Private Sub radDataTypesAll_CheckedChanged(sender As Object, e As EventArgs) Handles radDataTypesAll.CheckedChanged
      Dim en As Boolean = (Not Me.radDataTypesAll.Checked)
      Me.lstDataTypes.Enabled = en
      Me.btnDataTypeAdd.Enabled = en
      Me.btnDataTypeRemove.Enabled = en
      If (en = True) Then
         Me.lstDataTypes.BackColor = SystemColors.Window
      Else
         Me.lstDataTypes.BackColor = SystemColors.ControlLight
      End If
   End Sub

   ''' <summary>
   ''' Callback when the add data type button is clicked.
   ''' </summary>
   Private Sub btnDataTypeAdd_Click(sender As Object, e As EventArgs) Handles btnDataTypeAdd.Click
      Using form As New DataSets.FormSelectDataTypes()
      If (form.ShowDialog = Windows.Forms.DialogResult.OK) Then
         For Each dt As DataStructures.DataSets.DataType In form.SelectedDataTypes
            ' A data type that is already listed is skipped, so picking it again adds no
            ' duplicate.
            If (WinForms.ListBoxItem.FindItem(dt, Me.lstDataTypes) < 0) Then
               Me.lstDataTypes.Items.Add(New WinForms.ListBoxItem(dt.FullName, dt))
            End If
         Next
      End If
      End Using
   End Sub

   ''' <summary>
   ''' Callback when the remove data type button is clicked.
   ''' </summary>
   Private Sub btnDataTypeRemove_Click(sender As Object, e As EventArgs) Handles btnDataTypeRemove.Click
      Dim index As Integer = Me.lstDataTypes.SelectedIndex
      If (index >= 0) Then
         Me.lstDataTypes.Items.RemoveAt(index)
         ' After a removal the selection moves to the item that took its place. If the last item
         ' was removed, it moves to the new last item. An empty list is left with no selection.
         If (index >= Me.lstDataTypes.Items.Count) Then
            index = Me.lstDataTypes.Items.Count - 1
         End If
         If (index >= 0) Then
            Me.lstDataTypes.SelectedIndex = index
         End If
      End If
   End Sub

   ''' <summary>
   ''' Callback when the all locations option is changed.
   ''' </summary>
   Private Sub radLocationsAll_CheckedChanged(sender As Object, e As EventArgs) Handles radLocationsAll.CheckedChanged
      Dim en As Boolean = (Not Me.radLocationsAll.Checked)
      Me.lstLocations.Enabled = en
      Me.btnLocationAdd.Enabled = en
      Me.btnLocationRemove.Enabled = en
      If (en = True) Then
         Me.lstLocations.BackColor = SystemColors.Window
      Else
         Me.lstLocations.BackColor = SystemColors.ControlLight
      End If
   End Sub

   ''' <summary>
   ''' Callback when the add location button is clicked.
   ''' </summary>
   Private Sub btnLocationAdd_Click(sender As Object, e As EventArgs) Handles btnLocationAdd.Click
      Using form As New Locations.FormSelectLocations()
      ' The location dialog is shown with MaxSelection set to -1.
      form.MaxSelection = -1
      If (form.ShowDialog = Windows.Forms.DialogResult.OK) Then
         Dim locID As Integer
         For Each locID In form.SelectedLocations
            If (WinForms.ListBoxItem.FindItem(locID, Me.lstLocations) < 0) Then
               ' A picked ID with no matching location is left out of the list.
               Dim loc As DataStructures.Locations.ConfigLocation = DortaTra.Database.Locations.LocationServices.Items(locID)
               If (loc IsNot Nothing) Then
                  Me.lstLocations.Items.Add(New WinForms.ListBoxItem(loc.NameLong, locID))
               End If
            End If
         Next
      End If
      End Using
   End Sub

   ''' <summary>
   ''' Callback when the remove location button is clicked.
   ''' </summary>
   Private Sub btnLocationRemove_Click(sender As Object, e As EventArgs) Handles btnLocationRemove.Click
      Dim index As Integer = Me.lstLocations.SelectedIndex
      If (index >= 0) Then
         Me.lstLocations.Items.RemoveAt(index)
         If (index >= Me.lstLocations.Items.Count) Then
            index = Me.lstLocations.Items.Count - 1
         End If
         If (index >= 0) Then
            Me.lstLocations.SelectedIndex = index
         End If
      End If
   End Sub

   ''' <summary>
   ''' Callback when the OK button is clicked.
   ''' </summary>
   Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
      ' Do not close by default
      Me.DialogResult = Windows.Forms.DialogResult.None

      ' Make sure we have a configuration, data types and locations
      If (m_cfgTrigger Is Nothing OrElse m_cfgTrigger.DataTypes Is Nothing OrElse m_cfgTrigger.Locations Is Nothing) Then
         Return
      End If

      ' Validate that the user has set the name
      Me.txtName.Text = Trim(Me.txtName.Text)
      If (Me.txtName.Text.Length <= 0) Then
         Me.tabMain.SelectedTab = Me.pgGeneral
         Me.txtName.Focus()
         WinForms.MessageBox.Show(Core.Strings.ErrorAlarmTriggerMustEnterName, WinForms.MessageBoxType.Error)
         Return
      End If

      ' Validate that the group doesn't already exist
      Dim cfgTrigger As DataStructures.Alarming.ConfigAlarmTrigger = DortaTra.Database.Alarming.AlarmServices.AlarmTriggers.GetByName(Me.txtName.Text)
      ' A match with the same ID is this trigger, so keeping its current name is allowed.
      If (cfgTrigger IsNot Nothing AndAlso cfgTrigger.AlarmTriggerID <> m_cfgTrigger.AlarmTriggerID) Then
         Me.tabMain.SelectedTab = Me.pgGeneral
         Me.txtName.Focus()
         WinForms.MessageBox.Show(Core.Strings.ErrorAlarmTriggerNameAlreadyExists, WinForms.MessageBoxType.Error)
         Return
      End If

      ' Validate that the user has selected data types
      If (Me.radDataTypesSelected.Checked = True AndAlso Me.lstDataTypes.Items.Count <= 0) Then
         Me.tabMain.SelectedTab = Me.pgDataGroupings
         Me.btnDataTypeAdd.Focus()
         WinForms.MessageBox.Show(Core.Strings.ErrorAlarmGroupMustSelectDataTypes, WinForms.MessageBoxType.Error)
         Return
      End If

      ' Validate that the user has selected locations
      If (Me.radLocationsSelected.Checked = True AndAlso Me.lstLocations.Items.Count <= 0) Then
         Me.tabMain.SelectedTab = Me.pgLocationGroupings
         Me.btnLocationAdd.Focus()
         WinForms.MessageBox.Show(Core.Strings.ErrorAlarmGroupMustSelectLocations, WinForms.MessageBoxType.Error)
         Return
      End If

      ' Make sure the user has permission to edit the group
      If (Security.SecurityWindowServices.AuthenticateCurrentUser() = False) Then
         ' Abort
         Return
      End If

      ' Initialize the name
      m_cfgTrigger.Name = Me.txtName.Text

      ' Initialize the enabled flag
      m_cfgTrigger.Enabled = Me.chkEnable.Checked

      ' Initialize the data type filter
      If (Me.radDataTypesAll.Checked = True) Then
         m_cfgTrigger.DataTypes.Clear()
      Else

         ' Remove extras
         For i As Integer = (m_cfgTrigger.DataTypes.Count - 1) To 0 Step -1
            Dim dtSource As DataStructures.Alarming.ConfigAlarmTriggerSourceDataType = m_cfgTrigger.DataTypes(i)
            If (dtSource IsNot Nothing AndAlso WinForms.ListBoxItem.FindItem(dtSource.DataType, Me.lstDataTypes) < 0) Then
               m_cfgTrigger.DataTypes.RemoveAt(i)
            End If
         Next

         ' Add new
         For Each lstItem As WinForms.ListBoxItem In Me.lstDataTypes.Items
            If (lstItem IsNot Nothing) Then
               Dim dt As DataStructures.DataSets.DataType = CType(lstItem.Data, DataStructures.DataSets.DataType)
               Dim dtSource As New DataStructures.Alarming.ConfigAlarmTriggerSourceDataType(dt)
               m_cfgTrigger.DataTypes.Add(dtSource)
            End If
         Next
      End If

      ' Initialize the location filter
      If (Me.radLocationsAll.Checked = True) Then
         m_cfgTrigger.Locations.Clear()
      Else

         ' Remove extras
         For i As Integer = (m_cfgTrigger.Locations.Count - 1) To 0 Step -1
            Dim locSource As DataStructures.Alarming.ConfigAlarmTriggerSourceLocation = m_cfgTrigger.Locations(i)
            If (locSource IsNot Nothing AndAlso WinForms.ListBoxItem.FindItem(locSource.LocationID, Me.lstLocations) < 0) Then
               m_cfgTrigger.Locations.RemoveAt(i)
            End If
         Next

         ' Add new
         For Each lstItem As WinForms.ListBoxItem In Me.lstLocations.Items
            If (lstItem IsNot Nothing) Then
               Dim locID As Integer = CInt(lstItem.Data)
               ' Entries kept by the removal pass are still in the collection. This check stops
               ' them from being added twice.
               If (m_cfgTrigger.Locations.GetByLocationID(locID) Is Nothing) Then
                  m_cfgTrigger.Locations.Add(New DataStructures.Alarming.ConfigAlarmTriggerSourceLocation(locID))
               End If
            End If
         Next
      End If

      ' All done, we're good to go
      Me.DialogResult = Windows.Forms.DialogResult.OK
   End Sub

   ''' <summary>
   ''' This must be set before the form is shown, or Load aborts. On OK the same object is changed
   ''' in place, and its entries are removed and added directly.
   ''' </summary>
   Public Property Config As DataStructures.Alarming.ConfigAlarmTrigger
      Get
         Return m_cfgTrigger
      End Get
      Set(value As DataStructures.Alarming.ConfigAlarmTrigger)
         m_cfgTrigger = value
      End Set
   End Property
   Private m_cfgTrigger As DataStructures.Alarming.ConfigAlarmTrigger = Nothing

End Class
End Namespace
