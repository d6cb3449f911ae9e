' Lets the user pick which instrument contact a map item points to, from the contacts listed by
' InstrumentContactServices. The caller sets MapConfig, MapItemConfig and optionally ReadOnly
' before showing the dialog. Load fills the combo box and preselects the item's current contact.
' OK checks the choice against the map's other items before writing the contact ID into the item.
' In read-only mode the controls are disabled and the item is not changed.
Imports Bribelio.DortaTra.Service
Imports Bribelio.DortaTra.Service.Maps
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation
Imports DortaTra.Database.Instrumentation
Imports DortaTra.WinForms

Namespace Maps
Public Class FormSetupMapItemInstrument

    'VARIABLES: Form 
    Private m_cfgMap As ConfigMap = Nothing
    Private m_cfgMapItem As ConfigMapItemInstrument = Nothing
    Private m_bReadOnly As Boolean = False

    Private Sub FormSetupMapItemInstrument_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If m_cfgMap Is Nothing OrElse m_cfgMapItem Is Nothing Then
            Me.DialogResult = DialogResult.Abort
            Return
        End If

        Me.cmbInstrument.BeginUpdate()

        ' Contacts that are null, or whose name lookup gives an empty string, are left out, so the
        ' list can be shorter than the collection.
        For Each inst As Drivers.ConfigInstrumentContact In InstrumentContactServices.InstrumentContacts
            If inst IsNot Nothing Then
                Dim strText As String = InstrumentContactServices.GetInstrumentContactName(inst.ContactID)

                If strText.Length > 0 Then
                    Me.cmbInstrument.Items.Add(New ComboBoxItem(strText, inst.ContactID))
                End If
            End If
        Next

        ' If the item's contact is not in the list, FindItem gives a negative index. With, say,
        ' three entries, index 0 is chosen instead, so pressing OK would store the first contact.
        Dim iItem As Integer = ComboBoxItem.FindItem(m_cfgMapItem.InstrumentContactID, Me.cmbInstrument)

        If iItem < 0 AndAlso Me.cmbInstrument.Items.Count > 0 Then iItem = 0

        If iItem >= 0 Then Me.cmbInstrument.SelectedIndex = iItem

        Me.cmbInstrument.EndUpdate()

        Me.cmbInstrument.Enabled = Not m_bReadOnly
        Me.btnOK.Enabled = Not m_bReadOnly
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' None keeps the dialog open unless every check below passes (btnOK carries no
        ' DialogResult: Mono would close on it).
        Me.DialogResult = DialogResult.None

        If m_cfgMap Is Nothing OrElse m_cfgMapItem Is Nothing Then Return

        ' In read-only mode nothing is validated or written, and DialogResult stays None.
        If Not m_bReadOnly Then
            If Me.cmbInstrument.SelectedIndex < 0 Then
                Me.cmbInstrument.Focus()
                MessageBox.Show(Strings.ErrorMapItemInstrumentMustSelect, MessageBoxType.Error)
                Return
            End If

            Dim iProjectID As Integer = DirectCast(CType(Me.cmbInstrument.SelectedItem, ComboBoxItem).Data, Integer)
            Dim cfgItem As ConfigMapItemInstrument

            cfgItem = ConfigMapItemInstrument.GetFromCollection(m_cfgMap.Items, iProjectID)

            If cfgItem IsNot Nothing Then
                ' An item that already uses this contact is refused. Because a match on the item's
                ' own ID passes, an item can still be saved with its unchanged contact.
                If Not cfgItem.ID.Equals(m_cfgMapItem.ID) Then
                    MessageBox.Show(Strings.ErrorMapItemInstrumentAlreadyExists, MessageBoxType.Error)
                    Return
                End If
            End If

            ' The item is changed only after all checks pass, so a rejected choice leaves it as it
            ' was.
            m_cfgMapItem.InstrumentContactID = iProjectID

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

    Public Property MapItemConfig() As ConfigMapItemInstrument
        Get
            Return m_cfgMapItem
        End Get
        Set(value As ConfigMapItemInstrument)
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
