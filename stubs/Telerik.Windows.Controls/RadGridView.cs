// Stands in for Telerik's RadGridView, built on WPF's DataGrid: its own SelectionChanged
// (SelectionChangeEventArgs) and SelectionMode (System.Windows.Controls.SelectionMode), RowLoaded,
// DataLoaded, AddingNewDataItem (cancellable), Deleting (cancellable, Delete key), RowInEditMode,
// groups shown as expanders whose expanding can be cancelled (GroupRowIsExpandedChanging),
// ExpandAllGroups, Rebind, NewRowPosition (a new row only where set, as in Telerik), and the
// search panel (ShowSearchPanel, SearchPanelVisibilityChanged) that filters the rows.
// Auto-generated columns are GridViewDataColumns, as the callers cast them.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Controls.GridView.SearchPanel;

namespace Telerik.Windows.Controls
{
    public class RadGridView : DataGrid
    {
        public static readonly new RoutedEvent SelectionChangedEvent =
            EventManager.RegisterRoutedEvent(nameof(SelectionChanged), RoutingStrategy.Bubble,
                typeof(EventHandler<SelectionChangeEventArgs>), typeof(RadGridView));

        public static readonly new DependencyProperty SelectionModeProperty =
            DependencyProperty.Register(nameof(SelectionMode), typeof(SelectionMode), typeof(RadGridView),
                new PropertyMetadata(SelectionMode.Single, OnSelectionModeChanged));

        public static readonly DependencyProperty ShowSearchPanelProperty =
            DependencyProperty.Register(nameof(ShowSearchPanel), typeof(bool), typeof(RadGridView),
                new PropertyMetadata(false, OnShowSearchPanelChanged));

        public static readonly DependencyProperty ShowGroupPanelProperty =
            DependencyProperty.Register(nameof(ShowGroupPanel), typeof(bool), typeof(RadGridView),
                new PropertyMetadata(true));

        /// <summary>
        /// Top and Bottom both only set CanUserAddRows, and DataGrid keeps its new-item row at the
        /// end, so Top still puts the new row at the bottom, unlike Telerik.
        /// </summary>
        public static readonly DependencyProperty NewRowPositionProperty =
            DependencyProperty.Register(nameof(NewRowPosition), typeof(GridViewNewRowPosition), typeof(RadGridView),
                new PropertyMetadata(GridViewNewRowPosition.None,
                    (d, e) => ((DataGrid)d).CanUserAddRows = (GridViewNewRowPosition)e.NewValue != GridViewNewRowPosition.None));

        private readonly Dictionary<CollectionViewGroup, GridViewGroupRow> groupRows =
            new Dictionary<CollectionViewGroup, GridViewGroupRow>();

        private readonly GridViewSearchPanel searchPanel;
        private bool dataLoadedPending;

        public RadGridView()
        {
            CanUserAddRows = false;
            base.SelectionMode = DataGridSelectionMode.Single;
            GroupStyle.Add(CreateGroupStyle());

            searchPanel = new GridViewSearchPanel(this) { Visibility = Visibility.Collapsed };
            searchPanel.SearchTextChanged += (sender, e) => ApplySearch(searchPanel.SearchText);
        }

        public new event EventHandler<SelectionChangeEventArgs> SelectionChanged
        {
            add => AddHandler(SelectionChangedEvent, value);
            remove => RemoveHandler(SelectionChangedEvent, value);
        }

        public event EventHandler<RowLoadedEventArgs> RowLoaded;

        public event EventHandler<EventArgs> DataLoaded;

        public event EventHandler<GridViewAddingNewEventArgs> AddingNewDataItem;

        public event EventHandler<GridViewDeletingEventArgs> Deleting;

        public event EventHandler<GroupRowCancelEventArgs> GroupRowIsExpandedChanging;

        public event EventHandler<VisibilityChangedEventArgs> SearchPanelVisibilityChanged;

        public new SelectionMode SelectionMode
        {
            get => (SelectionMode)GetValue(SelectionModeProperty);
            set => SetValue(SelectionModeProperty, value);
        }

        public bool ShowSearchPanel
        {
            get => (bool)GetValue(ShowSearchPanelProperty);
            set => SetValue(ShowSearchPanelProperty, value);
        }

