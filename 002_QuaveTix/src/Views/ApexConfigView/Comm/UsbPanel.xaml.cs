/*
 * Code-behind for a USB panel that caches its DataContext as an ApexZViewModel. It also shows or
 * hides the sample and alarm checkboxes by the file extension picked in a RadComboBox: .csv shows
 * them and .lsdx hides them.
 */
using QuaveTix.ViewModels;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Comm
{
    /// <summary>
    /// Interaction logic for UsbPanel.xaml
    /// </summary>
    public partial class UsbPanel : UserControl
    {
        public UsbPanel()
        {
            InitializeComponent();
            DataContextChanged += OnDataContextChanged;
        }

        private ApexZViewModel ApexZViewModel { get; set; }

        private void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            ApexZViewModel = dependencyPropertyChangedEventArgs.NewValue as ApexZViewModel;
        }

        private void Selector_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var comboBox = sender as RadComboBox;
            if (comboBox == null)
                return;

            // This compares the text of the displayed selection, so items must render as exactly
            // ".csv" or ".lsdx"; any other text leaves both checkboxes as they were.
            var selectedItem = (comboBox.SelectionBoxItem).ToString();
            if (selectedItem == ".csv")
            {
                OnSampleCheckBox.Visibility = Visibility.Visible;
                OnAlarmCheckBox.Visibility = Visibility.Visible;
            }
            else if (selectedItem == ".lsdx")
            {
                // Hidden rather than Collapsed keeps the checkboxes' layout space, so the panel
                // does not shift when the format changes.
                OnSampleCheckBox.Visibility = Visibility.Hidden;
                OnAlarmCheckBox.Visibility = Visibility.Hidden;
            }
        }
        private void ButtonBase_OnClick(object sender, RoutedEventArgs e)
        {
        }
    }
}
