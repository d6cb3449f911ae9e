using System;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace QuaveTix.Views.ApexConfigView.Recipes
{
    /// <summary>
    /// Interaction logic for NewRecipeWindow.xaml
    /// </summary>
    public partial class NewRecipeWindow: INotifyPropertyChanged, IDataErrorInfo
    {
        bool _recipeNameIsValid;
        MessageBoxResult _result;
        public event PropertyChangedEventHandler PropertyChanged;
        public static readonly DependencyProperty RecipeNameProperty =
            DependencyProperty.Register(nameof(RecipeName), typeof(string), typeof(NewRecipeWindow), new PropertyMetadata(null));

        public string Error
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Milliseconds of no typing before the name is checked, counted down in 100 ms steps.
        /// </summary>
        int changeDelay = 750;
        /// <summary>
        /// The remaining delay is shared by every pending check; 0 means no countdown is running.
        /// </summary>
        object typingDelay = 0;
        readonly object typingDelayLock = new object();

        public NewRecipeWindow() 
        {
            // Closing by any route other than a valid OK leaves Result as Cancel.
            Result = MessageBoxResult.Cancel;

            InitializeComponent();
        }

        public string RecipeName
        {
            get { return (string)GetValue(RecipeNameProperty); }
            set { SetValue(RecipeNameProperty, value); }
        }

        public bool RecipeNameIsValid
        {
            get { return _recipeNameIsValid; }
            set
            {
                if (_recipeNameIsValid == value) return;
                _recipeNameIsValid = value;
                OnPropertyChanged("Item");
                OnPropertyChanged(nameof(RecipeNameIsValid));
            }
        }

        public MessageBoxResult Result
        {
            get { return _result; }
            private set
            {
                if (_result == value)
                {
                    return;
                }

                _result = value;
                OnPropertyChanged();
            }
        }

        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        public string this[string columnName]
        {
            get
            {
                if (!RecipeNameIsValid)
                {
                    // An empty box shows no error; only a non-empty invalid name is reported.
                    if (columnName == nameof(RecipeNameIsValid) && NamedEntered())
                        return "The recipe name is invalid.";
                }
                return "";
            }
        }

        void OkButton_OnClick(object sender, RoutedEventArgs e)
        {
            // Result becomes OK only once the name passes the check, so an invalid name that keeps
            // the window open leaves it as Cancel.
            RecipeNameIsValid = NameIsValid();
            if (!RecipeNameIsValid)
            {
                // The setter does not notify when the value is unchanged, so this is raised again
                // to refresh the error shown.
                OnPropertyChanged(nameof(RecipeNameIsValid));
            }
            else
            {
                Result = MessageBoxResult.OK;
                DialogResult = true;
                Close();
            }
        }

        void CancelButton_OnClick(object sender, RoutedEventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Runs for every keystroke. Only the call whose countdown reaches zero sets the validity;
        /// calls returning false change nothing.
        /// </summary>
        protected async void NameChanged(object sender, RoutedEventArgs e)
        {
            // With 750 ms and keys at 0 and 300 ms, the second call returns false at once, and the
            // first call's countdown restarts and ends near 1200 ms.
            var userDoneTyping = await UserFinishedTyping();
            if (!NameIsValid() & userDoneTyping)
            {
                RecipeNameIsValid = false;
                OnPropertyChanged(nameof(RecipeNameIsValid));
            }
            else if (NameIsValid() & userDoneTyping)
            {
                RecipeNameIsValid = true;
                OnPropertyChanged(nameof(RecipeNameIsValid));
            }
        }

        protected bool NamedEntered()
        {
            return !String.IsNullOrEmpty(RecipeNameBox.Text);
        }

        protected bool NameIsValid()
        {
            // The literal "New Recipe" is rejected along with an empty name.
            return NamedEntered() && RecipeNameBox.Text != "New Recipe";
        }

        protected async Task<bool> UserFinishedTyping()
        {
            return await Task.Factory.StartNew(() =>
            {
                var thisDelay = 0; //Initially this delay is zero
                lock (typingDelayLock) //locked to other tasks
                {
                    //if the delay has been increased, then the user is still typing and THIS task should exit out.
                    if ((int)typingDelay > 0)
                    {
                        // A keystroke during a countdown restarts the running one and reports not
                        // done.
                        typingDelay = changeDelay;
                        return false;
                    }
                    typingDelay = thisDelay = changeDelay; //change the delay, this task starts counting down to zero
                }

                while (thisDelay > 0) //counts the delay down to zero
                {
                    Thread.Sleep(100); //poll time is 0.1 seconds
                    lock (typingDelayLock)
                    {
                        //if the delay has been increased while this task is counting down
                        if ((int)typingDelay != thisDelay)
                        {
                            //update this task's version of the delay for the next loop
                            thisDelay = (int)typingDelay;
                        }
                        else //the delay wasn't increased, count down
                        {
                            typingDelay = thisDelay = (int)typingDelay - 100;
                        }
                        // 750 is not a multiple of 100, so the count ends at -50; that is why this
                        // test uses <= rather than ==.
                        if ((int)typingDelay <= 0)
                        {
                            //The user is done typing
                            return true; //exit out, return true
                        }
                    }
                }
                return true;
            });
        }

        void RecipeNameBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            NameChanged(sender, e);   
        }
    }
}
