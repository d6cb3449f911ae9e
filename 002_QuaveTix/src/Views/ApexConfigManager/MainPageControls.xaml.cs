/*
 * Turns each of the three button clicks into a ControlCommands value raised through
 * OnControlCommands, so the subscriber decides what connecting, opening or saving means; with no
 * subscriber a click does nothing.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace QuaveTix.Views.ApexConfigManager
{
    public partial class MainPageControls
    {
        public event Action<ControlCommands> OnControlCommands;
        public MainPageControls()
        {
            InitializeComponent();
        }

        private void OnConnect(object sender, RoutedEventArgs e)
        {
            OnControlCommands?.Invoke(ControlCommands.ConnectToApexZ);
        }

        private void OnOpenConfigFile(object sender, RoutedEventArgs e)
        {
            OnControlCommands?.Invoke(ControlCommands.OpenConfigFile);
        }

        private void OnSaveConfigFiles(object sender, RoutedEventArgs e)
        {
            OnControlCommands?.Invoke(ControlCommands.SaveConfigFiles);
        }
    }
}
