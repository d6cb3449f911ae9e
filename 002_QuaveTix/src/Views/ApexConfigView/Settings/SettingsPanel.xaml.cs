using System.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Settings
{
    /// <summary>
    /// Interaction logic for SettingsPanel.xaml
    /// </summary>
    public partial class SettingsPanel : UserControl
    {
        /// <summary>
        /// Has no handlers or state of its own.
        /// </summary>
        public SettingsPanel()
        {
            InitializeComponent();
        }
    }
}
