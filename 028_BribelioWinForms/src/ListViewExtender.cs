/*
 * Attaches to one ListView and adds behaviour on top of it: a click on a column header sorts by
 * that column or reverses the order, the sorted column gets a header arrow and shading, and items
 * can be put into groups built from one column's text. The ListView property subscribes the
 * handlers and turns on owner drawing; detaching undoes this. Settings are kept in fields and
 * pushed to the native controls by the three Update methods through Win32 messages. Column clicks,
 * Invalidated events, property setters and AutoGroup all call these Update methods, so the header,
 * shading and groups follow each change.
 */
#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;
using System.Windows.Forms;

using Bribelio.Win32;

namespace Bribelio.WinForms
{
    /// <summary>Extends the inherent functionality of .NET's ListView control.</summary>
    [ToolboxItem(true), DesignTimeVisible(true)]
    public class ListViewExtender : Component, ISortColumnProvider
    {
        #region Private Variables

        /// <summary>
        /// Container built by InitializeComponent and disposed in Dispose; this class adds nothing
        /// to it.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// The extended ListView, or null when detached. Every handler and Update method returns
        /// early while this is null.
        /// </summary>
        private ListView m_listView;

        private bool m_showSortColumnArrow;
        private bool m_showShadedSortColumn;
        /// <summary>
        /// Zero-based sort column, kept even while ListView.Sorting is None so the arrow and
        /// shading can come back when sorting is turned on again.
        /// </summary>
        private int m_sortColumnIndex;

        /// <summary>
        /// Only read by UpdateGroupings; changing it does not regroup by itself.
        /// </summary>
        private ListViewAutoGroupStyle m_groupStyle;
        private int m_groupColumnIndex;

        #endregion

        #region Constructor & Destructor

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Assigning null through the property, not the field, unsubscribes the handlers
                // and clears the arrow. Otherwise the ListView's event delegates would still
                // reference this disposed component.
                if (m_listView != null)
                {
                    ListView = null;
                }

                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        /// <summary>
        /// Chains with a null container, so the component is not registered anywhere for disposal.
        /// </summary>
        public ListViewExtender()
            : this(null)
        {
        }

        public ListViewExtender(System.ComponentModel.IContainer container)
        {
            if (container != null)
            {
                // Registers this component with the container, so it is disposed along with it.
                container.Add(this);
            }            

            //
            // Required for Windows.Forms Class Composition Designer support
            //
            this.InitializeComponent();

            // Initialize variables
            m_listView = null;

            m_showSortColumnArrow = true;
            m_showShadedSortColumn = true;
            m_sortColumnIndex = 0;

            m_groupStyle = ListViewAutoGroupStyle.None;
            m_groupColumnIndex = 0;
        }

        #region Private Methods
        /// <summary>
        /// Runs on each invalidation of the ListView. It puts the explorer theme back on and
        /// re-applies the arrow and shading, which the native controls may lose, for example after
        /// the handle is recreated.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "Bribelio.Win32.NativeMethods.SetWindowTheme(System.IntPtr,System.String,System.String)")]
        private void m_listView_Invalidated(object sender, InvalidateEventArgs e)
        {
            if (m_listView == null)
            {
                return;
            }

            // Show the Explorer theme if the operating system supports the Themes.

            if (System.Windows.Forms.OSFeature.Feature.IsPresent(System.Windows.Forms.OSFeature.Themes))
            {
                NativeMethods.SetWindowTheme(m_listView.Handle, "explorer", null);
            }


            // May need to re-set the column arrows

            UpdateColumnArrow(m_sortColumnIndex, m_listView.Sorting);

            // May need to re-set the shaded column

            UpdateShadedSortedColumn();
        }

        #region Sorting
        private void m_listView_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            if (e == null)
            {
                return;
            }

            if (m_listView == null)
            {
                return;
            }

            // With Sorting set to None, header clicks do nothing, so sorting has to be switched on
            // before clicks have any effect.
            if (m_listView.Sorting == SortOrder.None)
            {
                return;
            }

