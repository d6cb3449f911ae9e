using System.Windows;
using System.Windows.Controls;

namespace QuaveTix.Views.ApexUploadConfig
{
    /// <summary>
    /// Interaction logic for ApexUploadConfigWindow.xaml
    /// </summary>
    public partial class ApexUploadConfigWindow
    {
    }
}
