using System;
using System.Windows;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument.JsonInterfaces;

namespace QuaveTix.Views
{
    /// <summary>
    /// Finds an instrument that discovery does not reach by its address and port: the instrument
    /// is asked for its description, which becomes Instrument.
    /// </summary>
    public partial class ApexFindWindow
    {
        public ApexFindWindow()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The instrument found; null when the window was closed without one.
        /// </summary>
        public AutoDiscoverResponse Instrument { get; private set; }

        private async void OnFind(object sender, RoutedEventArgs e)
        {
            var address = new AutoDiscoverResponse { DeviceIp = IpAddressBox.Text.Trim(), Port = PortBox.Text.Trim() };
            if (string.IsNullOrEmpty(address.DeviceIp))
            {
                MessageTextBlock.Text = "Enter the instrument's IP address.";
                return;
            }

            FindButton.IsEnabled = false;
            MessageTextBlock.Text = string.Empty;
            try
            {
                var connection = await ApexFactory.Connect(address, false, 10000).ConfigureAwait(true);
                var found = connection.InstrumentInfo;
                await connection.Close(true).ConfigureAwait(true);

                Instrument = found;
                Close();
            }
            catch (Exception)
            {
                MessageTextBlock.Text = "No instrument answered at " + address.DeviceIp + ":" + address.Port + ".";
                FindButton.IsEnabled = true;
            }
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
