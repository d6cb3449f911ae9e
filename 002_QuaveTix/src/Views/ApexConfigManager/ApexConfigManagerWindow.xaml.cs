/*
 * Hosts the configuration manager, swapping ContentSection between one home page control and a
 * configuration panel. Choosing a saved config file opens the panel on that file's view model.
 * Choosing an instrument first connects to it and initializes an ApexZViewModel, then opens the
 * panel. If connecting or initializing fails, a message is shown, that connection is dropped from
 * the home page and the window returns home. Both the Home button and each panel's OnClose event
 * lead back to the same home page instance, so its state survives navigation.
 */
using System;
using System.Windows;
using System.Windows.Input;
using ApexZDriver.v101;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument.JsonInterfaces;
using QuaveTix.ViewModels;
using QuaveTix.ViewModels.ConfigFiles;
using QuaveTix.Views.ApexConfigView;

namespace QuaveTix.Views.ApexConfigManager
{
    /// <summary>
    /// Interaction logic for ApexConfigManagerWindow.xaml
    /// </summary>
    public partial class ApexConfigManagerWindow
    {
        /// <summary>
        /// Kept for the window's lifetime so that going home reuses the same control and its event
        /// subscriptions are made only once.
        /// </summary>
        private readonly ConfigManagerHomePageControl homePage;

        public ApexConfigManagerWindow(string configFolderPath)
        {
            InitializeComponent();

            homePage = new ConfigManagerHomePageControl(configFolderPath);
            homePage.EditInstrument += HomePageOnEditInstrument;
            homePage.EditConfig += HomePageOnEditConfig;
            NavHome(false);
        }

        private void ApexConfigManagerWindow_OnMouseDown(object sender, MouseButtonEventArgs e)
        {
            Grid.Focus(); //focus a hidden component to focus out instrument controls
        }

        private void ButtonHomeClick(object sender, RoutedEventArgs e)
        {
            NavHome(true);
        }

        private void HomePageOnEditConfig(object sender, ApexZConfigFileViewModel configFile)
        {
            Title.Text = "Configuration: " + configFile.Name;
            OpenConfigView(configFile);
        }

        private async void HomePageOnEditInstrument(object sender, AutoDiscoverResponse selectedInstrument)
        {
            try
            {
                Title.Text = "Instrument: " + selectedInstrument.ModelName + " - " + selectedInstrument.ConnectionName;
                // ConfigureAwait(true) resumes on the UI thread, which the later view model and
                // ContentSection updates need; an instrument of another type makes the cast throw,
                // and the catch below handles that like a communication failure.
                var instrument = (ApexZInstrument)await ApexFactory.Connect(selectedInstrument, true, 20000).ConfigureAwait(true);

                ApexZViewModel viewModel = new ApexZViewModel(instrument) { LoggedInUser = selectedInstrument.LoggedInUser };
                await viewModel.Initialize();

                OpenConfigView(viewModel);
            }
            catch (Exception)
            {
                MessageBox.Show("Error communicating with instrument please try again");
                homePage.RemoveFailedConnection(selectedInstrument.ConnectionName);
                NavHome(false);
            }
        }

        private async void NavHome(bool waitToClose)
        {
            // Only the Home button asks an open panel to close and waits for it; callers of this
            // async void method do not wait, so the content swap happens only after Close
            // completes.
            if (waitToClose)
            {
                if (ContentSection.Content is ApexConfigPanel apexConfigPanel)
                {
                    await apexConfigPanel.Close();
                }
            }
            Title.Text = string.Empty;
            ContentSection.Content = homePage;

        }

        private void OpenConfigView(IApexZViewModel viewModel)
        {
            ApexConfigPanel panel = new ApexConfigPanel(viewModel);
            // The panel raises OnClose once it has closed (true after an error or Save and Exit),
            // so home navigation does not ask it to close again; that would raise OnClose anew.
            panel.OnClose += (sender, b) => NavHome(false);
            ContentSection.Content = panel;
        }
    }
}
