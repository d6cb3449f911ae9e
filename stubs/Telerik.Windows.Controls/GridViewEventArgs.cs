// Stands in for the event args of Telerik's RadGridView (namespace Telerik.Windows.Controls.GridView)
// and its group row: RowLoaded, AddingNewDataItem, Deleting and GroupRowIsExpandedChanging.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Threading;

namespace Telerik.Windows.Controls.GridView
{
    public class RowLoadedEventArgs : EventArgs
    {
        public RowLoadedEventArgs(DataGridRow row, object dataElement)
        {
            Row = row;
            DataElement = dataElement;
        }

        public DataGridRow Row { get; }

        public object DataElement { get; }
    }

    public class GridViewAddingNewEventArgs : CancelEventArgs
    {
    }

    public class GridViewDeletingEventArgs : CancelEventArgs
    {
        public GridViewDeletingEventArgs(IEnumerable<object> items)
        {
            Items = items;
        }

        public IEnumerable<object> Items { get; }
    }

    public class GroupRowCancelEventArgs : CancelEventArgs
    {
        public GroupRowCancelEventArgs(GridViewGroupRow row)
        {
            Row = row;
        }

        public GridViewGroupRow Row { get; }
    }

    /// <summary>
    /// A group of the grid's rows, shown as an expander. Expanding or collapsing asks the grid
    /// first (GroupRowIsExpandedChanging); a cancelled change is put back.
    /// </summary>
    public class GridViewGroupRow : INotifyPropertyChanged
    {
        private readonly RadGridView grid;
        private bool isExpanded = true;

        internal GridViewGroupRow(RadGridView grid, CollectionViewGroup group)
        {
            this.grid = grid;
            Group = group;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public CollectionViewGroup Group { get; }

        public bool IsExpanded
        {
            get => isExpanded;
            set
            {
                if (value == isExpanded)
                {
                    return;
                }

                if (!grid.RaiseGroupRowIsExpandedChanging(this))
                {
                    // The expander already shows the new state; it is told again after the
                    // binding has finished writing.
                    grid.Dispatcher.BeginInvoke(DispatcherPriority.DataBind, new Action(() => OnPropertyChanged()));
                    return;
                }

                isExpanded = value;
                OnPropertyChanged();
            }
        }

        internal void Expand()
        {
            isExpanded = true;
            OnPropertyChanged();
        }

        private void OnPropertyChanged()
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(IsExpanded)));
        }
    }
}
