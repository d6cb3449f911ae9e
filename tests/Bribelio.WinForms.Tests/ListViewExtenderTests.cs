/*
 * Drives ListViewExtender through a four-item details ListView and simulates header clicks by
 * calling the protected OnColumnClick through reflection. The constructor sets up the items: beta,
 * alpha, delta and gamma, owned by Public or Admin, with sizes 10, 9, 100 and 2 held as text and
 * as int tags. It also wires a ListViewItemSorter whose rules break Owner ties on Name and compare
 * Size by its tags. Sorting starts Ascending, so the first click on a column sorts upward and a
 * second click turns it Descending.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Bribelio.WinForms;
using Xunit;

namespace Bribelio.WinForms.Tests
{
    /// <summary>Sorting by clicked column with tie-break rules, and automatic grouping.</summary>
    public class ListViewExtenderTests : IDisposable
    {
        private readonly ListView m_listView;
        private readonly ListViewExtender m_extender;

        public ListViewExtenderTests()
        {
            m_listView = new ListView();
            m_listView.View = View.Details;
            m_listView.Columns.Add("Name");
            m_listView.Columns.Add("Owner");
            m_listView.Columns.Add("Size");
            Add("beta", "Public", 10);
            Add("alpha", "Public", 9);
            Add("delta", "Admin", 100);
            Add("gamma", "Admin", 2);

            m_extender = new ListViewExtender();
            m_extender.ListView = m_listView;

            // Owner ties break on Name; Size compares the numbers held in the tags.
            ListViewItemSorter sorter = new ListViewItemSorter(m_extender);
            ListViewSortColumnRules owner = new ListViewSortColumnRules(1);
            owner.SubSortColumnIndexes.Add(0);
            sorter.SortColumnRules.Add(owner);
            ListViewSortColumnRules size = new ListViewSortColumnRules(2);
            size.Comparer = new ListViewSubItemTagComparer();
            sorter.SortColumnRules.Add(size);
            m_listView.ListViewItemSorter = sorter;
            m_listView.Sorting = SortOrder.Ascending;
        }

        public void Dispose()
        {
            m_extender.Dispose();
            m_listView.Dispose();
        }

        private void Add(string name, string owner, int size)
        {
            ListViewItem item = new ListViewItem(name);
            item.SubItems.Add(owner);
            ListViewItem.ListViewSubItem sizeItem = item.SubItems.Add(size.ToString());
            // The tag holds the number, so the tag comparer orders 2, 9, 10, 100. Compared as
            // text, 10 and 100 would come before 2 and 9.
            sizeItem.Tag = size;
            m_listView.Items.Add(item);
        }

        private string Names()
        {
            return string.Join(",", m_listView.Items.Cast<ListViewItem>().Select(i => i.Text));
        }

        private void ClickColumn(int column)
        {
            // OnColumnClick is protected, so reflection raises ColumnClick as a real header click
            // would.
            MethodInfo onColumnClick = typeof(ListView).GetMethod("OnColumnClick", BindingFlags.Instance | BindingFlags.NonPublic);
            onColumnClick.Invoke(m_listView, new object[] { new ColumnClickEventArgs(column) });
        }

        [Fact]
        public void ColumnClicksSortByThatColumnAndToggleTheDirection()
        {
            ClickColumn(2);
            Assert.Equal(2, m_extender.SortColumn);
            Assert.Equal("gamma,alpha,beta,delta", Names()); // 2, 9, 10, 100: numbers, not text

            ClickColumn(2);
            Assert.Equal(SortOrder.Descending, m_listView.Sorting);
            Assert.Equal("delta,beta,alpha,gamma", Names());
        }

        [Fact]
        public void TiesOnTheSortColumnBreakOnTheSubSortColumn()
        {
            ClickColumn(1);
            Assert.Equal("delta,gamma,alpha,beta", Names()); // Admin tie, then Public tie, by name

            // Descending puts Public before Admin, while the Name tie-break stays ascending.
            ClickColumn(1);
            Assert.Equal("alpha,beta,delta,gamma", Names()); // Public first; ties stay in name order
        }

        [Fact]
        public void NoSortingLeavesClicksWithoutEffect()
        {
            // With Sorting set to None, a click changes neither SortColumn, still 0 from the
            // start, nor the item order.
            m_listView.Sorting = SortOrder.None;
            string before = Names();

            ClickColumn(2);

            Assert.Equal(0, m_extender.SortColumn);
            Assert.Equal(before, Names());
        }

        [Fact]
        public void AutoGroupByColumnTextMakesOneGroupPerText()
        {
            // Groups on the Owner column's text, so each item's group header must equal its Owner
            // sub-item.
            m_listView.ShowGroups = true;
            m_extender.AutoGroupColumn = 1;
            m_extender.AutoGroupStyle = ListViewAutoGroupStyle.ColumnValues;
            m_extender.AutoGroup();

            Assert.Equal(new[] { "Admin", "Public" },
                m_listView.Groups.Cast<ListViewGroup>().Select(g => g.Header).ToArray());
            Assert.All(m_listView.Items.Cast<ListViewItem>(), i => Assert.Equal(i.SubItems[1].Text, i.Group.Header));
        }

        [Fact]
        public void ColumnClickGroupsAroundAnItemWithoutTheGroupColumn()
        {
            // epsilon has no Owner sub-item. The click still builds the two groups and leaves
            // epsilon without a group.
            m_listView.Items.Add(new ListViewItem("epsilon"));
            m_extender.AutoGroupColumn = 1;
            m_extender.AutoGroupStyle = ListViewAutoGroupStyle.ColumnValues;

            ClickColumn(1);

            Assert.Equal(new[] { "Admin", "Public" },
                m_listView.Groups.Cast<ListViewGroup>().Select(g => g.Header).ToArray());
            Assert.Null(m_listView.Items.Cast<ListViewItem>().Single(i => i.Text == "epsilon").Group);
        }

        [Fact]
        public void AlphabeticalGroupsByUpperCasedFirstLetterInSortOrder()
        {
            m_extender.AutoGroupColumn = 1;
            m_extender.AutoGroupStyle = ListViewAutoGroupStyle.Alphabetical;
            // Descending puts the P group first. The second group, A, holds delta and gamma.
            m_listView.Sorting = SortOrder.Descending;
            m_extender.AutoGroup();

            Assert.Equal(new[] { "P", "A" }, m_listView.Groups.Cast<ListViewGroup>().Select(g => g.Header).ToArray());
            Assert.Equal(2, m_listView.Groups[1].Items.Count);

            m_extender.AutoGroupStyle = ListViewAutoGroupStyle.None;
            m_extender.AutoGroup();
            Assert.Equal(2, m_listView.Groups.Count); // None leaves the groups as they are
        }
    }
}
