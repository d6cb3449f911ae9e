' Lets the user edit a map's name, owner and public or private visibility, and shows a preview and
' item counts for that map. Config must be set before the form loads, or the dialog aborts at
' once. Loading clones the supplied config, and the map editor and the counts and preview all work
' on that clone. On OK, the inputs are checked in order and the current user must authenticate.
' Only then is the clone copied back into the original config along with the dialog's name, owner
' and visibility, and the result set to OK.
Imports DortaTra.Core
Imports DortaTra.WinForms
Imports DortaTra.Database.Database
Imports DortaTra.Client.Security.SecurityWindowServices
Imports Bribelio.DortaTra

Namespace Maps
Public Class FormSetupMap

#Region "Events"

    Private Sub FormSetupMap_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' With no config or item list there is nothing to edit, so the dialog ends with Abort for
        ' the caller to detect.
        If m_cfgMap Is Nothing OrElse m_cfgMap.Items Is Nothing Then
            Me.DialogResult = DialogResult.Abort
            Exit Sub
        End If

        ' Map editor changes go to this clone, so the original config stays untouched until btnOK
        ' copies the clone back.
        m_cfgMapClone = m_cfgMap.Clone
        txtName.MaxLength = 32
        txtName.Text = m_cfgMap.Name
        Me.ActiveControl = txtName

        ' Populate owner combo box:
        ' ------------------------
        cmbOwner.BeginUpdate()
        cmbOwner.Items.Clear()
        Dim user As Global.Security.ConfigUser
        For Each user In UserServices.Items
            ' Users with an empty full name are left out of the list; the one whose UserID equals
            ' the map's OwnerID is preselected.
            If user IsNot Nothing AndAlso user.NameFull.Length > 0 Then
                Dim index As Integer = cmbOwner.Items.Add(user)
                If user.UserID = m_cfgMap.OwnerID Then
                    cmbOwner.SelectedIndex = index
                End If
            End If
        Next
        ' If the owner wasn't listed, the current user is selected; if they aren't listed either,
        ' the first entry is.
        If cmbOwner.SelectedIndex < 0 AndAlso cmbOwner.Items.Count > 0 Then
            Dim index As Integer = cmbOwner.Items.IndexOf(UserServices.CurrentUser)
            If index < 0 Then
                index = 0
            End If
            cmbOwner.SelectedIndex = index
        End If
        cmbOwner.EndUpdate()

        ' Populate view rights combo box:
        ' ------------------------------
        cmbViewRights.BeginUpdate()
        cmbViewRights.Items.Clear()
        Dim s As String = Strings.ViewableByPrivate
        cmbViewRights.Items.Add(New ComboBoxItem(s, False))
        s = Strings.ViewableByPublic
        cmbViewRights.Items.Add(New ComboBoxItem(s, True))
        cmbViewRights.EndUpdate()
        ' FindItem matches on the Boolean Data of each item, so IsPublic = True selects the public
        ' entry added second.
        cmbViewRights.SelectedIndex = ComboBoxItem.FindItem(m_cfgMap.IsPublic, cmbViewRights)

        ' Determine if security changes may be made by user:
        ' -------------------------------------------------
        Dim currUser As Global.Security.ConfigUser = UserServices.CurrentUser
        Dim bEnable As Boolean
        If currUser IsNot Nothing Then
            ' Only a user whose authority compares at or above Admin may change owner or
            ' visibility; with no current user both combos stay disabled.
            bEnable = currUser.Authority.CompareTo(Global.Security.UserAuthorities.Admin) >= 0
        Else
            bEnable = False
        End If
        cmbOwner.Enabled = bEnable
        cmbViewRights.Enabled = bEnable

        UpdateMapDetails()
    End Sub

    Private Sub btnEditMap_Click(sender As Object, e As EventArgs) Handles btnEditMap.Click
        Using form As New FormMapEditor
        If form IsNot Nothing Then
            form.Config = m_cfgMapClone
            If form.ShowDialog() = DialogResult.OK Then
                UpdateMapDetails()
            End If
        End If
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' None keeps the dialog open on any failed check (btnOK carries no DialogResult: Mono would
        ' close on it); OK is set only after authentication succeeds.
        Me.DialogResult = DialogResult.None
        If m_cfgMap Is Nothing OrElse m_cfgMap.Items Is Nothing Then
            Exit Sub
        End If

        btnOK.Focus()
        ' The name is trimmed in place, so a name of only spaces fails the empty check and the
        ' saved name has no outer spaces.
        txtName.Text = Trim(txtName.Text)
        If txtName.Text.Length <= 0 Then
            tabMain.SelectedTab = pgGeneral
            txtName.Focus()
            MessageBox.Show(Strings.ErrorMapMustEnterName, MessageBoxType.Error)
            Exit Sub
        ElseIf cmbOwner.SelectedIndex < 0 Then
            tabMain.SelectedTab = pgGeneral
            cmbOwner.Focus()
            MessageBox.Show(Strings.ErrorMapMustSelectOwner, MessageBoxType.Error)
            Exit Sub
        End If

        Dim ownerID As Integer = CType(cmbOwner.SelectedItem, Global.Security.ConfigUser).UserID
        ' The owner is looked up again by ID, so a user no longer in UserServices.Items is
        ' reported rather than saved as owner.
        Dim user As Global.Security.ConfigUser = UserServices.Items.Item(ownerID)
        If user Is Nothing Then
            tabMain.SelectedTab = pgGeneral
            cmbOwner.Focus()
            MessageBox.Show(Strings.ErrorMapOwnerDoesntExist, MessageBoxType.Warning)
            Exit Sub
        End If

        ' A new map passes -1 to the uniqueness check; an existing map passes its own MapID with
        ' the name and owner.
        Dim mapID As Integer = -1
        If Not m_cfgMap.IsNew Then
            mapID = m_cfgMap.MapID
        End If
        If Not (Service.Maps.MapServices.IsNameUnique(txtName.Text, ownerID, mapID)) Then
            tabMain.SelectedTab = pgGeneral
            txtName.Focus()
            MessageBox.Show(Strings.ErrorMapNameAndOwnerNotUnique, MessageBoxType.Error)
            Exit Sub
        End If

        If cmbViewRights.SelectedIndex < 0 Then
            tabMain.SelectedTab = pgGeneral
            cmbViewRights.Focus()
            MessageBox.Show(Strings.ErrorMapMustSelectViewRights, MessageBoxType.Error)
            Exit Sub
        End If
        ' Data holds the Boolean set on load: False for private, True for public.
        Dim isPublic As Boolean = DirectCast(CType(cmbViewRights.SelectedItem, ComboBoxItem).Data, Boolean)

        ' If authentication fails, DialogResult stays None, so the dialog stays open and the
        ' original config is unchanged.
        If AuthenticateCurrentUser() Then
            With m_cfgMap
                ' CopyFrom runs first, so the name, owner and visibility set from the dialog
                ' override those held in the clone.
                .CopyFrom(m_cfgMapClone)
                .Name = Me.txtName.Text
                .OwnerID = ownerID
                .IsPublic = isPublic
            End With
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

