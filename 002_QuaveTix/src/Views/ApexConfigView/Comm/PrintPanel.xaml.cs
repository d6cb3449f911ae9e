/*
 * Code-behind for a print panel that loads its XAML and caches its DataContext as an
 * ApexZViewModel each time the context changes.
 */
using QuaveTix.ViewModels;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Comm
{
    /// <summary>
    /// Interaction logic for PrintPanel.xaml
    /// </summary>
    public partial class PrintPanel : UserControl
    {
        public PrintPanel()
        {
            InitializeComponent();
            DataContextChanged += OnDataContextChanged;
        }

        /// <summary>
        /// Holds the latest DataContext cast with as, so it is null when the new context is not an
        /// ApexZViewModel or has been cleared.
        /// </summary>
        private ApexZViewModel ApexZViewModel { get; set; }

        private void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            ApexZViewModel = dependencyPropertyChangedEventArgs.NewValue as ApexZViewModel;
        }

        private void Selector_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
        }

        private void ButtonBase_OnClick(object sender, RoutedEventArgs e)
        {
        }
    }
}
