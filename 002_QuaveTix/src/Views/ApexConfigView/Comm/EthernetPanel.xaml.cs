/*
 * Code-behind for a network panel that keeps its DataContext as an ApexZViewModel whenever the
 * context changes. When a Telerik masked input changes value, it clears that control's error flag
 * and message once the text holds a dotted IPv4 address.
 */
using QuaveTix.ViewModels;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Comm
{
    /// <summary>
    /// Interaction logic for EthernetPanel.xaml
    /// </summary>
    public partial class EthernetPanel : UserControl
    {
        public EthernetPanel()
        {
            InitializeComponent();
            DataContextChanged += OnDataContextChanged;
        }

        private void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            ApexZViewModel = dependencyPropertyChangedEventArgs.NewValue as ApexZViewModel;
        }

        private ApexZViewModel ApexZViewModel { get; set; }


        private void OnClick(object sender, RoutedEventArgs e)
        {
        }
       

        private void OnValueChanged(object sender, RadRoutedEventArgs e)
        {
            var mti = sender as RadMaskedTextInput;

            if (mti == null)
                return;


            var ipPattern = "\\b(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\\b";

            // Only a match changes anything; text that fails to match leaves HasErrors and
            // ErrorMessage as they were.
            if (System.Text.RegularExpressions.Regex.IsMatch(mti.Text, ipPattern))
            {
                mti.HasErrors = false;
                mti.ErrorMessage = null;
            }
        }
    }
}
