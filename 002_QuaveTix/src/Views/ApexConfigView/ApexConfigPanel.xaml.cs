/*
 * Hosts the configuration editor for an instrument view model, passing save, discard and recipe
 * actions to it and reporting the outcome through OnClose. The view model is the DataContext and
 * also receives Close when the panel unloads. ButtonsEnabled is cleared while a save or discard is
 * awaited. A failed or throwing call shows the communication error and raises OnClose with true,
 * as does a CommunicationError from a concrete ApexZViewModel. Close raises OnClose with false,
 * and only when nothing is unsaved.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using QuaveTix.ViewModels;

namespace QuaveTix.Views.ApexConfigView
{
    /// <summary>
    ///     Interaction logic for ApexConfigPanel.xaml
    /// </summary>
    public partial class ApexConfigPanel : UserControl
    {
        private readonly IApexZViewModel viewModel;

        public ApexConfigPanel(IApexZViewModel viewModel)
        {
            this.viewModel = viewModel;
            InitializeComponent();
            // The property's registered default is false, so the buttons would start disabled
            // without this assignment.
            ButtonsEnabled = true;
            Unloaded += OnUnloaded;
            DataContext = this.viewModel;
            // Only the concrete ApexZViewModel exposes CommunicationError, so other
            // IApexZViewModel implementations get no communication-error hook.
            if (this.viewModel is ApexZViewModel vm) {
                vm.CommunicationError += CommunicationError;
            }
        }

        private void CommunicationError(object sender, bool b)
        {
            ShowErrorAndClose();
        }

        public bool ButtonsEnabled
        {
            get => (bool)GetValue(ButtonsEnabledProperty);
            set => SetValue(ButtonsEnabledProperty, value);
        }

        public event EventHandler<bool> OnClose;

        public static readonly DependencyProperty ButtonsEnabledProperty =
            DependencyProperty.Register("ButtonsEnabled",
                typeof(bool), typeof(ApexConfigPanel), new PropertyMetadata(false));

        /// <summary>
        /// With unsaved changes the user chooses: Yes returns the save result and No returns the
        /// discard result, and OnClose is not raised on that path.
        /// </summary>
        public async Task<bool> Close()
        {
            if (viewModel.UnsavedChanges) {
                if (MessageBox.Show("Any changes will be lost, would you like to save them now?", "Save Confirmation",
                    MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes) {
                    return await viewModel.SaveChanges();
                }
                return await viewModel.DiscardChanges();
            }

            OnClose?.Invoke(this, false);
            return true;
        }

        private void OnUnloaded(object sender, RoutedEventArgs routedEventArgs)
        {
            viewModel.Close();
        }


        private async void DiscardChanges(object sender, RoutedEventArgs e)
        {
            try
            {
                ButtonsEnabled = false;
                if (!await viewModel.DiscardChanges())
                    ShowErrorAndClose();

                // Reached also after a failed discard, so the buttons come back after the error
                // box; only a thrown exception leaves them disabled.
                ButtonsEnabled = true;
            }
            catch (Exception)
            {
                ShowErrorAndClose();
            }
        }

        private async void SaveChanges(object sender, RoutedEventArgs e)
        {
            try
            {
                ButtonsEnabled = false;
                if (!await viewModel.SaveChanges())
                    ShowErrorAndClose();

                ButtonsEnabled = true;
            }
            catch (Exception)
            {
                ShowErrorAndClose();
            }
        }

        /// <summary>
        /// Asks for the new recipe's name; a cancelled window adds nothing.
        /// </summary>
        private void OnNewRecipe(object sender, RoutedEventArgs e)
        {
            var window = new Recipes.NewRecipeWindow { Owner = Window.GetWindow(this) };
            // ShowDialog returns bool?, so a null result is treated the same as a cancel.
            if (window.ShowDialog() == true)
            {
                RecipesGridView.SelectedItem = viewModel.CreateRecipe(window.RecipeName);
            }
        }

        private void OnDeleteRecipe(object sender, RoutedEventArgs e)
        {
            // Nothing is deleted unless the grid's selected item is a RecipeViewModel.
            if (RecipesGridView.SelectedItem is ViewModels.Rooms.RecipeViewModel recipe)
            {
                viewModel.DeleteRecipe(recipe);
            }
        }

        private void ShowErrorAndClose()
        {
            MessageBox.Show("Error communicating with instrument please try again");
            OnClose?.Invoke(this, true);
        }

        private async void SaveExitChanges(object sender, RoutedEventArgs e)
        {
            try
            {
                ButtonsEnabled = false;
                if (!await viewModel.SaveChanges())
                    ShowErrorAndClose();
                // The exact runtime type name is compared, so a subclass of ApexZViewModel does
                // not get the power-cycle prompt.
                if(viewModel.GetType().Name == "ApexZViewModel")
                    MessageBox.Show("Please power cycle unit to save changes");
            }
            catch (Exception)
            {
                ShowErrorAndClose();
            }

            // Raised with true after the try, whatever the save returned.
            OnClose?.Invoke(this, true);
        }
    }
}
