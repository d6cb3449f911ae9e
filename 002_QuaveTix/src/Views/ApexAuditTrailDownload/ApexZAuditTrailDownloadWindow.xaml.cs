/*
 * Shows an instrument picker, then replaces the window content with an audit-trail preview for the
 * first instrument the picker reports for download. The swap happens only when that instrument's
 * Mean firmware passes a range check; otherwise a message box explains why and the picker stays in
 * place.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using ApexZDriver.Communication.Concretes;
using QuaveTix.Views.ApexDataDownload;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexAuditTrailDownload
{
    public partial class ApexZAuditTrailDownloadWindow : RadWindow
    {
        #region Fields

        /// <summary>
        /// Firmware strings are compared with their dots removed, so "1.01.010" becomes 101010;
        /// accepted values lie in [101010, 200000), and "2.00.000" (200000) is the first rejected
        /// one.
        /// </summary>
        private const int MIN_MEAN_FIRMWARE = 101010;
        private const int UNSUPPORTED_MEAN_FIRMWARE = 200000;

        #endregion Fields

        public ApexZAuditTrailDownloadWindow()
        {
            InitializeComponent();
            var selectView = new SelectInstrumentPanel();
            selectView.OnDownloadSelected += OnDownloadData;
            Content = selectView;
        }

        private void OnDownloadData(IEnumerable<AutoDiscoverResponse> autoDiscoverResponses)
        {
            var autoDiscoverResponse = autoDiscoverResponses.FirstOrDefault();
            // A missing response passes null here, which ValidFirmware rejects, so the method
            // returns before the null check below.
            if (!ValidFirmware(autoDiscoverResponse?.Firmware))
            {
                return;
            }
            if (autoDiscoverResponse != null)
                Content = new PreviewAuditTrailDownloadPanel(autoDiscoverResponse);
        }

        private bool ValidFirmware(AutoDiscoveryFirmware firmware)
        {
            if (firmware == null)
                return false;

            var mean = firmware.Mean;
            if (mean == null)
                return false;

            // int.Parse throws on anything left that isn't an integer, and that exception is not
            // caught here.
            var check = int.Parse(mean.Replace(".", string.Empty));

            if (check < MIN_MEAN_FIRMWARE)
            {
                MessageBox.Show("Audi Trail requires instrument firmware 1.01.010 and above.", "Invalid Firmware", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }

            if (check >= UNSUPPORTED_MEAN_FIRMWARE)
            {
                var result = MessageBox.Show("You need LMS XChange for firmware 2.0 or higher. You can download it at:\nwww.instrument-vendor.example/en/software-firmware-downloads\n\nWould you like to visit?",
                "Invalid Firmware", MessageBoxButton.YesNo, MessageBoxImage.Exclamation);
            if (result == MessageBoxResult.Yes)
            {
                Process.Start("https://www.instrument-vendor.example/en/software-firmware-downloads");
            }
            return false;
            }

            return true;
        }
    }
}
