// Stands in for Telerik's grid columns, built on DataGridTemplateColumn: GridViewColumn shows its
// CellTemplate; GridViewBoundColumnBase and GridViewDataColumn without a CellTemplate show the
// value of DataMemberBinding as text (and edit it in a text box unless read-only). IsVisible
// shows or hides the column.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace Telerik.Windows.Controls
{
    public class GridViewColumn : DataGridTemplateColumn
    {
        public bool IsVisible
        {
            get => Visibility == Visibility.Visible;
            set => Visibility = value ? Visibility.Visible : Visibility.Collapsed;
        }
    }

    public class GridViewBoundColumnBase : GridViewColumn
    {
        private Binding dataMemberBinding;

        public Binding DataMemberBinding
        {
            get => dataMemberBinding;
            set
            {
                dataMemberBinding = value;
                SortMemberPath = value?.Path?.Path;
            }
        }

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            if (CellTemplate != null || DataMemberBinding == null)
            {
                return base.GenerateElement(cell, dataItem);
            }

            var text = new TextBlock { Margin = new Thickness(2, 0, 2, 0), VerticalAlignment = VerticalAlignment.Center };
            BindingOperations.SetBinding(text, TextBlock.TextProperty, DataMemberBinding);
            return text;
        }

        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            if (CellEditingTemplate != null || DataMemberBinding == null)
            {
                return base.GenerateEditingElement(cell, dataItem);
            }

            var box = new TextBox();
            BindingOperations.SetBinding(box, TextBox.TextProperty, DataMemberBinding);
            return box;
        }
    }

    public class GridViewDataColumn : GridViewBoundColumnBase
    {
    }
}
