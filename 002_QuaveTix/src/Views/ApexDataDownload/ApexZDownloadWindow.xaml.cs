using System.Windows;

namespace QuaveTix.Views.ApexDataDownload
{
    /// <summary>
    /// Interaction logic for ApexZDownloadWindow.xaml
    /// </summary>
    public partial class ApexZDownloadWindow
    {
    }
}
