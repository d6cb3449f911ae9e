/*
 * Shows a grid of rooms taken from the data context. The grid's built-in add action is replaced by
 * a modal dialog that edits a newly created room before it is inserted. Buttons on each row open a
 * location-selection dialog or remove that row's room. On load, validation is switched on for
 * every room in the collection found at that moment, and on unload it is switched off for that
 * same collection.
 */
using QuaveTix.ViewModels;
using QuaveTix.ViewModels.Rooms;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls.GridView;


namespace QuaveTix.Views.ApexConfigView.Rooms
{
    /// <summary>
    /// Interaction logic for RoomsPanel.xaml
    /// </summary>
    public partial class RoomsPanel : UserControl
    {
        public static readonly DependencyProperty SelectedItemProperty =
            DependencyProperty.Register(nameof(SelectedItem), typeof(object), typeof(RoomsPanel), new PropertyMetadata(null));
        /// <summary>
        /// Keeps the collection captured at load, so Unloaded turns validation off on the same
        /// items even if the data context changed since. It stays null if load found no rooms.
        /// </summary>
        ObservableCollection<RoomViewModel> rooms;

        public object SelectedItem
        {
            get { return GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        public RoomsPanel()
        {
            InitializeComponent();
            RoomsGridView.AddingNewDataItem += AddingNewDataItem;
            Loaded += RoomsPanel_Loaded;
            Unloaded += RoomsPanel_Unloaded;
        }

        IApexZViewModel ApexZViewModel
        {
            get { return DataContext as IApexZViewModel; }
            set { DataContext = value; }
        }

        void AddingNewDataItem(object sender, GridViewAddingNewEventArgs e)
        {
            // Cancelling stops the grid from inserting its own blank row; AddNewRoom creates the
            // room and inserts it instead.
            e.Cancel = true;
            AddNewRoom();
        }

        void AddNewRoom()
        {
            // A null from CreateRoom ends the add without showing the dialog.
            var newRoom = ApexZViewModel.Rooms.CreateRoom();
            if (newRoom != null)
            {
                NewRoomWindow newRoomWindow = new NewRoomWindow()
                {
                    DataContext = newRoom,
                    Owner = Window.GetWindow(this)
                };

                newRoomWindow.ShowDialog();
                // DialogResult is nullable, so only an explicit true inserts the room; closing or
                // cancelling the dialog leaves it out.
                if (newRoomWindow.DialogResult.HasValue && newRoomWindow.DialogResult.Value)
                {
                    if (ApexZViewModel.Rooms.InsertRoom(newRoom) != null)
                    {
                        // Scrolls to the first item and then the last, so the grid ends up showing
                        // the end of the list.
                        RoomsGridView.ScrollIntoView(ApexZViewModel.Rooms.Items.First());
                        RoomsGridView.ScrollIntoView(ApexZViewModel.Rooms.Items.Last());
                    }
                }
            }
        }

        void LocationsButton_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            if (sender is Telerik.Windows.Controls.RadButton button)
            {
                if (button.DataContext is
                    RoomViewModel roomViewModel)
                {
                    // The selection view model gets both the clicked row's room and the
                    // collection's NoRoom value.
                    RoomLocationSelectionViewModel locationsViewModel = new RoomLocationSelectionViewModel(roomViewModel, ApexZViewModel.Rooms.NoRoom);

                    var selectLocationsWindow = new Locations.SelectLocationWindow()
                    {
                        DataContext = locationsViewModel,
                        Owner = Window.GetWindow(this)
                    };

                    selectLocationsWindow.ShowDialog();
                }
            }
        }

        void OnRemoveRoom(object sender, System.Windows.RoutedEventArgs e)
        {
            if (sender is Telerik.Windows.Controls.RadButton button)
            {
                if (button.DataContext is
                    RoomViewModel roomViewModel)
                {
                    ApexZViewModel.RemoveRoom(roomViewModel);
                }
            }
        }

        void RoomsPanel_Loaded(object sender, RoutedEventArgs e)
        {
            // Returns early, leaving rooms null, when the data context is not an
            // ApexZViewModelBase or has no Rooms.
            if (!(DataContext is ApexZViewModelBase applicationViewModel) || applicationViewModel.Rooms == null)
            {
                return;
            }

            rooms = applicationViewModel.Rooms.Items;
            foreach (var roomViewModel in rooms)
            {
                roomViewModel.EnableValidation = true;
            }
        }

        void RoomsPanel_Unloaded(object sender, RoutedEventArgs e)
        {
            if (rooms == null)
            {
                return;
            }

            foreach (var roomViewModel in rooms)
            {
                roomViewModel.EnableValidation = false;
            }
        }
    }
}
