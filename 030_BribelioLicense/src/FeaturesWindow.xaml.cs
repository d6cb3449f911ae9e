/*
 * Fills a read-only WPF window with the identity, expiry and product details held by a
 * LicenseSettings and one Product, and binds that product's features to a list view.
 */
using System.Windows;

namespace Bribelio.License
{
    /// <summary>
    /// Interaction logic for FeaturesWindow.xaml
    /// </summary>
    public partial class FeaturesWindow : Window
    {
        public FeaturesWindow()
        {
            InitializeComponent();
        }

        public void showLicenseInfo(LicenseSettings settings, Product product)
        {
            // If either argument is null, every label keeps its current content and no error is
            // raised.
            if (product == null || settings == null)
                return;

            this.labelHaspID.Content            = settings.HaspId;
            this.labelMachineID.Content         = settings.MachineId;
            // A disabled expiration shows the same "Never" text the license file uses.
            this.labelExpirationDate.Content    = (settings.ExpirationDateEnabled ? settings.ExpirationDate.ToShortDateString() : "Never");
            this.labelCustomerName.Content      = settings.CustomerName;
            this.labelWorkOrderNumber.Content   = settings.WorkOrderNumber;

            this.labelProduct.Content           = product.ProductName;
            this.labelProductVersion.Content    = product.ProductVersion;
            this.labelSWVersion.Content         = product.SoftwareVersion;
            this.labelRuntime.Content           = product.RunTime;

            this.listViewFeatures.ItemsSource = product.Features;
        }
    }
}
