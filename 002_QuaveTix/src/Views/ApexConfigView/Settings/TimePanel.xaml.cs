/*
 * Code-behind for the date and time settings, writing daylight saving, time zone and date and time
 * formats into the Settings of the ApexZViewModel in the data context. Changes from the combo
 * boxes are stored only while a drop-down is open. A button copies the local system's time zone
 * and daylight saving state into the settings and then asks the view model to apply the system
 * time.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using QuaveTix.ViewModels;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Settings
{
    /// <summary>
    /// Interaction logic for TimePanel.xaml
    /// </summary>
    public partial class TimePanel : UserControl
    {
        public TimePanel()
        {
            InitializeComponent();
            this.DataContextChanged += TimePanel_DataContextChanged;
        }

        private ApexZViewModel ApexZViewModel { get; set; }

        /// <summary>
        /// Stores the checkbox's new checked state as the daylight saving flag; a checkbox with no
        /// value is ignored.
        /// </summary>
        void ButtonBase_OnClick(object sender, RoutedEventArgs e)
        {
            var checkbox = sender as CheckBox;

            if (checkbox != null && checkbox.IsChecked.HasValue)
            {
                ApexZViewModel.Settings.dateTimeParam.daylightSavingTime = checkbox.IsChecked.Value;
            }
        }

        void ComboBox_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var combobox = sender as RadComboBox;

            // A closed drop-down means the selection changed through code or binding rather than a
            // user pick, and that change is not written back.
            if (combobox == null || !combobox.IsDropDownOpen)
            {
                return;
            }

            if (ApexZViewModel.ApexZSettingsViewModel != null)
            {
                if (combobox.Name == "TimeZoneComboBox")
                {
                    // The chosen TimeZoneInfo is turned into the device's own time zone number by
                    // the settings view model before it is stored.
                    if (combobox.SelectionBoxItem is TimeZoneInfo)
                    {
                        ApexZViewModel.Settings.dateTimeParam.timeZone = ApexZViewModel.ApexZSettingsViewModel.TimeZoneInfoToApexZTimeZone(
                            (TimeZoneInfo) combobox.SelectionBoxItem);
                    }
                }

                if (combobox.Name == "DateFormatComboBox")
                {
                    // The newly selected item is stored as the format string (Text still shows the old one here).
                    ApexZViewModel.Settings.dateTimeParam.dateFormat = Convert.ToString(combobox.SelectedItem);
                }

                if (combobox.Name == "TimeFormatComboBox")
                {
                    ApexZViewModel.Settings.dateTimeParam.timeFormat = Convert.ToString(combobox.SelectedItem);
                }
            }
        }

        void TimePanel_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            ApexZViewModel = e.NewValue as ApexZViewModel;
        }

        /// <summary>
        /// Reads the data context directly instead of the cached property, and returns when it
        /// holds no ApexZViewModel.
        /// </summary>
        async void OnSetToSystemTime(object sender, RoutedEventArgs e)
        {
            var vm = DataContext as ApexZViewModel;
            if (vm == null) { return; }

            DateTime newTime = DateTime.Now;
            // The daylight saving flag is taken for the local zone at the current moment, so the
            // same click gives a different flag in summer and winter.
            bool isDst = TimeZoneInfo.Local.IsDaylightSavingTime(newTime);
            int newTimezoneSetting = vm.ApexZSettingsViewModel.TimeZoneInfoToApexZTimeZone(TimeZoneInfo.Local);

            // The settings are written before the await, so they already hold the new zone and
            // flag while the system time is being applied.
            vm.Settings.dateTimeParam.daylightSavingTime = isDst;
            vm.Settings.dateTimeParam.timeZone = newTimezoneSetting;

            await vm.SetUniToSystemTime(isDst, newTimezoneSetting);
        }
    }
}