        /// <summary>
        /// Kept for the XAML that sets it; this grid has no group panel to show.
        /// </summary>
        public bool ShowGroupPanel
        {
            get => (bool)GetValue(ShowGroupPanelProperty);
            set => SetValue(ShowGroupPanelProperty, value);
        }

        public GridViewNewRowPosition NewRowPosition
        {
            get => (GridViewNewRowPosition)GetValue(NewRowPositionProperty);
            set => SetValue(NewRowPositionProperty, value);
        }

        /// <summary>
        /// The row being edited, null when none is.
        /// </summary>
        public DataGridRow RowInEditMode { get; private set; }

        public void ExpandAllGroups()
        {
            foreach (var groupRow in groupRows.Values)
            {
                groupRow.Expand();
            }
        }

        /// <summary>
        /// Rebuilds the rows from the items, so that changed column bindings take effect.
        /// </summary>
        public void Rebind()
        {
            Items.Refresh();
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // The search panel goes above the grid's scroll viewer, inside the template's border.
            if (VisualTreeHelper.GetChildrenCount(this) > 0 &&
                VisualTreeHelper.GetChild(this, 0) is Border border &&
                border.Child is UIElement inner && !(inner is DockPanel))
            {
                border.Child = null;
                var dock = new DockPanel { LastChildFill = true };
                DockPanel.SetDock(searchPanel, Dock.Top);
                dock.Children.Add(searchPanel);
                dock.Children.Add(inner);
                border.Child = dock;
            }
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            RaiseEvent(new SelectionChangeEventArgs(SelectionChangedEvent,
                e.RemovedItems.Cast<object>().ToList(), e.AddedItems.Cast<object>().ToList()));
        }

        protected override void OnAutoGeneratingColumn(DataGridAutoGeneratingColumnEventArgs e)
        {
            base.OnAutoGeneratingColumn(e);
            e.Column = new GridViewDataColumn
            {
                Header = e.PropertyName,
                DataMemberBinding = new Binding(e.PropertyName),
                IsReadOnly = e.Column.IsReadOnly
            };
        }

        protected override void OnLoadingRow(DataGridRowEventArgs e)
        {
            base.OnLoadingRow(e);
            // Only rows of the DataGrid raise RowLoaded here; Telerik also raises it for its
            // header and footer rows.
            RowLoaded?.Invoke(this, new RowLoadedEventArgs(e.Row, e.Row.Item));
        }

