using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using ApexZDriver.v101.Concretes;
using QuaveTix.ValueConverters;
using QuaveTix.ViewModels;
using QuaveTix.ViewModels.Users;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using System.Collections.ObjectModel;

namespace QuaveTix.Views.ApexConfigView.Users
{
    /// <summary>
    ///     Interaction logic for UsersPanel.xaml
    /// </summary>
    public partial class UsersPanel : UserControl
    {

        private ObservableCollection<QuaveTix.ViewModels.Users.IUserViewModel> users;

        public UsersPanel()
        {
            InitializeComponent();
            UsersGridView.AddingNewDataItem += AddingNewDataItem;
            DataContextChanged += OnDataContextChanged;
            Loaded += UsersPanel_Loaded;
            Unloaded += UsersPanel_Unloaded;
        }

        private IApexZViewModel ApexZViewModel
        {
            get { return DataContext as IApexZViewModel; }
            set { DataContext = value; }
        }

        /// <summary>
        ///     Add a new user to the system, based on the user window that pops-up when you select the "Add" button.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void AddingNewDataItem(object sender, GridViewAddingNewEventArgs e)
        {
            // The grid's own new row is always cancelled; users are only added through the dialog
            // below.
            e.Cancel = true;
            // Once the limit is reached the add request is ignored without any message.
            if (ApexZViewModel.Users.Count < NewRowConverter.MaxUsers)
            {
                // Find a unique user number
                // Because Users have a unique user number
                // we grab the max user number and increment it,
                // that will give us a new, unique user number
                var userNumber = ApexZViewModel.Users.Max(u => u.UserNumber) ?? 0;
                // Example: numbers 1, 2 and 5 give 6. An empty list makes Max return null, so the
                // first user gets 1. Gaps are never reused.
                userNumber += 1;

                // The new user receives every location number.
                var locations = from x in ApexZViewModel.Locations.Items
                                select x.locationNumber;

                // New users always start as "local" accounts with the "userGenerated" marker.
                var user = new UserViewModel(new ApexZDriver.v101.Concretes.User(
                    null, null, null, 3, null,
                    null, userNumber, "", "",
                    locations, null, null, "userGenerated")
                { accountType = "local" }, ApexZViewModel.Users);

                UserWindow userDialog = new UserWindow { DataContext = user, Owner = Window.GetWindow(this) };
                userDialog.ShowDialog();
                // Only an explicit true result creates the user. On cancel or close the view model
                // is dropped and the number is not taken.
                if (userDialog.DialogResult != null)
                    if (userDialog.DialogResult.Value)
                        ApexZViewModel.CreateUser(user);
            }
        }

        void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            // A DataContext that is not an IApexZViewModel becomes null here; the handlers below
            // use ApexZViewModel without a check.
            ApexZViewModel = dependencyPropertyChangedEventArgs.NewValue as IApexZViewModel;
        }


        /// <summary>
        ///     Remove a user based on the delete button click
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnRemoveUser(object sender, RoutedEventArgs e)
        {
            if (sender is RadButton button)
            {
                var user = button.DataContext as UserViewModel;
                // This button deletes at once, without the confirmation the grid's Deleting
                // handler asks for.
                if (user != null)
                    ApexZViewModel.DeleteUser(user);
            }
        }

        /// <summary>
        ///     When the password button is pressed, open up the reset password window
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void PasswordButton_OnClick(object sender, RoutedEventArgs e)
        {
            if (sender is RadButton button)
            {
                var user = button.DataContext as UserViewModel;
                SetPasswordWindow changePassWindow = new SetPasswordWindow { DataContext = user, Owner = Window.GetWindow(this) };
                changePassWindow.ShowDialog();

                if (changePassWindow.DialogResult != null)
                    if (changePassWindow.DialogResult.Value)
                    {
                        // The user is updated only when the dialog returned true, which needs
                        // SetPassword to have succeeded.
                        ApexZViewModel.UpdateUser(user);
                    }
            }
        }


        /// <summary>
        ///     Display a dialog for the user to comfirm the removal of an existing user
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void UsersGridView_OnDeleting(object sender, GridViewDeletingEventArgs e)
        {
            var users = e.Items.ToArray();
            var window = Window.GetWindow(this);
            // The question is only asked when the hosting window has an Owner. Otherwise nothing
            // is deleted here and the grid's own delete goes ahead.
            if (window?.Owner != null)
            {
                var questionMessage = string.Empty;
                // The message names the user only when there is one item; if the first item is not
                // a UserViewModel, the text stays empty.
                if (users[0] is UserViewModel user)
                    questionMessage = users.Length > 1 ? "Delete Users?" : "Delete " + user.Username + "?";
                if (MessageBox.Show(window.Owner, questionMessage, "User Deletion", MessageBoxButton.YesNo) ==
                    MessageBoxResult.Yes)
                    foreach (var usr in users)
                    {
                        var myUser = usr as UserViewModel;
                        ApexZViewModel.DeleteUser(myUser);
                    }
                else
                    e.Cancel = true;
            }
        }


        private void UsersPanel_Loaded(object sender, RoutedEventArgs e)
        {

            if (!(DataContext is ApexZViewModelBase apezViewModel) || apezViewModel.Users == null)
                return;

            // The collection is kept so Unloaded turns validation off on the same users, even if
            // DataContext changes in between.
            users = apezViewModel.Users;
            foreach (var user in users.OfType<UserViewModel>())
                user.EnableValidation = true;

        }

        /// <summary>
        ///     Clear out validation errors when user leaves the users page.  This makes putting in bad data cause the errors
        ///     Only be displayed when the user chooses to re-enter the users page.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void UsersPanel_Unloaded(object sender, RoutedEventArgs e)
        {
            // Nothing is kept when Loaded found no users, so there is nothing to reset.
            if (users == null) return;
            foreach (var user in users.OfType<UserViewModel>())
                user.EnableValidation = false;
        }

        /// <summary>
        /// Set the permissions of a user pased on their user level selection
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnGroupSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!(sender is RadComboBox combo))
                return;
            // Permissions are recomputed on every group change in the row.
            if (combo.DataContext is UserViewModel user)
                user.User.SetPermisons();
        }
    }
}
