// Stands in for Telerik's LocalizationManager: the client (018 Main.vb) installs a manager whose
// ResourceManager supplies the texts of the controls (GridViewSearchPanelTopText for the grid's
// search panel). Kept free of WPF types so that the client can set it where WPF is absent.
using System.Resources;

namespace Telerik.Windows.Controls
{
    public class LocalizationManager
    {
        public static LocalizationManager Manager { get; set; } = new LocalizationManager();

        public ResourceManager ResourceManager { get; set; }

        /// <summary>
        /// Text for key from the installed manager's resources, or null when there is none.
        /// </summary>
        public static string GetString(string key)
        {
            return Manager?.ResourceManager?.GetString(key);
        }
    }
}
