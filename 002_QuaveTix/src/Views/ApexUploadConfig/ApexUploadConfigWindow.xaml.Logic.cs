/*
 * Uploads a chosen configuration file to an instrument as soon as the window loads and reports the
 * outcome in a message area. LoadConfg connects, then repeats LoadConfigFile while it returns
 * false, which happens only when reading the instrument's current configuration throws.
 * LoadConfigFile refuses a file whose model differs from the instrument's. Otherwise it uploads
 * the file, classifies the five-part result through UploadConfigResults, and re-uploads the
 * configuration it read first whenever the result is not Successful.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.v101;
using ApexZDriver.v101.Concretes;
using QuaveTix.ViewModels.ConfigFiles;
using ApexZDriver.Instrument.JsonInterfaces;

namespace QuaveTix.Views.ApexUploadConfig
{
    public partial class ApexUploadConfigWindow
    {
        #region Fields

        private ApexZInstrument apexZInstrument;

        private ApexZConfigFileViewModel configViewModel;

        /// <summary>
        /// The instrument's configuration as read just before the upload. It is what gets uploaded
        /// again after an unsuccessful upload.
        /// </summary>
        private InstrumentConfig originalConfig;

        #endregion Fields

        #region Constructors

        public ApexUploadConfigWindow(AutoDiscoverResponse instrument, ApexZConfigFileViewModel apexZConfigView)
        {
            InitializeComponent();
            // The window is its own binding source for FileName, Instrument and Message.
            DataContext = this;

            Instrument = instrument;
            configViewModel = apexZConfigView;
            FileName = apexZConfigView.Name;

            this.Loaded += OnLoaded;
        }

        #endregion Constructors

        #region Properties

        public string FileName
        {
            get;
            set;
        }

        public AutoDiscoverResponse Instrument
        {
            get;
            private set;
        }

        public string Message { get; set; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// PartiallyFailed and Failed show the same text. Each listed case also shows the close
        /// button, and an unlisted value changes nothing on screen.
        /// </summary>
        public void LoadDisplay(UploadConfigResult result, bool loadingOriginal = false)
        {
            switch (result)
            {
                case UploadConfigResult.Successful:
                    MessageTextBlock.Text = "Configuration file was uploaded successfully.";
                    MessageGrid.Background = System.Windows.Media.Brushes.White;

                    CancelCloseButton.Visibility = Visibility.Visible;

                    break;

                case UploadConfigResult.PartiallyFailed:
                    MessageTextBlock.Text = "Error during Upload.\nFailed to upload file.";
                    MessageGrid.Background = System.Windows.Media.Brushes.Red;

                    CancelCloseButton.Visibility = Visibility.Visible;

                    break;
                case UploadConfigResult.Failed:
                    MessageTextBlock.Text = "Error during Upload.\nFailed to upload file.";
                    MessageGrid.Background = System.Windows.Media.Brushes.Red;

                    CancelCloseButton.Visibility = Visibility.Visible;

                    break;
                case UploadConfigResult.TypeMismatch:
                    MessageTextBlock.Text = "Configuration does not match the instrument.";
                    MessageGrid.Background = System.Windows.Media.Brushes.Red;

                    CancelCloseButton.Visibility = Visibility.Visible;

                    break;
            }
        }

        private async Task<bool> LoadConfg()
        {
            try
            {
                // The result is cast to the v101 ApexZInstrument. A connection of another type
                // throws here and ends in the catch, which shows Failed.
                apexZInstrument = (ApexZInstrument)await ApexFactory.Connect(Instrument, true).ConfigureAwait(true);

                var retryCount = 0;
                const int retryLimit = 20;
                // LoadConfigFile runs before retryCount is compared, so there are at most 21
                // reads: the 21st runs with retryCount at 20, and the loop then stops.
                while (await LoadConfigFile(configViewModel.InstrumentConfig).ConfigureAwait(true) == false && retryCount < retryLimit)
                {
                    retryCount++;
                }

                // A count of 20 is taken as running out of retries, and the failure message is
                // shown in place of an upload result.
                if (retryCount >= retryLimit)
                {
                    MessageTextBlock.Text = "Failed to restore configuration.\nInstrument maybe corrupted.";
                    MessageGrid.Background = System.Windows.Media.Brushes.Red;
                    CancelCloseButton.Visibility = Visibility.Visible;
                    return false;
                }

                // Reached only after an attempt that returned true. The catch below closes the
                // connection on exceptions.
                await apexZInstrument.Close(true).ConfigureAwait(true);

                return true;
            }
            catch (Exception)
            {
                LoadDisplay(UploadConfigResult.Failed);

                // Null when Connect itself threw on a first load, leaving nothing to close.
                if (apexZInstrument != null)
                {
                    await apexZInstrument.Close(true).ConfigureAwait(true);
                }

                return false;
            }
        }

        private async Task<bool> LoadConfigFile(InstrumentConfig newConfig)
        {
            try
            {
                originalConfig = await apexZInstrument.GetConfig().ConfigureAwait(true);
            }
            catch
            {
                return false;
            }

            // A model mismatch uploads nothing and returns true, so the retry loop ends without
            // changing the instrument.
            if (newConfig.Validation.Model != originalConfig.Validation.Model)
            {
                LoadDisplay(UploadConfigResult.TypeMismatch);
                return true;
            }

            // The upload result is shown first. A failed restore then replaces that text, and the
            // close button stays visible from LoadDisplay.
            var result = await UploadCofigFile(newConfig).ConfigureAwait(true);
            LoadDisplay(result);
            if (result != UploadConfigResult.Successful)
            {
                var originalResult = await UploadCofigFile(originalConfig).ConfigureAwait(true);
                if (originalResult != UploadConfigResult.Successful)
                {
                    MessageTextBlock.Text = "Failed to restore configuration.\nInstrument maybe corrupted.";
                    MessageGrid.Background = System.Windows.Media.Brushes.Red;
                }
            }

            return true;
        }

        private void OnCloseCancel(object sender, RoutedEventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Because this is async void, the bool from LoadConfg is dropped and outcomes reach the
        /// user only through the message area.
        /// </summary>
        private async void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            await LoadConfg().ConfigureAwait(true);
        }

        /// <summary>
        /// Sends the whole configuration and reduces the per-section flags to a single
        /// UploadConfigResult.
        /// </summary>
        private async Task<UploadConfigResult> UploadCofigFile(InstrumentConfig config)
        {
            var result = await apexZInstrument.UpdateConfig(config).ConfigureAwait(true);
            return UploadConfigResults.Classify(result);
        }

        #endregion Methods
    }

    /// <summary>
    /// Kept outside the window so the upload rules need no window to run.
    /// </summary>
    public enum UploadConfigResult
    {
        Successful,
        PartiallyFailed,
        Failed,
        TypeMismatch
    }

    public static class UploadConfigResults
    {
        /// <summary>
        /// Anything but Successful makes the window upload the original configuration again.
        /// </summary>
        public static UploadConfigResult Classify(InstrumentConfigResults result)
        {
            // For example, Locations true and the other four false is neither all true nor all
            // false, so it becomes PartiallyFailed.
            if (result.Locations && result.Recipes && result.Rooms && result.Settings && result.Users)
            {
                return UploadConfigResult.Successful;
            }

            if (!result.Locations && !result.Recipes && !result.Rooms && !result.Settings && !result.Users)
            {
                return UploadConfigResult.Failed;
            }

            return UploadConfigResult.PartiallyFailed;
        }
    }
}
