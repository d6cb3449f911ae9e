/*
 * A user control whose code only builds its XAML-defined content through InitializeComponent, with
 * no logic of its own.
 */
using QuaveTix.ValueConverters;
using QuaveTix.ViewModels;
using System.Windows;
using System.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Recipes.Settings.ChannelSettings
{   
    public partial class CustomChannelSettings : UserControl
    {
        public CustomChannelSettings()
        {
            InitializeComponent();
        }
    }
}
