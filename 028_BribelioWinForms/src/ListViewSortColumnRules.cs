/*
 * Holds the sort settings for one list view column: its index, a comparer for sub-item values, and
 * an ordered set of further column indexes used as tie-breakers. The comparer starts as a sub-item
 * text comparer and can be replaced, while the sub-sort set starts empty and callers fill it
 * through its property. Equality and hashing look only at the column index, so two rule objects
 * for the same column are equal even with different comparers or sub-sort columns.
 */
using System;
using System.Globalization;
using Bribelio.Core.Collections;

namespace Bribelio.WinForms
{
    public class ListViewSortColumnRules
    {
        private int m_columnIndex;
        private OrderedSet<int> m_subSortColumnIndexes;
        private System.Collections.IComparer m_subItemComparer;

        /// <summary>
        /// Negative indexes are rejected, so every instance refers to column zero or higher.
        /// </summary>
        public ListViewSortColumnRules(int columnIndex)
        {
            if (columnIndex < 0)
            {
                throw new ArgumentOutOfRangeException("columnIndex", "Column index cannot be less than zero.");
            }

            m_columnIndex = columnIndex;
            m_subSortColumnIndexes = new OrderedSet<int>();
            m_subItemComparer = new ListViewSubItemTextComparer();
        }

        public override string ToString()
        {
            return "Column " + m_columnIndex.ToString(CultureInfo.CurrentUICulture);
        }

        #region Properties

        public int ColumnIndex
        {
            get
            {
                return m_columnIndex;
            }
        }

        public System.Collections.IComparer Comparer
        {
            get
            {
                return m_subItemComparer;
            }
            set
            {
                m_subItemComparer = value;
            }
        }

        // Column indexes to sort by if the initial sort produces no result
        public OrderedSet<int> SubSortColumnIndexes
        {
            get
            {
                return m_subSortColumnIndexes;
            }
        }

        #endregion

        #region Equality and Hashing

        /// <summary>
        /// A null argument gives false rather than throwing, and only ColumnIndex is compared.
        /// </summary>
        public bool Equals(ListViewSortColumnRules column)
        {
            if (ReferenceEquals(column, null))
            {
                return false;
            }

            return column.ColumnIndex == m_columnIndex;
        }

        public override bool Equals(object obj)
        {
            ListViewSortColumnRules converted = obj as ListViewSortColumnRules;
            if (ReferenceEquals(converted, null))
            {
                return false;
            }

            return this.Equals(converted);
        }

        /// <summary>
        /// The same reference, including both null, gives true, and a null first argument with a
        /// non-null second gives false. Otherwise the instance Equals handles a null second
        /// argument.
        /// </summary>
        public static bool Equals(ListViewSortColumnRules column1, ListViewSortColumnRules column2)
        {
            if (ReferenceEquals(column1, column2))
            {
                return true;
            }
            else if (ReferenceEquals(column1, null))
            {
                return false;
            }
            else
            {
                return column1.Equals(column2);
            }
        }

        /// <summary>
        /// Routing through the static Equals lets comparisons against null work without a null
        /// dereference.
        /// </summary>
        public static bool operator ==(ListViewSortColumnRules column1, ListViewSortColumnRules column2)
        {
            return Equals(column1, column2);
        }

        public static bool operator !=(ListViewSortColumnRules column1, ListViewSortColumnRules column2)
        {
            return !Equals(column1, column2);
        }

        /// <summary>
        /// The hash is the index itself, matching Equals, so rules for column 3 hash to 3.
        /// </summary>
        public override int GetHashCode()
        {
            return m_columnIndex;
        }

        #endregion
    }
}