            // A click on a new column goes through SortColumn, which moves the arrow and shading
            // and keeps the current direction. A click on the current column reverses it: clicking
            // column 2 while sorted Ascending on column 2 gives Descending.
            if (e.Column != m_sortColumnIndex)
            {
                SortColumn = e.Column;
            }
            else
            {
                if (m_listView.Sorting == SortOrder.Ascending)
                {
                    m_listView.Sorting = SortOrder.Descending;
                }
                else
                {
                    m_listView.Sorting = SortOrder.Ascending;
                }

                UpdateColumnArrow(e.Column, m_listView.Sorting);
                UpdateShadedSortedColumn();
            }

            // Groups are rebuilt after the sort so that group order follows the new direction.
            m_listView.Sort();

            UpdateGroupings();
        }
        #endregion

        private void m_listView_DrawColumnHeader(object sender, DrawListViewColumnHeaderEventArgs e)
        {
            // OwnerDraw is on only so the draw events exist. Each handler asks for default
            // drawing, so the system still draws headers, items and subitems.
            e.DrawDefault = true;
        }
        private void m_listView_DrawItem(object sender, DrawListViewItemEventArgs e)
        {
            e.DrawDefault = true;
        }
        private void m_listView_DrawSubItem(object sender, DrawListViewSubItemEventArgs e)
        {
            e.DrawDefault = true;
        }
        #endregion

        #region Public Properties

        /// <summary>Gets or sets the ListView control to be extended.</summary>
        [DefaultValue(typeof(ListView), "Nothing"), Description("The ListView control to be extended.")]
        public ListView ListView
        {
            get
            {
                return m_listView;
            }
            set
            {
                // A reference comparison; assigning the view that is already attached would
                // otherwise subscribe the handlers a second time.
                if ((object)value == (object)m_listView)					// Nothing to do
                {
                    return;
                }

                if (m_listView != null)
                {
                    m_listView.ColumnClick -= m_listView_ColumnClick;
                    m_listView.Invalidated -= m_listView_Invalidated;

                    m_listView.DrawColumnHeader -= m_listView_DrawColumnHeader;
                    m_listView.DrawItem -= m_listView_DrawItem;
                    m_listView.DrawSubItem -= m_listView_DrawSubItem;

                    // Leaves the old view with normal drawing and no arrow on the previous sort
                    // column. Its sort order and groups are left as they are.
                    m_listView.OwnerDraw = false;
                    UpdateColumnArrow(m_sortColumnIndex, System.Windows.Forms.SortOrder.None);
                }

                m_listView = value;

                if (m_listView != null)
                {
                    m_listView.ColumnClick += m_listView_ColumnClick;
                    m_listView.Invalidated += m_listView_Invalidated;

                    m_listView.DrawColumnHeader += m_listView_DrawColumnHeader;
                    m_listView.DrawItem += m_listView_DrawItem;
                    m_listView.DrawSubItem += m_listView_DrawSubItem;

                    // DoubleBuffered is protected on Control, so it is set through reflection with
                    // NonPublic binding to reduce flicker.
                    m_listView.GetType().InvokeMember("DoubleBuffered",
                        System.Reflection.BindingFlags.SetProperty |
                        System.Reflection.BindingFlags.Instance |
                        System.Reflection.BindingFlags.NonPublic, null, m_listView, new object[] { true }, System.Globalization.CultureInfo.InvariantCulture);

                    m_listView.OwnerDraw = true;

                    // May need to re-set the column arrows

                    UpdateColumnArrow(m_sortColumnIndex, m_listView.Sorting);

                    // May need to re-set the shaded column

                    UpdateShadedSortedColumn();

                    // May need to update group assignments

                    UpdateGroupings();

                    // Force a refresh of the control

                    m_listView.Invalidate();
                }
            }
        }

        /// <summary>Gets or sets whether the ListView is to show an arrow indicating sorting is enabled.</summary>
        [DefaultValue((bool)true), Description("Set TRUE to show a column arrow in the ListView's header when sorting is enabled.")]
        public bool ShowSortColumnArrow
        {
            get
            {
                return m_showSortColumnArrow;
            }
            set
            {
                // The arrow is redrawn only when the flag changes. When the flag is false,
                // UpdateColumnArrow replaces the requested order with None, which removes the
                // marker.
                if (m_showSortColumnArrow == value)				// Nothing to do
                {
                    return;
                }

                m_showSortColumnArrow = value;

                // Update the column arrows

                UpdateColumnArrow(m_sortColumnIndex, SortOrder);
            }
        }

