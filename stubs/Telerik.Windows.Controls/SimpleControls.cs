// Stands in for Telerik controls that behave as their WPF counterparts for what the parts use:
// RadButton, RadComboBox, Label, RadTabControl and RadProgressBar take the look and behaviour
// of Button, ComboBox, Label, TabControl and ProgressBar.
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class RadButton : Button
    {
    }

    public class RadComboBox : ComboBox
    {
    }

    public class Label : System.Windows.Controls.Label
    {
    }

    public class RadTabControl : TabControl
    {
    }

    public class RadProgressBar : ProgressBar
    {
    }
}
