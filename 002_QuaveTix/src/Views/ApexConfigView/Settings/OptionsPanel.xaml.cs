/*
 * Code-behind for the options panel, writing user choices into the Settings of the ApexZViewModel
 * held in the data context. Turning users on or off asks for confirmation and puts the checkbox
 * back when the change is refused. Turning users on also needs at least one local admin user. The
 * time pickers reset a setting to zero when cleared and raise timer values that fall below a
 * minimum.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using QuaveTix.ViewModels;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.TimeSpanPicker;
using ValueChangedEventArgs = Telerik.Windows.Controls.TimeSpanPicker.ValueChangedEventArgs;

namespace QuaveTix.Views.ApexConfigView.Settings
{
    /// <summary>
    /// Interaction logic for OptionsPanel.xaml
    /// </summary>
    public partial class OptionsPanel : UserControl
    {
        public OptionsPanel()
        {
            InitializeComponent();

            this.DataContextChanged += OnDataContextChanged;
        }
        void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            ApexZViewModel = dependencyPropertyChangedEventArgs.NewValue as ApexZViewModel;
        }

        private ApexZViewModel ApexZViewModel { get; set; }

        /// <summary>
        /// By the time Click fires, IsChecked already holds the new state, so it is the value to
        /// confirm and, when refused, to undo.
        /// </summary>
        void EnableUsersCheckBox_OnClick(object sender, RoutedEventArgs e)
        {
            var checkBox = sender as CheckBox;
            var window = Window.GetWindow(this);

            if (checkBox == null || !checkBox.IsChecked.HasValue || window == null)
            {
                return;
            }

            MessageBoxResult messageBoxResult;

            if (checkBox.IsChecked.Value)
            {
                messageBoxResult = MessageBox.Show("Are you sure you want to enable users?", "Enable Users", MessageBoxButton.YesNo);

                // The local admin check runs after the Yes/No prompt; with no local admin the
                // answer is overridden to Cancel, so the checkbox is put back even if Yes was
                // chosen.
                if (ApexZViewModel != null)
                {
                    if (!ApexZViewModel.Users.Where(us => us.IsLocalAdmin).Any())
                    {
                        MessageBox.Show("Need to create at least one local admin user");
                        messageBoxResult = MessageBoxResult.Cancel;
                    }
                }
            }
            else
            {
                messageBoxResult = MessageBox.Show("Are you sure you want to disable users?", "Disable Users", MessageBoxButton.YesNo);
            }

            if (messageBoxResult == MessageBoxResult.Yes)
            {
                ApexZViewModel.Settings.authenticationParam.enableUsers = checkBox.IsChecked.Value;
            }
            else
            {
                // Flips the checkbox back to its state before the click, so what it shows matches
                // the setting that was not changed.
                checkBox.IsChecked = !checkBox.IsChecked;
            }

        }

        void Selector_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
        }

        private void ButtonBase_OnClick(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Picker events are told apart by reference when a picker is cleared, and by Name when it
        /// has a value.
        /// </summary>
        void TimePickerChanged(object sender, ValueChangedEventArgs e)
        {
            // A cleared picker writes 0 to its own setting: the timeout timer, the zero-count
            // timer or the zero-count delay.
            if (e.NewValue == null && ApexZViewModel != null)
            {
                if (sender.Equals(TimerPicker))
                {
                    ApexZViewModel.Settings.timeoutParam.timer = 0;
                }
                else if (sender.Equals(SampleTimerPicker))
                {
                    ApexZViewModel.Settings.zeroCountParam.timer = 0;
                }
                else if (sender.Equals(DelayTimePicker))
                {
                    ApexZViewModel.Settings.zeroCountParam.delayTimer = 0;
                }
                
                return;
            }

            var picker = sender as RadTimeSpanPicker;

            if (ApexZViewModel == null || picker == null || e.NewValue == null)
            {
                return;
            }

            // Only values below a minimum are written here. For example, 45 seconds in TimerPicker
            // sets the timeout timer to 60, and 3 seconds in SampleTimerPicker sets the zero-count
            // timer to 6. Values at or above the minimum, and any value in DelayTimePicker, pass
            // through unchanged.
            var newValue = e.NewValue.Value;

            switch (picker.Name)
            {
                case "TimerPicker":
                {
                    if (newValue.TotalSeconds < 60)
                    {
                        ApexZViewModel.Settings.timeoutParam.timer = 60;
                    }
                }
                    break;
                case "SampleTimerPicker":
                    {
                        if (newValue.TotalSeconds < 6)
                        {
                            ApexZViewModel.Settings.zeroCountParam.timer = 6;
                        }
                    }
                    break;
                default:
                    break;
            }
        }
    }
}
