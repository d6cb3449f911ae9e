/*
 * Two comparers sort ListView sub-items, and each works through both the generic and the
 * non-generic IComparer. The non-generic Compare casts its arguments with as, so the typed
 * overload sees anything that is not a sub-item as null. One comparer orders by Text. The other
 * orders by Tag, using a replaceable custom IComparer or the tags' own IComparable.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "SubItem")]
    public class ListViewSubItemTextComparer : IComparer<ListViewItem.ListViewSubItem>, IComparer
    {
        public ListViewSubItemTextComparer()
        {
        }

        #region IComparer Members

        public int Compare(object x, object y)
        {
            // A string or any other object that is not a sub-item is not rejected; it is compared
            // as a null sub-item.
            return Compare(x as ListViewItem.ListViewSubItem, y as ListViewItem.ListViewSubItem);
        }

        #endregion

        #region IComparer<ListViewSubItem> Members

        public int Compare(ListViewItem.ListViewSubItem x, ListViewItem.ListViewSubItem y)
        {
            // A null sub-item counts as empty text. For example, null against "a" compares "" with
            // "a", which is negative, so the null sorts first.
            string xText = string.Empty;
            string yText = string.Empty;

            if (x != null)
            {
                xText = x.Text;
            }

            if (y != null)
            {
                yText = y.Text;
            }

            // Current-culture rules make the order depend on the thread's culture rather than on
            // character codes.
            return String.Compare(xText, yText, StringComparison.CurrentCulture);
        }

        #endregion
    }

    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "SubItem")]
    public class ListViewSubItemTagComparer : IComparer<ListViewItem.ListViewSubItem>, IComparer
    {
        /// <summary>
        /// This field is optional. When it is null, Compare falls back to the tags' IComparable
        /// implementation.
        /// </summary>
        IComparer m_tagComparer;

        public ListViewSubItemTagComparer()
            : this(null)
        {
        }

        public ListViewSubItemTagComparer(IComparer tagComparer)
        {
            m_tagComparer = tagComparer;
        }

        public IComparer CustomComparer
        {
            get { return m_tagComparer; }
            set { m_tagComparer = value;  }
        }

        #region IComparer Members

        public int Compare(object x, object y)
        {
            return Compare(x as ListViewItem.ListViewSubItem, y as ListViewItem.ListViewSubItem);
        }

        #endregion

        #region IComparer<ListViewSubItem> Members

        public int Compare(ListViewItem.ListViewSubItem x, ListViewItem.ListViewSubItem y)
        {
            // Null sub-items sort first and two nulls are equal. These checks run before the
            // custom comparer, so it never gets a null sub-item, though it can get null tags.
            if (x == null && y == null)
            {
                return 0;
            }
            if (x == null) 
            {
                return -1;
            }
            if (y == null)
            {
                return 1;
            }
            if (m_tagComparer != null)
            {
                return m_tagComparer.Compare(x.Tag, y.Tag);
            }

            // Tags that are not IComparable are treated like null tags.
            IComparable xTag = x.Tag as IComparable;
            IComparable yTag = y.Tag as IComparable;
            if (xTag == null && yTag == null)
            {
                return 0;
            }
            if (xTag == null)
            {
                return -1;
            }

            // xTag is non-null here, but yTag may be null or of another type; the result is
            // whatever xTag.CompareTo returns for it.
            return xTag.CompareTo(yTag);
        }

        #endregion
    }

}
