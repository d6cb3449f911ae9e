/*
 * Opens the audit trail download dialog modally over a Windows Forms main window. The dialog is
 * centred on its owner, and the owner is linked through the dialog's HostCreated event, because
 * the host window is only available through that event.
 */
using QuaveTix.Views.ApexAuditTrailDownload;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;
using Telerik.Windows.Controls;

namespace DortaTra.WpfForms.ApexZ
{
    public class ApexAuditTrailDownload
    {
        public static bool DownloadAuditTrail(Form mainForm)
        {
            try
            {
                var win = new ApexZAuditTrailDownloadWindow();
                var radWindow = win as RadWindow;
                radWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner;

                radWindow.HostCreated += (sender, args) =>
                {
                    // Create WindowInteropHelper class around the dialog window 
                    var owner = new WindowInteropHelper(args.HostWindow);
                    // Attach the Windows Forms main window to the dialog window's owner property 
                    owner.Owner = mainForm.Handle;
                };

                radWindow.ShowDialog();
                // True only means that no exception was thrown while the dialog was created and
                // shown. It does not reflect what the user did in the dialog.
                return true;
            }
            catch
            {
                return false;
            }
        }
    }
}
