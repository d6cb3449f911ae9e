Imports Bribelio.DortaTra.Service
Imports Bribelio.DortaTra.Service.Maps
Imports DortaTra.Core
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.Database.Alarming
Imports DortaTra.WinForms

Namespace Maps
''' <summary>
''' Picks the alarm group (a group-status alarm trigger) for a map item. On OK the item's
''' AlarmGroupID is changed in place; the caller must set both configs first.
''' </summary>
Public Class FormSetupMapItemAlarmGroup

    'VARIABLES: Form 
    Private m_cfgMap As ConfigMap = Nothing
    Private m_cfgMapItem As ConfigMapItemAlarmGroup = Nothing
    Private m_bReadOnly As Boolean = False

    Private Sub FormSetupMapItemAlarmGroup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If m_cfgMap Is Nothing OrElse m_cfgMapItem Is Nothing Then
            Me.DialogResult = DialogResult.Abort
            Return
        End If

        Me.cmbAlarmGroup.BeginUpdate()

        ' Only group-status triggers are alarm groups.
        For Each cfgTrigger As ConfigAlarmTrigger In AlarmServices.AlarmTriggers
            If cfgTrigger IsNot Nothing AndAlso cfgTrigger.TriggerType.Equals(AlarmTriggerTypes.GroupStatus) Then
                Me.cmbAlarmGroup.Items.Add(New ComboBoxItem(cfgTrigger.Name, cfgTrigger.AlarmTriggerID))
            End If
        Next

        Dim iItem As Integer = ComboBoxItem.FindItem(m_cfgMapItem.AlarmGroupID, Me.cmbAlarmGroup)

        ' If the stored group is not listed, the first sorted entry is preselected.
        If iItem < 0 AndAlso Me.cmbAlarmGroup.Items.Count > 0 Then iItem = 0

        If iItem >= 0 Then Me.cmbAlarmGroup.SelectedIndex = iItem

        Me.cmbAlarmGroup.EndUpdate()

        Me.cmbAlarmGroup.Enabled = Not m_bReadOnly
        Me.btnOK.Enabled = Not m_bReadOnly
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Keeps the dialog open unless every check below passes.
        Me.DialogResult = DialogResult.None

        If m_cfgMap Is Nothing OrElse m_cfgMapItem Is Nothing Then Return

        If Not m_bReadOnly Then
            If Me.cmbAlarmGroup.SelectedIndex < 0 Then
                Me.cmbAlarmGroup.Focus()
                MessageBox.Show(Strings.ErrorMapItemAlarmGroupMustSelect, MessageBoxType.Error)
                Return
            End If

            ' Data holds the AlarmTriggerID stored when the list was filled.
            Dim iAlarmGroupID As Integer = DirectCast(CType(Me.cmbAlarmGroup.SelectedItem, ComboBoxItem).Data, Integer)
            Dim cfgItem As ConfigMapItemAlarmGroup = ConfigMapItemAlarmGroup.GetFromCollection(m_cfgMap.Items, iAlarmGroupID)

            ' A match with the same ID is this item itself; any other match is a duplicate.
            If cfgItem IsNot Nothing AndAlso Not cfgItem.ID.Equals(m_cfgMapItem.ID) Then
                MessageBox.Show(Strings.ErrorMapItemAlarmGroupAlreadyExists, MessageBoxType.Error)
                Return
            End If

            m_cfgMapItem.AlarmGroupID = iAlarmGroupID

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    'PROPERTIES
    Public Property MapConfig() As ConfigMap
        Get
            Return m_cfgMap
        End Get
        Set(value As ConfigMap)
            m_cfgMap = value
        End Set
    End Property

    Public Property MapItemConfig() As ConfigMapItemAlarmGroup
        Get
            Return m_cfgMapItem
        End Get
        Set(value As ConfigMapItemAlarmGroup)
            m_cfgMapItem = value
        End Set
    End Property

    Public Property [ReadOnly]() As Boolean
        Get
            Return m_bReadOnly
        End Get
        Set(ByVal value As Boolean)
            m_bReadOnly = value
        End Set
    End Property

End Class
End Namespace
