/*
 * Lets the user pick instruments for data download and raises OnDownloadSelected with them. A
 * selection event from the list and the select button both pass the list's whole current
 * selection. The Other button opens a modal search window and passes its single result.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using ApexZDriver.Communication.Concretes;
using QuaveTix.Views.ApexDataDownload;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexDataDownload
{
    /// <summary>
    /// Interaction logic for SelectInstrumentPanel.xaml
    /// </summary>
    public partial class SelectInstrumentPanel : UserControl
    {
        public SelectInstrumentPanel()
        {
            InitializeComponent();

            InstrumentList.ApexSelected += InstrumentListOnApexSelected;
        }

        public event System.Action<IEnumerable<AutoDiscoverResponse>> OnDownloadSelected;

        private void InstrumentListOnApexSelected(object sender, AutoDiscoverResponse autoDiscoverResponse)
        {
            // The single response carried by the event is ignored, and the list's full selection
            // is sent instead.
            OnDownloadSelected?.Invoke(InstrumentList.SelectedInstruments);
        }

        private void SelectedOther(object sender, RoutedEventArgs e)
        {
            var win = new ApexFindWindow
            {
                Owner = this.ParentOfType<Window>(),
                WindowStartupLocation = WindowStartupLocation.CenterOwner
            };

            win.ShowDialog();

            // A window closed without an instrument raises nothing; a found one is wrapped in a
            // one-element array.
            if (win.Instrument != null)
                OnDownloadSelected?.Invoke(new[] {win.Instrument});
        }

        private void SelectInstrument(object sender, RoutedEventArgs e)
        {
            OnDownloadSelected?.Invoke(InstrumentList.SelectedInstruments);
        }

        private void ManualUSBScan(object sender, RoutedEventArgs e)
        {
            InstrumentList?.USBManualScan();
        }
    }
}
