/*
 * Import dialog content whose work starts from the Initialized event. It awaits the view model's
 * Init, then bundles the records, calibration and firmware into a BulkDataRecords and passes it to
 * the caller's save delegate. Progress and the result are reported through labels and the progress
 * bar. IsBusy disables the close button while this runs, and OnFinished fires after either
 * outcome.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ApexZDriver.v200.Concretes.DataDownload;
using QuaveTix.Annotations;
using QuaveTix.ViewModels;
using Telerik.Windows.Controls;
using QuaveTix;
using System;
using System.Threading.Tasks;

namespace QuaveTix.Views.LSDxFile
{
    /// <summary>
    /// Interaction logic for LSDxImporterControl.xaml
    /// </summary>
    public partial class LSDxImporterControl
    {
        #region Class Properties

        public bool IsBusy
        {
            get { return isBusy; }
            // CloseButton is set before the field is stored, so IsBusy can only be assigned after
            // InitializeComponent has created the button.
            set { CloseButton.IsEnabled = !value;
                isBusy = value;
            }
        }
        #endregion

        #region Class Fields

        [NotNull] private readonly Func<BulkDataRecords, System.Threading.Tasks.Task<bool> > onSaveData;

        [NotNull] private readonly DataFileImporterViewModel viewModel;
        #endregion

        #region Class Constructors

        public LSDxImporterControl([NotNull] DataFileImporterViewModel viewModel, [NotNull] Func < BulkDataRecords, Task<bool>> onSaveData, ImageSource imageSource)
        {
            this.viewModel = viewModel;
            this.onSaveData = onSaveData;
            DataContext = this.viewModel;
            // Subscribed before InitializeComponent, so the handler is attached before the control
            // can raise Initialized.
            Initialized += OnInitialized;
            InitializeComponent();

            InstrumentImage.Source = imageSource;
        }
        #endregion
        private bool isBusy = false;

        public event Action OnFinished;
        #region Class Methods

        private async void OnInitialized(object sender, EventArgs eventArgs)
        {
            IsBusy = true;
            // A false result from Init is reported as a corrupt file, and the save delegate is not
            // called.
            if (await viewModel.Init())
            {
                StatusLabel.Content = "Saving Records to Database...";
                ProgressBar.IsIndeterminate = true;
                var data = new BulkDataRecords { DataRecords = viewModel.DataRecords, Calibration = viewModel.Calibration, Firmware = viewModel.Firmware };
                var saved = await onSaveData?.Invoke(data);
                // The count is shown only after saving; null DataRecords leaves the label empty.
                RecordCountLabel.Content = data.DataRecords?.Count;
                ProgressBar.IsIndeterminate = false;
                // A failed save turns the status text red; success keeps the default colour.
                StatusLabel.Content = saved ? "Import Complete." : "Unable to save records to database.";
                if (!saved)
                {
                    StatusLabel.Foreground = Brushes.Red;
                }
            }
            else
            {
                StatusLabel.Content = "File is corrupt unable to import.";
                StatusLabel.Foreground = Brushes.Red;
            }
            IsBusy = false;
            OnFinished?.Invoke();
        }

        private void OnOk(object sender, RoutedEventArgs e)
        {
            // Closes whichever Window contains this control.
            this.ParentOfType<Window>().Close();
        }

        #endregion
    }
}
