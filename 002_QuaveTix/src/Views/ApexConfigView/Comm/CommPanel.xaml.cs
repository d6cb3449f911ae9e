/*
 * A plain user control; its constructor only builds the content defined in its XAML through
 * InitializeComponent.
 */
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Comm
{
    /// <summary>
    /// Interaction logic for CommPanel.xaml
    /// </summary>
    public partial class CommPanel : UserControl
    {
        public CommPanel()
        {
            InitializeComponent();
        }
    }
}
