using System;
using System.Collections;
using System.Windows.Forms;
using Bribelio.Core.Collections;
using Bribelio.Win32;

namespace Bribelio.WinForms
{
    /// <summary>
    /// Compares ListView items by the sort column and direction of a sort column provider (a
    /// <see cref="ListViewExtender"/>), so clicking a column header sorts by that column. A
    /// column's rules give the comparer for its sub-items and the columns that break ties; a column
    /// without rules compares sub-item text and leaves ties alone.
    /// </summary>
    public class ListViewItemSorter : IComparer
    {
        private ISortColumnProvider m_sortColumnProvider;
        private OrderedSet<ListViewSortColumnRules> m_sortColumnRules;

        public ListViewItemSorter(ISortColumnProvider sortColumnProvider)
        {
            if (sortColumnProvider == null)
            {
                throw new ArgumentNullException("sortColumnProvider");
            }

            m_sortColumnProvider = sortColumnProvider;
            // Rules are equal when their column index is, so one column holds one rule set; a
            // second Add for the same column is ignored.
            m_sortColumnRules = new OrderedSet<ListViewSortColumnRules>();
        }

        #region Properties

        public ISortColumnProvider SortColumnProvider
        {
            get { return m_sortColumnProvider; }
        }

        public OrderedSet<ListViewSortColumnRules> SortColumnRules
        {
            get { return m_sortColumnRules; }
        }

        #endregion

        #region IComparer Members

        public int Compare(object x, object y)
        {
            ListViewItem xItem = x as ListViewItem;
            ListViewItem yItem = y as ListViewItem;

            SortOrder sortOrder = m_sortColumnProvider.SortOrder;
            if (sortOrder == SortOrder.None)
            {
                return 0;
            }

            int column = m_sortColumnProvider.SortColumn;
            int result = CompareColumn(xItem, yItem, column);

            // The direction applies to the sort column; tie-break columns keep their ascending
            // order, so equal rows stay in, for example, name order.
            if (sortOrder == SortOrder.Descending)
            {
                result = -result;
            }

            if (result == 0)
            {
                ListViewSortColumnRules rules = FindRules(column);
                if (rules != null)
                {
                    foreach (int subSortColumn in rules.SubSortColumnIndexes)
                    {
                        result = CompareColumn(xItem, yItem, subSortColumn);
                        if (result != 0)
                        {
                            break;
                        }
                    }
                }
            }

            return result;
        }

        #endregion

        #region Private Methods

        private ListViewSortColumnRules FindRules(int column)
        {
            int index = m_sortColumnRules.IndexOf(new ListViewSortColumnRules(column));
            if (index < 0)
            {
                return null;
            }
            return m_sortColumnRules[index];
        }

        private int CompareColumn(ListViewItem xItem, ListViewItem yItem, int column)
        {
            ListViewSortColumnRules rules = FindRules(column);
            IComparer comparer = (rules != null && rules.Comparer != null) ? rules.Comparer : new ListViewSubItemTextComparer();

            return comparer.Compare(SubItemOf(xItem, column), SubItemOf(yItem, column));
        }

        /// <summary>An item may have fewer sub-items than the list has columns: a missing one is
        /// null, which the comparers sort as empty.</summary>
        private static ListViewItem.ListViewSubItem SubItemOf(ListViewItem item, int column)
        {
            if (item == null || column < 0 || column >= item.SubItems.Count)
            {
                return null;
            }
            return item.SubItems[column];
        }

        #endregion
    }
}
