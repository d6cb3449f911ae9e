/*
 * Read-only panel that shows four values from the view model's ExtraSettings in labels. The labels
 * are filled once, when the panel loads, from whichever ApexZViewModel the data context held at
 * that moment. A data context assigned after loading is stored but does not refresh the labels.
 * Keys that are absent show "Not supported" instead of a value.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using QuaveTix.ViewModels;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Settings
{
    /// <summary>
    /// Interaction logic for AboutPanel.xaml
    /// </summary>
    public partial class AboutPanel : UserControl
    {
        public AboutPanel()
        {
            InitializeComponent();
            this.DataContextChanged += OnDataContextChanged;
            this.Loaded += OnLoaded;
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            LoadExtraSettings();
        }

        private ApexZViewModel ApexZViewModel { get; set; }
        /// <summary>
        /// Stores the new context only when it is an ApexZViewModel; any other type leaves the
        /// property null, and loading then returns without setting any label.
        /// </summary>
        private void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            ApexZViewModel = dependencyPropertyChangedEventArgs.NewValue as ApexZViewModel;
        }

        void LoadExtraSettings()
        {
            if (ApexZViewModel == null)
            {
                return;
            }

            // FirstOrDefault returns a pair with null key and value when no key matches, so
            // comparing with the default pair tells a missing key from a found one.
            var meanEntry = ApexZViewModel.ExtraSettings.FirstOrDefault(ky => ky.Key == "mean");
            if (!meanEntry.Equals(default(KeyValuePair<string, string>)))
            {
                MeanLabel.Content = meanEntry.Value;
            }
            else
            {
                MeanLabel.Content = "Not supported";
            }

            var mainEntry = ApexZViewModel.ExtraSettings.FirstOrDefault(ky => ky.Key == "main");
            if (!mainEntry.Equals(default(KeyValuePair<string, string>)))
            {
                MainLabel.Content = mainEntry.Value;
            }
            else
            {
                MainLabel.Content = "Not supported";
            }

            // The entry under "sib" fills SIBLabel, and the "power" entry below follows the same
            // found or "Not supported" pattern.
            var sibEntry = ApexZViewModel.ExtraSettings.FirstOrDefault(ky => ky.Key == "sib");
            if (!sibEntry.Equals(default(KeyValuePair<string, string>)))
            {
                SIBLabel.Content = sibEntry.Value;
            }
            else
            {
                SIBLabel.Content = "Not supported";
            }

            var powerEntry = ApexZViewModel.ExtraSettings.FirstOrDefault(ky => ky.Key == "power");
            if (!powerEntry.Equals(default(KeyValuePair<string, string>)))
            {
                PowerLabel.Content = powerEntry.Value;
            }
            else
            {
                PowerLabel.Content = "Not supported";
            }
        }
    }
}
