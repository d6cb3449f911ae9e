/*
 * Dialog for entering a new room, bound to a RoomViewModel taken from its data context. Validation
 * on the view model is switched on once the window has loaded, so the view model must be set
 * before then. OK closes the dialog with a positive result only when the view model reports a
 * valid view, while Cancel closes it without touching Result or DialogResult.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Timers;
using System.Windows;
using System.Windows.Controls;
using QuaveTix.Controls;
using QuaveTix.ViewModels.Rooms;
using Telerik.Windows.Controls;
using InputValidatedTextBox = QuaveTix.Controls.InputValidatedTextBox;

namespace QuaveTix.Views.ApexConfigView.Rooms
{
    /// <summary>
    /// Interaction logic for NewRoomWindow.xaml
    /// </summary>
    public partial class NewRoomWindow : RadWindow
    {
        public static readonly DependencyProperty RoomNameProperty =
            DependencyProperty.Register("RoomName", typeof(string), typeof(NewRoomWindow), new PropertyMetadata(null));

        /// <summary>
        /// Declared with new, so it hides any PropertyChanged on the base window, and only
        /// OnPropertyChanged below raises it.
        /// </summary>
        public new event PropertyChangedEventHandler PropertyChanged;

        protected RoomViewModel Room;
        private object typingDelay = 0;

        public NewRoomWindow() : base()
        {
            InitializeComponent();

            DataContextChanged += NewRoomWindow_DataContextChanged;
            Loaded += NewRoomWindow_Loaded;
        }

        void NewRoomWindow_Loaded(object sender, RoutedEventArgs e)
        {
            Room.EnableValidation = true;
        }

        /// <summary>
        /// Keeps Room in step with the data context, so OK and Loaded work on whichever
        /// RoomViewModel was assigned last.
        /// </summary>
        void NewRoomWindow_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            DataContext = e.NewValue as RoomViewModel;
            Room = (RoomViewModel)DataContext;
        }

        public bool RoomNameIsValid { get; set; }
        /// <summary>
        /// Stays at its default value unless OK succeeds, so callers can tell a confirmed dialog
        /// from one that was closed.
        /// </summary>
        public MessageBoxResult Result { get; private set; }

        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        private void OkButton_OnClick(object sender, RoutedEventArgs e)
        {
            // Result becomes OK and DialogResult true only for a valid view; an invalid one keeps
            // the window open and leaves both unchanged.
            if (!Room.ViewIsValid) { return; }

            Result = MessageBoxResult.OK;
            DialogResult = true;
            Close();
        }

        void CancelButton_OnClick(object sender, RoutedEventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Checks only that the name box text is neither null nor empty; whitespace alone still
        /// counts as entered.
        /// </summary>
        protected bool NamedEntered()
        {
            return !string.IsNullOrEmpty(RoomNameBox.Text);
        }
    }
}
