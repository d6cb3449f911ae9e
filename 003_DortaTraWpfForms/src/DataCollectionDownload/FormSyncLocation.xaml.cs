/*
 * Asks the user how to resolve a location name that is not known: either pick an existing location
 * through FormSelectLocation or accept without one. SelectedLocation starts as a placeholder with
 * ID -1 and empty names. Callers get that placeholder when no location is picked.
 */
namespace DortaTra.WpfForms.DataCollectionDownload
{
    using System.Windows;
    using DataStructures.Locations;

    public partial class FormSyncLocation : Window
    {
        private ConfigLocation selectedLocation;
        private readonly string unknownLocationName;

        public FormSyncLocation(string locationName)
        {
            this.InitializeComponent();
            this.unknownLocationName = locationName;
            this.UnknownLocationNameTextBox.Text = locationName;
            this.selectedLocation = new ConfigLocation
            {
                NameLong = string.Empty,
                NameShort = string.Empty,
                ID = -1,
            };
        }

        public bool ResultOK { get; set; }

        public ConfigLocation SelectedLocation
        {
            get { return this.selectedLocation; }
            set { this.selectedLocation = value; }
        }

        private void OnOk(object sender, RoutedEventArgs e)
        {
            if (this.SelectLocationOption.IsChecked.Value)
            {
                var information = new FormSelectLocation();
                information.ShowDialog();
                // If the picker is cancelled, this window stays open and ResultOK is left
                // unchanged, so the user can choose again.
                if (information.ResultOk)
                {
                    // The picker's Index, which starts at 1, reads the full location back from
                    // LocationServices.Items.
                    this.SelectedLocation = Database.Locations.LocationServices.Items[information.SelectedLocation.Index];
                    this.ResultOK = true;
                    this.Close();
                }
            }
            else
            {
                this.ResultOK = true;
                this.Close();
            }
        }
    }
}
