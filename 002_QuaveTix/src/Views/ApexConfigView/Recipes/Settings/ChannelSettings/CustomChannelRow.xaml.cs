using System.Windows.Controls;
using System.Windows;
using System.Windows.Input;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Recipes.Settings.ChannelSettings
{
    public partial class CustomChannelRow: UserControl
    {
        /// <summary>
        /// Row for one custom channel. Every limit and enable flag binds two-way by default, so
        /// edits flow back to the recipe without setting Mode in XAML.
        /// </summary>
        public CustomChannelRow()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Channel size is kept as a string and defaults to null, not to an empty string.
        /// </summary>
        public static readonly DependencyProperty ChannelSizeProperty = 
            DependencyProperty.Register(
                nameof(ChannelSize),
                typeof(string),
                typeof(CustomChannelRow),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public string ChannelSize
        {
            get
            {
                return (string)GetValue(ChannelSizeProperty);
            }
            set
            {
                SetValue(ChannelSizeProperty, value);
            }
        }
        
        /// <summary>
        /// Defaults to 0.0, which is also the value a cleared limit box falls back to.
        /// </summary>
        public static readonly DependencyProperty WarningLimitProperty = 
            DependencyProperty.Register(
                nameof(WarningLimit),
                typeof(double),
                typeof(CustomChannelRow),
                new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public double WarningLimit
        {
            get
            {
                return (double)GetValue(WarningLimitProperty);
            }
            set
            {
                SetValue(WarningLimitProperty, value);
            }
        }
        
        public static readonly DependencyProperty AlarmLimitProperty = 
            DependencyProperty.Register(
                nameof(AlarmLimit),
                typeof(double),
                typeof(CustomChannelRow),
                new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public double AlarmLimit
        {
            get
            {
                return (double)GetValue(AlarmLimitProperty);
            }
            set
            {
                SetValue(AlarmLimitProperty, value);
            }
        }

        /// <summary>
        /// The channel flag and the warning and alarm flags are separate properties; nothing here
        /// ties one to another.
        /// </summary>
        public static readonly DependencyProperty ChannelEnabledProperty =
            DependencyProperty.Register(
                nameof(ChannelEnabled),
                typeof(bool),
                typeof(CustomChannelRow),
                new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public bool ChannelEnabled
        {
            get => (bool)GetValue(ChannelEnabledProperty);
            set => SetValue(ChannelEnabledProperty, value);
        }

        public static readonly DependencyProperty WarningLimitEnabledProperty =
            DependencyProperty.Register(
                nameof(WarningLimitEnabled),
                typeof(bool),
                typeof(CustomChannelRow),
                new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public bool WarningLimitEnabled
        {
            get => (bool)GetValue(WarningLimitEnabledProperty);
            set => SetValue(WarningLimitEnabledProperty, value);
        }

        public static readonly DependencyProperty AlarmLimitEnabledProperty =
            DependencyProperty.Register(
                nameof(AlarmLimitEnabled),
                typeof(bool),
                typeof(CustomChannelRow),
                new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public bool AlarmLimitEnabled
        {
            get => (bool)GetValue(AlarmLimitEnabledProperty);
            set => SetValue(AlarmLimitEnabledProperty, value);
        }

        /// <summary>
        /// Restricts TextBox input to 6 characters (excluding the '.' decimal point).
        /// This follows the values in the hardware where mean concentration for custom
        /// channels has a maximum value of 6 digits.
        /// </summary>
        private void UIElement_OnPreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            // The check runs before the typed character is inserted. It blocks input once the
            // current text is already longer than six characters, and the limit counts every
            // character shown.
            if ((sender as RadNumericUpDown).ContentText.Length > 6)
            {
                e.Handled = true;
            }
        }

        private void WarningLimit_OnValueChanged(object sender, RadRangeBaseValueChangedEventArgs e)
        {
            // Telerik contol sets NewValue to null if the the textbox contains text
            // or is blank. Setting the result of the conversion of NewValue.Value to 0.0
            // does in fact result in the Warning_Limit being set to NewValue.Value or 0.0
            // respectively; however the Telerik Control seems to not update the GUI
            // representation of Warning_Limit :/. This issue is present even if
            // binding is explicitly set to using TwoWay - also explicitly setting binding
            // mode to OneWayToSource won't help as it updates the property and not the
            // dependency property. The workaround I cannot explain is to set Warning_Limit
            // to -1.0 and immediately afterwards set it to 0.0. This will then be reflected
            // in the Control and cause no issues with the record being regarded as dirty.
            if(!e.NewValue.HasValue)
            {
                // The limit may already be 0.0. Setting it to 0.0 again would not change the
                // dependency property, so the control would not redraw. Stepping through -1.0
                // forces two real changes and ends at 0.0.
                WarningLimit = -1.0;
                WarningLimit = 0.0;
            }
        }

        private void AlarmLimit_OnValueChanged(object sender, RadRangeBaseValueChangedEventArgs e)
        {
            // This is the same refresh workaround as for the warning limit. An empty or
            // non-numeric box ends up showing 0.0.
            if(!e.NewValue.HasValue)
            {
                AlarmLimit = -1.0;
                AlarmLimit = 0.0;
            }
        }
    }
}