#End Region '/Events

#Region "Properties"

    '
    ' Config
    '
    Private m_cfgMap As Service.Maps.ConfigMap = Nothing
    Public Property Config() As Service.Maps.ConfigMap
        Get
            Return m_cfgMap
        End Get
        Set(ByVal value As Service.Maps.ConfigMap)
            m_cfgMap = value
        End Set
    End Property

#End Region '/Properties

#Region "Helper Methods"

    ''' <summary>
    ''' Counts the clone's items by exact ItemType string, skipping null items and other types. It
    ''' then refreshes the preview from the clone's background file. If the clone or its items are
    ''' null, the text boxes and preview keep their old contents.
    ''' </summary>
    Private Sub UpdateMapDetails()
        Dim intInstruments As Integer = 0
        Dim intAlarmGroups As Integer = 0
        Dim intDataSets As Integer = 0
        Dim intWebCams As Integer = 0

        If Not (m_cfgMapClone Is Nothing OrElse m_cfgMapClone.Items Is Nothing) Then
            Dim item As Service.Maps.ConfigMapItem
            For Each item In m_cfgMapClone.Items
                If Not (item Is Nothing) Then
                    If item.ItemType.Equals("DataSet") Then
                        intDataSets += 1
                    ElseIf item.ItemType.Equals("AlarmGroup") Then
                        intAlarmGroups += 1
                    ElseIf item.ItemType.Equals("Instrument") Then
                        intInstruments += 1
                    ElseIf item.ItemType.Equals("WebCam") Then
                        intWebCams += 1
                    End If
                End If
            Next

            txtInstrumentCount.Text = intInstruments.ToString
            txtAlarmGroupCount.Text = intAlarmGroups.ToString
            txtDataSetCount.Text = intDataSets.ToString
            txtWebCamCount.Text = intWebCams.ToString

            picPreview.UpdatePreview(m_cfgMapClone.BackgroundFileName)
        End If
    End Sub

#End Region '/Helper Methods

#Region "Member Data"

    ''' <summary>
    ''' Working copy made on load; it receives all map editor changes and is read for counts,
    ''' preview and the final copy-back.
    ''' </summary>
    Private m_cfgMapClone As Service.Maps.ConfigMap = Nothing

#End Region '/Member Data

End Class
End Namespace
