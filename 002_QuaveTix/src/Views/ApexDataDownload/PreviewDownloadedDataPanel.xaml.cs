using System.Windows.Controls;

namespace QuaveTix.Views.ApexDataDownload
{
    /// <summary>
    /// Interaction logic for PreviewDownloadedDataPanel.xaml
    /// </summary>
    public partial class PreviewDownloadedDataPanel : UserControl
    {
    }
}
