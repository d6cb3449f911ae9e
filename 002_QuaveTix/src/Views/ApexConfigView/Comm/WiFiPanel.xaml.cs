/*
 * Code-behind for a Wi-Fi panel that loads its XAML and keeps the DataContext, cast as an
 * ApexZViewModel, in a private property on every context change.
 */
using QuaveTix.ViewModels;
using System.Windows;
using System.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Comm
{
    /// <summary>
    /// Interaction logic for WiFiPanel.xaml
    /// </summary>
    public partial class WiFiPanel : UserControl
    {
        public WiFiPanel()
        {
            InitializeComponent();
            DataContextChanged += OnDataContextChanged;
        }

        private void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            // A context of any other type, or none, stores null.
            ApexZViewModel = dependencyPropertyChangedEventArgs.NewValue as ApexZViewModel;
        }

        private ApexZViewModel ApexZViewModel { get; set; }

        private void OnClick(object sender, RoutedEventArgs e)
        {
        }     
    }
}
