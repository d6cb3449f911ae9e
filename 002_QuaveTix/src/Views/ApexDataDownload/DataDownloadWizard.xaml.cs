using System.Windows.Controls;

namespace QuaveTix.Views.ApexDataDownload
{
    /// <summary>
    /// Interaction logic for DataDownloadWizard.xaml
    /// </summary>
    public partial class DataDownloadWizard : UserControl
    {
    }
}
