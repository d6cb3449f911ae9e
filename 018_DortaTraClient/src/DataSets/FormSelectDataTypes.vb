' Dialog that lets the user tick data types. On Load the list is filled from the DataSetServices
' data types, keeping only selectable, user-enabled ones. Each item's check comes from the current
' selection collection. OK rebuilds that collection from the checked items, and callers read it
' through SelectedDataTypes. Because the property hands out the collection itself, a caller can
' add types before showing the form to have them pre-checked.
Imports DortaTra.Database.Extensions

Namespace DataSets
Public Class FormSelectDataTypes

    Private m_colSelectedDataTypes As New DataStructures.DataSets.DataTypeCollection

    Private Sub FormSelectDataTypes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor

        ' Redraw stays suspended while items are added and resumes at EndUpdate.
        Me.lstDataTypes.BeginUpdate()
        Me.lstDataTypes.LargeImageList = WinForms.ImageLists.DataTypes.ImageList_16x16
        Me.lstDataTypes.SmallImageList = WinForms.ImageLists.DataTypes.ImageList_16x16

        For Each dataType As DataStructures.DataSets.DataType In DortaTra.Database.DataSets.DataSetServices.DataTypes
            If dataType.IsSelectable AndAlso dataType.IsUserEnable Then
                Dim item As New System.Windows.Forms.ListViewItem
                item.Text = dataType.FullName
                item.Tag = dataType
                item.ImageIndex = WinForms.ImageLists.DataTypes.GetImageIndexFrom(dataType)
                ' A type is pre-checked only if it is already in the selection collection.
                item.Checked = m_colSelectedDataTypes.Contains(dataType)
                Me.lstDataTypes.Items.Add(item)
            End If
        Next

        Me.lstDataTypes.Columns(0).AutoResize(System.Windows.Forms.ColumnHeaderAutoResizeStyle.ColumnContent)
        Me.lstDataTypes.EndUpdate()
        Me.lstDataTypes.Focus()

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub lstDataTypes_FontChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDataTypes.FontChanged
        ' The item text width depends on the font, so the column is refitted.
        Me.lstDataTypes.Columns(0).AutoResize(System.Windows.Forms.ColumnHeaderAutoResizeStyle.ColumnContent)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Clearing first lets unticked types drop out; closing without OK leaves the collection
        ' unchanged.
        m_colSelectedDataTypes.Clear()

        Dim item As System.Windows.Forms.ListViewItem
        For Each item In Me.lstDataTypes.CheckedItems
            m_colSelectedDataTypes.Add(CType(item.Tag, DataStructures.DataSets.DataType))
        Next

        ' Setting DialogResult closes a form shown modally.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public ReadOnly Property SelectedDataTypes() As DataStructures.DataSets.DataTypeCollection
        Get
            Return m_colSelectedDataTypes
        End Get
    End Property
End Class
End Namespace
