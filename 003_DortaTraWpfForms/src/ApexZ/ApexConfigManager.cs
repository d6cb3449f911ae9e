/*
 * Opens the configuration manager dialog modally, owned by the Windows Forms main window through
 * the HostCreated hook. It returns false only when creating or showing the dialog throws.
 */
using System.Windows.Forms;
using System.IO;
using Telerik.Windows.Controls;
using QuaveTix.Views.ApexConfigManager;
using System.Windows;
using System.Windows.Interop;

namespace DortaTra.WpfForms.ApexZ
{
    public class ApexConfigManager
    {
        public static bool OpenConfigManager(Form mainForm)
        {
            try
            {
                // The configs folder is built from the process's current working directory, not a
                // fixed path. For example, a working directory of D:\Run gives D:\Run\Configs.
                var win = new ApexConfigManagerWindow(Directory.GetCurrentDirectory() + "\\Configs");

                win.WindowStartupLocation = WindowStartupLocation.CenterOwner;

                win.HostCreated += (sender, args) =>
                {
                    // Create WindowInteropHelper class around the dialog window 
                    var owner = new WindowInteropHelper(args.HostWindow);
                    // Attach the Windows Forms main window to the dialog window's owner property 
                    owner.Owner = mainForm.Handle;
                };

                win.ShowDialog();
            }
            catch
            {
                return false;
            }
            return true;
        }
    }
}