        /// <summary>Gets or sets whether to shade the current sorted column.</summary>
        /// <remarks>The shading only applies to Windows operating systems that support themes, that is XP and later. Also, the shaded
        /// column's text will appear black even if the ListView ForeColor is set white.</remarks>
        [DefaultValue((bool)true), Description("Set TRUE to show a shaded SortColumn. This only applies if Sorting is enabled and one Windows XP or higher operating systems.")]
        public bool ShowShadedSortColumn
        {
            get
            {
                return m_showShadedSortColumn;
            }
            set
            {
                if (m_showShadedSortColumn == value)			// Nothing to do
                {
                    return;
                }

                m_showShadedSortColumn = value;
                // Shading reads the flag inside UpdateShadedSortedColumn, so the field must be
                // assigned first.
                UpdateShadedSortedColumn();
            }
        }

        /// <summary>Gets or sets column used in sorting ListView items.</summary>
        /// <value>Zero based index for column.</value>
        /// <remarks>Unlike ListView.Sorting this property can be set and read at design-time.</remarks>
        /// <exception cref="System.ArgumentException">Generated if an attempt is made to set this property to an out of range value.</exception>
        [DefaultValue((int)0), Description("Zero based index to the ListView's current sort column. Ignored if ListView.Sorting is set to None.")]
        public int SortColumn
        {
            get
            {
                return m_sortColumnIndex;
            }
            set
            {
                // Without an attached ListView the value is dropped, not stored, so it should be
                // set after ListView.
                if (m_listView == null)			// Nothing to do
                {
                    return;
                }

                // Checked against the current columns: with three columns only 0 to 2 are
                // accepted, and a view with no columns rejects every value.
                if (value < 0 ||
                    value >= m_listView.Columns.Count)
                {
                    throw new ArgumentException("ListView sort column index is out of range.");
                }

                if (m_sortColumnIndex == value)		// Nothing to do
                {
                    return;
                }

                // The old column's arrow is cleared while m_sortColumnIndex still points at it.
                // Updating the index first would leave a stale arrow.
                UpdateColumnArrow(m_sortColumnIndex, SortOrder.None);

                m_sortColumnIndex = value;
                UpdateShadedSortedColumn();

                // Mimic ListView's behavior, where setting the SortColumn, sorts the items immediately

                if (m_listView.Sorting != SortOrder.None)
                {
                    UpdateColumnArrow(m_sortColumnIndex, m_listView.Sorting);
                    m_listView.Sort();
                }
            }
        }

        /// <summary>
        /// Passes through to ListView.Sorting and reads None while detached. Setting it does not
        /// redraw the arrow or shading; those follow on the next invalidation or header click.
        /// </summary>
        [Browsable(false)]
        public SortOrder SortOrder
        {
            get
            {
                if (m_listView == null)
                {
                    return System.Windows.Forms.SortOrder.None;
                }
                return m_listView.Sorting;
            }
            set
            {
                if (m_listView != null)
                {
                    m_listView.Sorting = value;
                }
            }
        }

        /// <summary>
        /// Stored only. Groups change on the next AutoGroup call, column click or ListView
        /// assignment.
        /// </summary>
        [Description("Indicates how the items in the ListView should be automatically grouped. Ignored if ListView.ShowGroups is set to FALSE. Also ignored on operating systems older than Windows XP.")]
        [DefaultValue(typeof(Bribelio.WinForms.ListViewAutoGroupStyle), "None")]
        public Bribelio.WinForms.ListViewAutoGroupStyle AutoGroupStyle
        {
            get
            {
                return m_groupStyle;
            }
            set
            {
                if (m_groupStyle == value)
                {
                    return;
                }

                m_groupStyle = value;
            }
        }

