Imports DortaTra.WinForms

Public Class ComboBoxItemTests

    <Fact>
    Public Sub FindItemMatchesDataByEqualsAndRemoveAllItemsRemovesEveryMatch()
        ' Using disposes the combo box at the end, even if an assertion fails.
        Using cmb As New ComboBox()
            cmb.Items.Add(New ComboBoxItem("Details", View.Details))
            cmb.Items.Add(New ComboBoxItem("Tile", View.Tile))
            cmb.Items.Add(New ComboBoxItem("Tile again", View.Tile))

            ' FindItem returns the first match, so the duplicate Tile at index 2 is not reported.
            Assert.Equal(1, ComboBoxItem.FindItem(View.Tile, cmb))
            Assert.Equal(-1, ComboBoxItem.FindItem(View.List, cmb))
            ' Nothing matches no item, so the result is -1.
            Assert.Equal(-1, ComboBoxItem.FindItem(Nothing, cmb))
            ' ToString gives the display text, not the data.
            Assert.Equal("Tile", cmb.Items(1).ToString())

            ' Both Tile items are removed, which leaves only Details. The second call finds
            ' nothing and returns False.
            Assert.True(ComboBoxItem.RemoveAllItems(View.Tile, cmb))
            Assert.Equal(1, cmb.Items.Count)
            Assert.False(ComboBoxItem.RemoveAllItems(View.Tile, cmb))
        End Using
    End Sub
End Class
