/*
 * Restricts what a watermark text box accepts, based on InputType and EmptyTextAllowed. On load it
 * replaces the Text binding with a copy that updates the source on every keystroke and carries a
 * rule running the same checks. While text is being typed, a change that breaks the character
 * rules is reverted to previousText, the last accepted value. On losing focus, empty, invalid or
 * reserved text is also replaced by previousText. When focus moves to the box's own context menu,
 * that check waits until the menu loses focus.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using QuaveTix.ViewModels;
using Telerik.Windows.Controls;

namespace QuaveTix.Controls
{
    public class InputValidatedTextBox : RadWatermarkTextBox
    {
        /// <summary>
        /// Defaults to true and binds two-way by default.
        /// </summary>
        public static readonly DependencyProperty EmptyTextAllowedProperty =
            DependencyProperty.Register("EmptyTextAllowed",
                 typeof(bool), typeof(InputValidatedTextBox),
                 new FrameworkPropertyMetadata(true, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// Defaults to Username, so the reserved name "admin" applies unless another type is set.
        /// </summary>
        public static readonly DependencyProperty InputTypeProperty =
            DependencyProperty.Register("InputType",
                 typeof(InputValidationType), typeof(InputValidatedTextBox),
                 new FrameworkPropertyMetadata(InputValidationType.Username, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        
        protected bool CanStartWithNumbers;

        /// <summary>
        /// False until Loaded or DataContextChanged runs; until then the binding's rule accepts
        /// every value.
        /// </summary>
        private bool loaded;
        /// <summary>
        /// The last accepted text and the target of every revert. It is updated only for text that
        /// is valid, not disallowed-empty and not a reserved name.
        /// </summary>
        private string previousText;

        public InputValidatedTextBox()
        {
            //Set default styles
            SetResourceReference(FrameworkElement.StyleProperty, typeof(RadWatermarkTextBox));

            Loaded += InputValidatedTextBox_Loaded;
        }

        public bool EmptyTextAllowed
        {
            get => (bool)GetValue(EmptyTextAllowedProperty);
            set => SetValue(EmptyTextAllowedProperty, value);
        }

        public InputValidationType InputType
        {
            get => (InputValidationType)GetValue(InputTypeProperty);
            set => SetValue(InputTypeProperty, value);
        }

        /// <summary>
        /// previousText is seeded here with the current text, so the first revert goes back to the
        /// initial value.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            DataContextChanged += InputValidatedTextBox_DataContextChanged;
            TextChanged += InputValidatedTextBox_TextChanged;
            LostFocus += InputValidatedTextBox_LostFocus;
            LostKeyboardFocus += InputValidatedTextBox_LostKeyboardFocus;

            previousText = Text;
        }

        /// <summary>
        /// Builds a fresh Binding with the same settings, because the one already in use cannot be
        /// edited. ValidationRules are not copied, so the copy starts with an empty rule list.
        /// Source, ElementName and RelativeSource are set only when present, since a Binding takes
        /// just one kind of source.
        /// </summary>
        protected Binding CloneBinding(Binding binding)
        {
            var newBinding = new Binding();
            if (binding.Source != null)
            {
                newBinding.Source = binding.Source;
            }

            newBinding.AsyncState = binding.AsyncState;
            newBinding.BindingGroupName = binding.BindingGroupName;
            newBinding.BindsDirectlyToSource = binding.BindsDirectlyToSource;
            newBinding.Converter = binding.Converter;
            newBinding.ConverterCulture = binding.ConverterCulture;
            newBinding.ConverterParameter = binding.ConverterParameter;

            if (binding.ElementName != null)
            {
                newBinding.ElementName = binding.ElementName;
            }

            newBinding.FallbackValue = binding.FallbackValue;
            newBinding.IsAsync = binding.IsAsync;
            newBinding.Mode = binding.Mode;
            newBinding.NotifyOnSourceUpdated = binding.NotifyOnSourceUpdated;
            newBinding.NotifyOnTargetUpdated = binding.NotifyOnTargetUpdated;
            newBinding.NotifyOnValidationError = binding.NotifyOnValidationError;
            newBinding.Path = binding.Path;

            if (binding.RelativeSource != null)
            {
                newBinding.RelativeSource = binding.RelativeSource;
            }

            newBinding.StringFormat = binding.StringFormat;
            newBinding.TargetNullValue = binding.TargetNullValue;
            newBinding.UpdateSourceExceptionFilter = binding.UpdateSourceExceptionFilter;
            newBinding.UpdateSourceTrigger = binding.UpdateSourceTrigger;
            newBinding.ValidatesOnDataErrors = binding.ValidatesOnDataErrors;
            newBinding.ValidatesOnExceptions = binding.ValidatesOnExceptions;
            newBinding.XPath = binding.XPath;

            return newBinding;
        }

        protected bool ContainsComma(string text)
        {
            return text.Contains(",");
        }
        protected bool ContainsPeriod(string text)
        {
            return text.Contains(".");
        }

        /// <summary>
        /// Exact, case-sensitive match against the placeholder for the current input type;
        /// LocationName has no reserved value.
        /// </summary>
        protected bool ContainsRestrictedName(string text)
        {
            var contains = false;
            switch (InputType)
            {
                case InputValidationType.Username:
                    contains = text == "admin";
                    break;
                case InputValidationType.FirstName:
                    contains = text == "First";
                    break;
                case InputValidationType.LastName:
                    contains = text == "Last";
                    break;
                case InputValidationType.RecipeName:
                    contains = text == "New Recipe";
                    break;
                case InputValidationType.RoomName:
                    contains = text == "New Room";
                    break;
            }

            return contains;
        }

        /// <summary>
        /// Null or empty passes so that emptiness is decided only by EmptyTextAllowed. Only ASCII
        /// letters count.
        /// </summary>
        protected bool FirstCharIsLetter(string text)
        {
            if (string.IsNullOrEmpty(text)) return true;
            var regexItem = new Regex("[a-zA-Z]");
            return regexItem.IsMatch(text[0].ToString());
        }

        protected bool FirstCharIsLetterOrNumber(string text)
        {
            if (string.IsNullOrEmpty(text)) return true;
            var regexItem = new Regex("[a-zA-Z0-9]");
            return regexItem.IsMatch(text[0].ToString());
        }

        /// <summary>
        /// True only when empty text is not allowed and the box's current Text is blank after
        /// trimming.
        /// </summary>
        protected bool IsTextEmpty(string text)
        {
            return !EmptyTextAllowed && string.IsNullOrEmpty(Text.Trim());
        }

        /// <summary>
        /// Checks in two stages. The per-type rules come first: the first character, plus no period
        /// for locations or no comma for the other types. Then every character must be an ASCII
        /// letter, a digit or one of the listed symbols; the empty string matches. For example,
        /// "Room 1" passes, "Room,1" fails as a RoomName, and "Ré" fails the character list.
        /// </summary>
        protected bool IsValidText(string text)
        {
            var isValid = true;

            switch (InputType)
            {
                case InputValidationType.LocationName:
                    isValid = ValidLocationName(text);
                    break;
                case InputValidationType.Username:
                    isValid = ValidUsername(text);
                    break;
                case InputValidationType.RecipeName:
                    isValid = ValidRecipeName(text);
                    break;
                case InputValidationType.RoomName:
                    isValid = ValidRoomName(text);
                    break;
                case InputValidationType.FirstName:
                    isValid = ValidName(text);
                    break;
                case InputValidationType.LastName:
                    isValid = ValidName(text);
                    break;
            }

            if (!isValid) return false;

            // These fragments are escaped to sit inside a character class; \s admits any
            // whitespace.
            const string brackets = @"\[\]\{\}";
            const string symbols = @"#%\^\*\+=_\\\|~<>";
            const string punctuation = @"\-/:;\(\)\$&@\.\?!\s""'";

            var regexItem = new Regex("^[a-zA-Z0-9" + brackets + symbols + punctuation + "]*$");

            if (!regexItem.IsMatch(text)) return false;

            return true;
        }

        /// <summary>
        /// Text equal to previousText counts as valid without rechecking, so reverting to it is
        /// never rejected.
        /// </summary>
        protected bool TextChangeIsValid(string text)
        {
            var isValid = true;
            if (text != previousText)
            {
                isValid = IsValidText(text);
            }

            return isValid;
        }

        protected bool ValidLocationName(string text)
        {
            return FirstCharIsLetter(text) && !ContainsPeriod(text);
        }

        protected bool ValidName(string text)
        {
            return FirstCharIsLetterOrNumber(text) && !ContainsComma(text);
        }

        protected bool ValidRecipeName(string text)
        {
            return FirstCharIsLetter(text) && !ContainsComma(text);
        }

        protected bool ValidRoomName(string text)
        {
            return FirstCharIsLetter(text) && !ContainsComma(text);
        }

        protected bool ValidUsername(string text)
        {
            return FirstCharIsLetter(text) && !ContainsComma(text);
        }

        /// <summary>
        /// When the data context moves away from the item the Text binding points at, the text is
        /// checked and pushed to that old item before the binding follows the new one.
        /// </summary>
        private void InputValidatedTextBox_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            BindingExpression be = GetBindingExpression(TextBox.TextProperty);
            if (e.OldValue != null &&
                be != null &&
                e.OldValue.Equals(be.DataItem))
            {
                LostFocusCheck();
                be.UpdateSource();
            }

            loaded = true;
        }

        private void InputValidatedTextBox_Loaded(object sender, RoutedEventArgs e)
        {
            // Caps input at 16 characters.
            MaxLength = 16;
            var be = GetBindingExpression(TextBox.TextProperty);
            var binding = be?.ParentBinding;
            if (binding != null)
            {
                var vmt = be.DataItem as ValidationViewModel;
                if (vmt != null)
                {
                    // The view model's validation is switched off while the binding is cleared and
                    // reset, and back on afterwards.
                    vmt.EnableValidation = false;
                }

                var newBinding = CloneBinding(binding);
                var validator = new InputValidatedTextBoxValidationRule(text =>
                {
                    var isValid = true;
                    if (loaded)
                    {
                        // Empty text must be allowed or absent, the characters must pass
                        // IsValidText, and the text must not be a reserved name. Any failure
                        // yields a message quoting the text, while an empty message tells the rule
                        // the value is valid.
                        isValid = EmptyTextAllowed || !string.IsNullOrEmpty(text);
                        isValid &= IsValidText(text);
                        isValid &= !ContainsRestrictedName(text);
                    }

                    return isValid ? string.Empty : "\"" + text + "\" is not valid.";
                });
                // The old binding is cleared and the edited copy is set in its place, because the
                // binding in use cannot be changed in place.
                BindingOperations.ClearBinding(this, TextProperty);
                newBinding.ValidationRules.Add(validator);
                // PropertyChanged makes the rule run on each keystroke rather than on focus loss.
                newBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged;
                newBinding.ValidatesOnDataErrors = true;
                SetBinding(TextProperty, newBinding);
                if (vmt != null)
                {
                    vmt.EnableValidation = true;
                }
            }

            loaded = true;
        }

        private void InputValidatedTextBox_LostFocus(object sender, RoutedEventArgs e)
        {
            LostFocusCheck();
        }

        private void InputValidatedTextBox_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            // If the new focused element is a ContextMenu that is a child of the sender.
            if (e.NewFocus is ContextMenu menu && menu.PlacementTarget.Equals(sender))
            {
                menu.LostFocus += Menu_LostFocus;
                menu.LostKeyboardFocus += Menu_LostKeyboardFocus;
            }
            else
            {
                LostFocusCheck();
            }
        }

        /// <summary>
        /// An invalid change that replaces the whole text clears the box. Any other invalid change
        /// restores previousText and places the caret. For example, typing "," at offset 4 leaves
        /// the caret at 4, and an invalid deletion of 2 characters at offset 3 leaves it at 5,
        /// after the restored characters.
        /// </summary>
        private void InputValidatedTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            var isValid = TextChangeIsValid(Text);

            // Text has changed, so at least 1 change exists.
            var firstChange = e.Changes.FirstOrDefault();
            if (!isValid)
            {
                // AddedLength equal to the whole length means the content was replaced at once.
                // Setting Text to "" raises TextChanged again; "" passes IsValidText, so it
                // becomes previousText when empty text is allowed.
                if (firstChange?.AddedLength == Text.Length)
                {
                    // The textbox content has changed entirely. Probably a paste into the textbox of (entire text) > 16 chars, or an empty string.
                    Text = "";
                    return;
                }
            }

            if (!isValid)
            {
                // Revert the invalid change and put the caret back at the point of the change.
                Text = previousText;
                if (firstChange != null)
                    CaretIndex = firstChange.AddedLength == 0 && firstChange.RemovedLength != 0 ? firstChange.Offset + firstChange.RemovedLength : firstChange.Offset;
            }
            else
            {
                // Text hasn't changed or is valid
                if (!IsTextEmpty(Text) && !ContainsRestrictedName(Text))
                {
                    previousText = Text;
                }
            }
        }

        /// <summary>
        /// Shared by focus loss, the deferred context-menu check and the data-context change.
        /// </summary>
        private void LostFocusCheck()
        {
            if (IsTextEmpty(Text) || !TextChangeIsValid(Text) || ContainsRestrictedName(Text))
            {
                Text = previousText;
            }
        }

        /// <summary>
        /// Each menu handler detaches both handlers, so whichever fires first runs the deferred
        /// check only once.
        /// </summary>
        private void Menu_LostFocus(object sender, RoutedEventArgs e)
        {
            var menu = sender as ContextMenu;

            if (!IsFocused && !IsKeyboardFocused)
            {
                LostFocusCheck();
            }

            if (menu != null)
            {
                menu.LostFocus -= Menu_LostFocus;
                menu.LostKeyboardFocus -= Menu_LostKeyboardFocus;
            }
        }

        private void Menu_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            var menu = sender as ContextMenu;

            if (!IsFocused && !IsKeyboardFocused)
            {
                LostFocusCheck();
            }

            if (menu != null)
            {
                menu.LostFocus -= Menu_LostFocus;
                menu.LostKeyboardFocus -= Menu_LostKeyboardFocus;
            }
        }
    }

    /// <summary>
    /// Wraps a function that returns an error message for a string; a null or empty message means
    /// the value is valid.
    /// </summary>
    internal class InputValidatedTextBoxValidationRule : ValidationRule
    {
        public InputValidatedTextBoxValidationRule(Func<string, string> validator)
        {
            ValidationMethod = validator;
            // Runs after any converter, and also when the source pushes a value to the target.
            ValidationStep = ValidationStep.ConvertedProposedValue;
            ValidatesOnTargetUpdated = true;
        }

        protected Func<string, string> ValidationMethod { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (value is string textToValidate)
            {
                var message = ValidationMethod(textToValidate);
                return new ValidationResult(string.IsNullOrEmpty(message), message);
            }

            // Non-string values always pass.
            return new ValidationResult(true, null);
        }
    }
}