        protected override void OnItemsSourceChanged(System.Collections.IEnumerable oldValue, System.Collections.IEnumerable newValue)
        {
            base.OnItemsSourceChanged(oldValue, newValue);
            groupRows.Clear();
            ApplySearch(searchPanel?.SearchText);
            RaiseDataLoaded();
        }

        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);
            RaiseDataLoaded();
        }

        protected override void OnAddingNewItem(AddingNewItemEventArgs e)
        {
            base.OnAddingNewItem(e);
            var args = new GridViewAddingNewEventArgs();
            AddingNewDataItem?.Invoke(this, args);
            if (args.Cancel)
            {
                // The grid has already begun the new row; it is dropped again once that settles.
                Dispatcher.BeginInvoke(DispatcherPriority.Input,
                    new Action(() => CancelEdit(DataGridEditingUnit.Row)));
            }
        }

        protected override void OnExecutedDelete(ExecutedRoutedEventArgs e)
        {
            var args = new GridViewDeletingEventArgs(SelectedItems.Cast<object>().ToList());
            Deleting?.Invoke(this, args);
            if (args.Cancel)
            {
                e.Handled = true;
                return;
            }

            base.OnExecutedDelete(e);
        }

        protected override void OnBeginningEdit(DataGridBeginningEditEventArgs e)
        {
            base.OnBeginningEdit(e);
            if (!e.Cancel)
            {
                RowInEditMode = e.Row;
            }
        }

        protected override void OnRowEditEnding(DataGridRowEditEndingEventArgs e)
        {
            base.OnRowEditEnding(e);
            if (!e.Cancel)
            {
                RowInEditMode = null;
            }
        }

        internal bool RaiseGroupRowIsExpandedChanging(GridViewGroupRow row)
        {
            var args = new GroupRowCancelEventArgs(row);
            GroupRowIsExpandedChanging?.Invoke(this, args);
            return !args.Cancel;
        }

        internal void OnSearchPanelClosed()
        {
            ShowSearchPanel = false;
        }

        private void RaiseDataLoaded()
        {
            if (dataLoadedPending)
            {
                return;
            }

            dataLoadedPending = true;
            Dispatcher.BeginInvoke(DispatcherPriority.Loaded, new Action(() =>
            {
                dataLoadedPending = false;
                DataLoaded?.Invoke(this, EventArgs.Empty);
            }));
        }

        /// <summary>
        /// Keeps the rows in which some column's value (or, with no bound columns, some public
        /// property) contains text, ignoring case; an empty text shows every row.
        /// </summary>
        private void ApplySearch(string text)
        {
            if (ItemsSource == null)
            {
                return;
            }

            Items.Filter = string.IsNullOrEmpty(text)
                ? null
                : new Predicate<object>(item => ItemMatches(item, text));
        }

        private bool ItemMatches(object item, string text)
        {
            var paths = Columns.OfType<GridViewBoundColumnBase>()
                .Select(c => c.DataMemberBinding?.Path?.Path)
                .Where(p => !string.IsNullOrEmpty(p))
                .ToList();
            var values = paths.Count > 0
                ? paths.Select(p => ReadPath(item, p))
                : TypeDescriptor.GetProperties(item).Cast<PropertyDescriptor>().Select(p => p.GetValue(item));
            return values.Any(v => v != null &&
                CultureInfo.CurrentCulture.CompareInfo.IndexOf(v.ToString(), text, CompareOptions.IgnoreCase) >= 0);
        }

        private static object ReadPath(object item, string path)
        {
            foreach (var part in path.Split('.'))
            {
                if (item == null)
                {
                    return null;
                }

                item = TypeDescriptor.GetProperties(item)[part]?.GetValue(item);
            }

            return item;
        }

        private GroupStyle CreateGroupStyle()
        {
            var expander = new FrameworkElementFactory(typeof(Expander));
            expander.SetBinding(DataContextProperty, new Binding { Converter = new GroupRowConverter(this) });
            expander.SetBinding(Expander.IsExpandedProperty,
                new Binding(nameof(GridViewGroupRow.IsExpanded)) { Mode = BindingMode.TwoWay });
            expander.SetBinding(HeaderedContentControl.HeaderProperty, new Binding("Group.Name"));
            expander.AppendChild(new FrameworkElementFactory(typeof(ItemsPresenter)));

            var style = new Style(typeof(GroupItem));
            style.Setters.Add(new Setter(TemplateProperty, new ControlTemplate(typeof(GroupItem)) { VisualTree = expander }));
            return new GroupStyle { ContainerStyle = style };
        }

        /// <summary>
        /// Multiple and Extended both become DataGrid's Extended mode, so Multiple needs Ctrl or
        /// Shift to add a row, unlike Telerik, where a plain click toggles it.
        /// </summary>
        private static void OnSelectionModeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((DataGrid)d).SelectionMode = (SelectionMode)e.NewValue == SelectionMode.Single
                ? DataGridSelectionMode.Single
                : DataGridSelectionMode.Extended;
        }

        private static void OnShowSearchPanelChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var grid = (RadGridView)d;
            var visibility = (bool)e.NewValue ? Visibility.Visible : Visibility.Collapsed;
            grid.searchPanel.Visibility = visibility;
            grid.SearchPanelVisibilityChanged?.Invoke(grid, new VisibilityChangedEventArgs(visibility));
        }

        /// <summary>
        /// One group row per group of the items, made on first sight of the group.
        /// </summary>
        private sealed class GroupRowConverter : IValueConverter
        {
            private readonly RadGridView grid;

            public GroupRowConverter(RadGridView grid)
            {
                this.grid = grid;
            }

            public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
            {
                if (!(value is CollectionViewGroup group))
                {
                    return value;
                }

                if (!grid.groupRows.TryGetValue(group, out var row))
                {
                    row = new GridViewGroupRow(grid, group);
                    grid.groupRows.Add(group, row);
                }

                return row;
            }

            public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
            {
                return (value as GridViewGroupRow)?.Group;
            }
        }
    }

    public enum GridViewNewRowPosition
    {
        None,
        Top,
        Bottom
    }
}
