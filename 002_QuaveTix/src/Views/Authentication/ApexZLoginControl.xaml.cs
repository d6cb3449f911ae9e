/*
 * Login view that awaits the view model's authentication when its button is clicked. On success it
 * sets Authenticated, marks the dialog result OK and closes the hosting window. A thrown exception
 * becomes an error flag and message on the view model.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using ApexZDriver.Communication.Concretes;
using QuaveTix.ViewModels.Instrument;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Primitives;
using QuaveTix;

namespace QuaveTix.Views.Authentication
{
    /// <summary>
    /// Interaction logic for ApexZLoginControl.xaml
    /// </summary>
    public partial class ApexZLoginControl
    {
        #region Class Constructors

        public ApexZLoginControl()
        {
            InitializeComponent();
        }
        #endregion
        #region Class Methods

        /// <summary>
        /// The clicked button stays disabled for the whole attempt, so clicks cannot start
        /// overlapping Auth calls. The finally block re-enables it whether Auth returns true,
        /// returns false or throws. A false result leaves the window open and sets nothing here.
        /// </summary>
        private async void ButtonBase_OnClick(object sender, RoutedEventArgs e)
        {
            var button = sender as RadButton;
            if(button == null)
                return;

            button.IsEnabled = false;

            try
            {
                if (await viewModel.Auth())
                {
                    Authenticated = true;
                    viewModel.DialogResult = System.Windows.Forms.DialogResult.OK;
                    (this.ParentOfType<Window>())?.Close();
                }
            }
            catch(Exception ex)
            {
                viewModel.IsError = true;
                viewModel.ErrorMessage = ex.Message;
            }
            finally
            {
                button.IsEnabled = true;
            }
        }

        /// <summary>
        /// Copies the password into the view model on every change; a sender that is not a
        /// RadPasswordBox sets it to null.
        /// </summary>
        private void RadPasswordBox_OnPasswordChanged(object sender, RoutedEventArgs e)
        {
            var passwordBox = sender as RadPasswordBox;
            viewModel.Password = passwordBox?.Password;
        }
        #endregion
        #region Class Properties

        /// <summary>
        /// Read from DataContext on each access, so it is null whenever DataContext is not an
        /// ApexZUserLoginViewModel.
        /// </summary>
        private ApexZUserLoginViewModel viewModel => DataContext as ApexZUserLoginViewModel;

        /// <summary>
        /// Becomes true only after Auth succeeds; it is never reset to false.
        /// </summary>
        public bool Authenticated { get; private set; }
        #endregion
    }
}