        [Description("Zero based index to a ListView column to group by. Ignored if AutoGroupStyle is set to None.")]
        [DefaultValue((int)0)]
        public int AutoGroupColumn
        {
            get
            {
                return m_groupColumnIndex;
            }
            set
            {
                if (m_groupColumnIndex == value)
                {
                    return;
                }

                // This index is not range checked. An item with no subitem at this index gets no
                // group while grouping runs.
                m_groupColumnIndex = value;
            }
        }
        #endregion

        #region Methods

        /// <summary>Forces a refresh of any column grouping.</summary>
        public void AutoGroup()
        {
            // Needed after items or AutoGroupStyle/AutoGroupColumn change, because none of these
            // regroup by themselves.
            UpdateGroupings();
        }
        #endregion

        #region GUI Updates / Actions

        /// <summary>
        /// Sets or clears the up/down marker on one header column. It reads the column's format
        /// flags first and returns without sending the set message when nothing would change.
        /// </summary>
        private void UpdateColumnArrow(int columnIndex, SortOrder sortState)
        {
            if (m_listView == null)			// Nothing to do
            {
                return;
            }

            if (columnIndex < 0 ||
                columnIndex >= m_listView.Columns.Count)
            {
                return;
            }

            IntPtr handle = NativeMethods.GetDlgItem(m_listView.Handle, 0);		// Get handle to ListView's header control

            if (handle == IntPtr.Zero)
            {
                return;		// Don't do this
            }

            // Header message ids, expressed as offsets from the header message base.
            const int HDM_GETITEMW = 4608 + 11;
            const int HDM_SETITEMW = 4608 + 12;
            const HDF sortFlagsMask = (HDF)0xF1FF;

            HDITEM hdi = new HDITEM();

            // Only the format member is requested and written back, so width, text and other
            // header settings are left as they are.
            hdi.mask = HDI.FORMAT;

            int status = NativeMethods.SendMessage(handle, HDM_GETITEMW, new IntPtr(columnIndex), ref hdi);

            // Only results 0 and 1 go on; any other value ends the method without changes.
            if (status != 0 &&
                status != 1)						// Failure
            {
                return;
            }

            if (m_showSortColumnArrow == false)			// Hide any existing arrows
            {
                sortState = System.Windows.Forms.SortOrder.None;
            }

            // If we're indented to hide the arrow, remove any existing sort markers

            switch (sortState)
            {
                case SortOrder.None:
                    // Returns early when neither marker is set; otherwise the mask strips the bits
                    // outside it and the result is written back.
                    if ((hdi.fmt & (HDF.SORTUP | HDF.SORTDOWN)) == 0)			// Nothing to do
                    {
                        return;
                    }

                    hdi.fmt &= sortFlagsMask;

                    break;

                case SortOrder.Ascending:
                    // A marker already in the requested direction needs no message. Otherwise the
                    // bits outside the mask are cleared before the new marker is or'ed in.
                    if ((hdi.fmt & HDF.SORTUP) != 0)			// Nothing to do
                    {
                        return;
                    }

                    hdi.fmt &= sortFlagsMask;
                    hdi.fmt |= HDF.SORTUP;

                    break;

                case SortOrder.Descending:
                    if ((hdi.fmt & HDF.SORTDOWN) != 0)			// Nothing to do
                    {
                        return;
                    }

                    hdi.fmt &= sortFlagsMask;
                    hdi.fmt |= HDF.SORTDOWN;

                    break;

                default:
                    // Reached only for a SortOrder value outside the three named members.
                    Debug.Assert(false);
                    return;
            }

            status = NativeMethods.SendMessage(handle, HDM_SETITEMW, new IntPtr(columnIndex), ref hdi);
        }

        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "Bribelio.Win32.NativeMethods.SendMessage(System.IntPtr,System.Int32,System.IntPtr,System.IntPtr)")]
        void UpdateShadedSortedColumn()
        {
            if (m_listView == null)			// Nothing to do
            {
                return;
            }

            int column;

            // Shading needs all four conditions. For example, sort column 5 on a three-column view
            // falls to -1.
            if (m_showShadedSortColumn &&
                m_listView.Sorting != SortOrder.None &&
                m_sortColumnIndex >= 0 &&
                m_sortColumnIndex < m_listView.Columns.Count)
            {
                column = m_sortColumnIndex;
            }
            else
            {
                // -1 names no column, so the message leaves no column shaded.
                column = -1;
            }

            const int LVM_SETSELECTEDCOLUMN = 4096 + 140;

            // Sent on each call, even when the shaded column is unchanged.
            NativeMethods.SendMessage(m_listView.Handle, LVM_SETSELECTEDCOLUMN, new IntPtr(column), IntPtr.Zero);
        }

        [SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId = "hresult")]
        void UpdateGroupings()
        {
            if (m_listView == null)			// Nothing to do
            {
                return;
            }

            if (m_groupStyle == ListViewAutoGroupStyle.None)
            {
                return;
            }

            if (this.DesignMode)		// Grouping doesn't work in Designer mode.
            {
                return;
            }

            // Maps a group name to its single ListViewGroup, so every item with the same name
            // shares one group.
            Dictionary<string, ListViewGroup> groupList = new Dictionary<string, ListViewGroup>();

            // Assignments are collected first and applied only after the group collection is
            // rebuilt, because Groups.Clear runs in between.
            List<Bribelio.Core.Collections.Tuple<ListViewItem, ListViewGroup>> assignedList = new List<Bribelio.Core.Collections.Tuple<ListViewItem, ListViewGroup>>();

            foreach (ListViewItem item in m_listView.Items)
            {
                ListViewGroup group;
                string groupName = string.Empty;

                switch (m_groupStyle)
                {
                    case ListViewAutoGroupStyle.ColumnText:
                        {
                            // SubItems[0] is the item's own text, so column 0 groups by the first
                            // column. An index past the item's subitems gives an empty name.
                            groupName = m_groupColumnIndex < item.SubItems.Count ? item.SubItems[m_groupColumnIndex].Text : string.Empty;
                            break;
                        }
                    case ListViewAutoGroupStyle.Alphabetical:
                        {
                            groupName = m_groupColumnIndex < item.SubItems.Count ? item.SubItems[m_groupColumnIndex].Text : string.Empty;
                            if (groupName.Length > 0)
                            {
                                // Only the first character, upper-cased in the current UI culture,
                                // is kept: "apple" and "Avocado" both go to group "A".
                                groupName = groupName.Substring(0, 1).ToUpper(System.Globalization.CultureInfo.CurrentUICulture);
                            }
                            break;
                        }
                }

                // An empty name, from blank text or a missing subitem, leaves the item with no
                // group.
                if (groupName.Length > 0)
                {
                    if (!groupList.TryGetValue(groupName, out group))
                    {
                        // The name is used for both the key and the header text.
                        group = new ListViewGroup(groupName, groupName);
                        groupList.Add(groupName, group);
                    }
                }
                else
                {
                    group = null;
                }

                assignedList.Add(new Bribelio.Core.Collections.Tuple<ListViewItem,ListViewGroup>(item, group));
            }

            // Remove any existing groups
           
            // Held in one update: Mono lays the items out on every group added, while they still
            // point at the groups just cleared, and divides by zero.
            m_listView.BeginUpdate();
            m_listView.Groups.Clear();

            // Update the ListView's group collection with our new groups

            if (groupList.Count > 0)
            {
                // Group order follows the sort direction; with Sorting None the names stay in the
                // order the dictionary returns its keys.
                string[] groupNames = new string[groupList.Count];
                groupList.Keys.CopyTo(groupNames, 0);

                if (m_listView.Sorting != SortOrder.None)
                {
                    // Uses the default string comparison for the current culture, not an ordinal
                    // one.
                    Array.Sort(groupNames);

                    if (m_listView.Sorting == SortOrder.Descending)
                    {
                        Array.Reverse(groupNames);
                    }
                }

                foreach (string s in groupNames)
                {
                    ListViewGroup group = groupList[s];
                    m_listView.Groups.Add(group);
                }
            }
            foreach (Bribelio.Core.Collections.Tuple<ListViewItem, ListViewGroup> pair in assignedList)
            {
                // Runs after the groups are added. With an empty groupList every item is set to no
                // group.
                pair.Item1.Group = pair.Item2;
            }
            m_listView.EndUpdate();
        }

        #endregion
    }
}
