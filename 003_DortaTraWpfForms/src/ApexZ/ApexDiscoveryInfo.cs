/*
 * Lets the user pick Apex instruments in an auto-discovery window and turns each selection into a
 * read-only record of its type, IP address, port and buffer-download flag. DiscoverApex shows the
 * window modally over the Windows Forms main form and converts the selection only after the dialog
 * closes.
 */
namespace DortaTra.WpfForms.ApexZ
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using QuaveTix.Views.AutoDiscovery;
    using Telerik.Windows.Controls;
    using WinForms = System.Windows.Forms;

    using static  QuaveTix.Views.AutoDiscovery.ApexAutoDiscoverSelectionWindow;

    public class ApexDiscoveryInfo
    {
        internal ApexDiscoveryInfo(QuaveTix.Views.AutoDiscovery.ApexAutoDiscoverSelectionWindow.LorledorApex autoDiscoverResponse)
        {
            this.IpAddress = autoDiscoverResponse.IpAddress;
            this.IpPort = autoDiscoverResponse.IpPort;
            this.ApexType = autoDiscoverResponse.ApexType;
            this.DataBufferEnable = autoDiscoverResponse.EnableBufferDownload;
        }

        public string ApexType { get; }

        public string IpAddress { get; }

        public string IpPort { get; }

        public bool DataBufferEnable { get; }

        /// <summary>
        /// The disable flag is passed straight to the window's DisableUserEnabledInstruments
        /// property before it is shown.
        /// </summary>
        public static IEnumerable<ApexDiscoveryInfo> DiscoverApex(WinForms.Form mainForm, bool disableUserEnabledInstruments = false)
        {
            var autoDiscover = new ApexAutoDiscoverSelectionWindow()
            {
                WindowStartupLocation = WindowStartupLocation.CenterOwner,
                DisableUserEnabledInstruments = disableUserEnabledInstruments,
            };

            autoDiscover.HostCreated += (sender, args) =>
            {
                // Create WindowInteropHelper class around the dialog window
                var owner = new System.Windows.Interop.WindowInteropHelper(args.HostWindow)
                {
                    // Attach the Windows Forms main window to the dialog window's owner property
                    Owner = mainForm.Handle
                };
            };

            autoDiscover.ShowDialog();
            var retValue = autoDiscover.SelectedInstruments;
            // A null selection is returned as null rather than as an empty list, so callers must
            // test for null.
            if (retValue == null)
            {
                return null;
            }
             
            // ToList runs the projection once, so repeated iteration of the result yields the same
            // objects.
            return retValue.Select(apexDiscoverySelectedInstrument => new ApexDiscoveryInfo(apexDiscoverySelectedInstrument)).ToList();
        }       
    }
}
