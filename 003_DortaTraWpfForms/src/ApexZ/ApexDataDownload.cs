/*
 * Shows the buffer download dialog and saves the records it collects into the database.
 * DownloadData stores the main form in a static field, then shows the dialog with
 * DownloadDataToDatabase as its save callback. That callback gives each record a database location
 * number, saves through the driver, and reports failure in a message box owned by the stored form.
 * ImportLSDxFile passes the same callback.
 */
namespace DortaTra.WpfForms.ApexZ
{
    using System;
    using System.Collections.Generic;
    using System.Threading.Tasks;
    using System.Windows;
    using ApexZDriver.v200.Concretes.DataDownload;
    using QuaveTix.Views.ApexDataDownload;
    using Database.Locations;
    using DataStructures.Locations;
    using ExtendedForms;
    using Instrumentation.Drivers;
    using Telerik.Windows.Controls;
    using WinForms = System.Windows.Forms;
    using WindowsInterop = System.Windows.Interop.WindowInteropHelper;

    public class ApexDataDownload
    {
        /// <summary>
        /// Set on each DownloadData call and read by DownloadDataToDatabase for the save call and
        /// the error box. It holds the form from the most recent DownloadData call.
        /// </summary>
        private static WinForms.Form appMainForm;

        public static bool DownloadData(WinForms.Form mainForm)
        {
            try
            {
                appMainForm = mainForm;
                var win = new ApexZDownloadWindow(DownloadDataToDatabase, "Save to Database...");
                var radWindow = win as RadWindow;
                radWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner;

                radWindow.HostCreated += (sender, args) =>
                {
                    // Create WindowInteropHelper class around the dialog window 
                    var owner = new WindowsInterop(args.HostWindow);
                    // Attach the Windows Forms main window to the dialog window's owner property 
                    owner.Owner = mainForm.Handle;
                };

                radWindow.ShowDialog();
            }
            catch
            {
                return false;
            }

            return true;
        }

        public static async Task<bool> DownloadDataToDatabase(BulkDataRecords caller)
        {
            var zDownload = new ApexZDriverDownload();
            var zLookup = new ApexLocationLookup();
            foreach (var sample in caller.DataRecords)
            {
                sample.location.locationNumber = zLookup.GetApexZLocationNumber(sample);
            }

            // ConfigureAwait(true) resumes on the captured UI context, so the message box below is
            // shown from the thread that started the call.
            var result = await zDownload.SaveDataRecords(caller.Calibration, caller.Firmware, caller.DataRecords, caller.IncludeDisableChannels, appMainForm).ConfigureAwait(true);
            if (result == false)
            {
                MessageBoxExtended.Show(appMainForm, "Buffer download failed\nCheck diagnostic log files for further information.", @"Error Message", WinForms.MessageBoxButtons.OK, WinForms.MessageBoxIcon.Error);
            }
            return result;
        }

        /// <summary>
        /// A new lookup is created for each save call, so its cache covers only one batch of
        /// records.
        /// </summary>
        private class ApexLocationLookup
        {
            internal int GetApexZLocationNumber(ApexZDriver.v200.Concretes.SimplifiedSample sample)
            {
                // When the recipe or its name is null, the group name is used instead. For
                // example, a null recipe, group "Line A" and location "Tank 1" give the key "Line
                // A - Tank 1".
                var recipeName = sample.recipe?.name ?? sample.group.Name;
                var key = recipeName + @" - " + sample.location.name;
                int retValue;
                // The first record with a given key creates a location and caches its ID. Later
                // records with the same key reuse that ID without another AddApexLocation call.
                if (!this.quickLookup.TryGetValue(key, out retValue))
                {
                    var value = LocationServices.AddApexLocation(key, string.Empty, recipeName);
                    retValue = value.ID;
                    this.quickLookup.Add(key, value.ID);
                }
                return retValue;
            }

            private readonly Dictionary<string, int> quickLookup = new Dictionary<string, int>();
        }

    }
}
