/*
 * Shows the downloaded records in a grid and saves them through the view model when the button is
 * pressed, after which the same button closes the window. Work starts when a view model arrives as
 * DataContext: the panel subscribes to its property changes, reads the instrument's calibrated
 * channels into channelInfo, and then loads the records. When the view model reports a change to
 * IncludeDisableChannels, grid columns whose headers contain a channel label are rebound through
 * ApexChannelDisplay with that channel's index and the current flag.
 */
using System.ComponentModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using ApexZDriver.v101.Concretes;
using QuaveTix.ValueConverters;
using QuaveTix.ViewModels.DataDownload;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexDataDownload
{
    public partial class PreviewDownloadedDataPanel
    {
        #region Constructors

        public PreviewDownloadedDataPanel(string commandName)
        {
            InitializeComponent();

            Downloaded = false;
            DownloadButton.Content = commandName;
            DataContextChanged += OnDataContextChanged;
        }

        #endregion Constructors

        #region Properties

        public bool Downloaded
        {
            get;
            private set;
        }

        public ApexBufferedDataViewModel ViewModel { get; set; }

        /// <summary>
        /// The calibrated channels of the instrument, read when the view model arrives.
        /// </summary>
        private ApexZDriver.v200.Concretes.CalibrationChannelParam channelInfo;

        #endregion Properties

        #region Methods

        private async void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            // A DataContext that is not an ApexBufferedDataViewModel leaves the panel idle.
            // Channel info is read before the records load.
            ViewModel = dependencyPropertyChangedEventArgs.NewValue as ApexBufferedDataViewModel;
            if (ViewModel == null) return;
            ViewModel.PropertyChanged += ViewModelOnPropertyChanged;
            channelInfo = await ViewModel.GetChannelInfo().ConfigureAwait(true);
            await ViewModel.LoadData().ConfigureAwait(true);
        }

        private async void SaveToDatabase(object sender, RoutedEventArgs e)
        {
            if (Downloaded)
            {
                this.ParentOfType<Window>().Close();
                return;
            }

            // The flag and label change before the save, so a second click closes the window even
            // when the save failed or there was nothing to save.
            Downloaded = true;
            DownloadButton.Content = "Close";

            // A null view model, null records or an empty list skip the save but still leave the
            // button as Close.
            if (ViewModel?.DataRecords?.Count > 0)
            {
                BusyIndicator.IsBusy = true;
                BusyIndicator.IsIndeterminate = true;
                BusyIndicator.BusyContent = "Saving Records to Database...";

                try
                {
                    await ViewModel.SaveToDatabase().ConfigureAwait(true);
                }
                catch (System.Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
                finally
                {
                    // Hides the busy indicator whether the save finished or ended in the error
                    // message.
                    BusyIndicator.IsBusy = false;
                }
            }
        }

        private void ViewModelOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            // Uses Contains rather than equality, so any property name that includes this text
            // triggers the rebinding.
            if (propertyChangedEventArgs.PropertyName.Contains("IncludeDisableChannels"))
            {
                foreach (GridViewDataColumn tempColumn in DataList.Columns)
                {
                    for (var i = 0; i < channelInfo.ChannelMax; i++)
                    {
                        // Columns match by substring of the header text. The converter parameter
                        // joins the channel index and the flag, so channel 2 with the flag on
                        // gives "2|True".
                        if (tempColumn.Header.ToString().Contains(channelInfo.ChannelLabels[i]))
                        {
                            ((GridViewBoundColumnBase)tempColumn).DataMemberBinding = new Binding(string.Empty)
                            {
                                Converter = new ApexChannelDisplay(),
                                ConverterParameter = $"{i}|{ViewModel.IncludeDisableChannels}"
                            };
                        }
                    }
                }

                DataList.Rebind();
            }
        }

        #endregion Methods
    }
}
