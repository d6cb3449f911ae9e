/*
 * A DependencyObject that pairs a display string with a value of any type. Both are dependency
 * properties defaulting to null, so each can be set or bound from XAML.
 */
using System.Windows;

namespace QuaveTix.Helpers
{
    public class ComboBoxItemDisplayHelper : DependencyObject

    {

        /// <summary>
        /// Registered under the name "Display"; the property wrapper below only reads and writes
        /// this store.
        /// </summary>
        public static readonly DependencyProperty DisplayProperty = DependencyProperty.Register("Display",
            typeof(string), typeof(ComboBoxItemDisplayHelper), new PropertyMetadata(null));

        public string Display
        {
            get => (string) GetValue(DisplayProperty);
            set => SetValue(DisplayProperty, value);
        }

        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value",
            typeof(object), typeof(ComboBoxItemDisplayHelper), new PropertyMetadata(null));

        public object Value
        {
            get => GetValue(ValueProperty);
            set => SetValue(ValueProperty, value);
        }
    }
}
