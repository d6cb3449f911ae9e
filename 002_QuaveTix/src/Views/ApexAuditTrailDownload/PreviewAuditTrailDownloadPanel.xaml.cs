/*
 * Shows an instrument's audit trail in a panel and saves it as a PDF report. Loading connects to
 * the instrument, loads the audit logs into a view model bound as DataContext, and only then
 * enables the download button. Unloading closes that view model. The button works in two steps:
 * the first click offers a save dialog and renders the logs through a Telerik report, and the
 * second closes the window.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument.JsonInterfaces;
using ApexZDriver.v101;
using QuaveTix.Helpers;
using QuaveTix.ViewModels;
using QuaveTix.ViewModels.DataDownload;
using Telerik.Reporting;
using Telerik.Reporting.Processing;
using Telerik.Windows.Controls;
using Task = System.Threading.Tasks.Task;

namespace QuaveTix.Views.ApexAuditTrailDownload
{
    public partial class PreviewAuditTrailDownloadPanel : UserControl
    {
        private readonly AutoDiscoverResponse apex;
        private ApexAuditTrailDataViewModel viewModel;
        /// <summary>
        /// Set on the first click of the download button, after which the button closes the window
        /// instead of saving.
        /// </summary>
        private bool downloaded;

        public PreviewAuditTrailDownloadPanel(AutoDiscoverResponse selectedInstrument)
        {
            this.apex = selectedInstrument;
            this.InitializeComponent();
            this.Loaded += this.OnLoaded;
            this.Unloaded += this.OnUnloaded;
        }

        private void OnUnloaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // viewModel is null when loading failed before it was created, hence the
            // null-conditional call.
            this.viewModel?.Close();

        }

        private async System.Threading.Tasks.Task<bool> CreatePDF(Stream fs)
        {
            // Rendering runs on a thread pool thread; ConfigureAwait(true) returns the caller to
            // its original context afterwards.
            return await Task.Run( () =>
            {
            try
            {
                // Logs go into the report newest first, and a missing serial number or name
                // becomes an empty string so both parameters are always set.
                var report = new AuditTrailReport()
                {
                    DataSource = this.viewModel.AuditLogs.OrderByDescending(x => x.Timestamp).ToList()
                };
                report.ReportParameters["InstrumentSN"].Value = this.viewModel.Apex.SerialNumber ?? string.Empty;
                report.ReportParameters["InstrumentName"].Value = this.viewModel.Apex.Name ?? string.Empty;
                var instanceReportSource = new InstanceReportSource
        {
            ReportDocument = report
        };
                var reportProcessor = new ReportProcessor();
                // The whole document is rendered into memory, written to the caller's stream, then
                // flushed and closed; any exception while building, rendering or writing gives
                // false.
                var result = reportProcessor.RenderReport("PDF", instanceReportSource, null);
                fs.Write(result.DocumentBytes, 0, result.DocumentBytes.Length);
                fs.Flush();
                fs.Close();
                return true;
            }
            catch
            {
                return false;
            }
            }).ConfigureAwait(true);
        }

        private async void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            try
            {
                // Connecting, creating the view model and LoadData must all succeed before the
                // button is enabled. Otherwise the catch reports an error and closes the panel,
                // since this async void handler has no caller to catch exceptions.
                var instrument = (ApexZInstrument)await ApexFactory.Connect(this.apex, true, 20000).ConfigureAwait(true);
                this.viewModel = new ApexAuditTrailDataViewModel(instrument, this.apex);
                this.DataContext = this.viewModel;
                // ConfigureAwait(true) keeps the continuation on the UI thread, which the
                // DownloadButton access below needs.
                await this.viewModel.LoadData().ConfigureAwait(true);
                this.DownloadButton.IsEnabled = true;

            }
            catch (Exception)
            {
                UserControlHelpers.ErrorAndClose(this);
            }
        }
        private async void Save(object sender, RoutedEventArgs e)
        {
            try
            {
                if (this.downloaded)
                {
                    this.ParentOfType<Window>().Close();
                    return;
                }
                // The button becomes Close before the dialog opens, so cancelling the dialog or
                // having no logs leaves only the close action.
                this.downloaded = true;
                 this.DownloadButton.Content = "Close";
                // With no audit logs loaded, nothing is written and no dialog appears.
                if (this.viewModel?.AuditLogs?.Count > 0)
                {
                    this.BusyIndicator.IsBusy = true;
                    this.BusyIndicator.IsIndeterminate = true;
                    this.BusyIndicator.BusyContent = "Saving To PDF...";
                    var extension = "pdf";
                    var fileDialog = new System.Windows.Forms.SaveFileDialog()
                    {
                        DefaultExt = extension,                       
                        Filter = "Pdf " + $@"files (*.{extension})|*.{extension}|All files (*.*)|*.*",
                        FilterIndex = 1
                    };
                    if (fileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        bool saved;
                        // The stream from the dialog is disposed once rendering finishes, whether
                        // or not it succeeded.
                        using (var stream = fileDialog.OpenFile())
                        {
                            saved = await this.CreatePDF(stream).ConfigureAwait(true);
                        }
                        if (!saved)
                        {
                            // A failed render deletes the file the dialog had created and then
                            // reports the error.
                            File.Delete(fileDialog.FileName);
                            MessageBox.Show("Unable to Save File.", "Error", MessageBoxButton.OK);
                        }

                    }

                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to Save File.\n\r" + ex.Message, "Error", MessageBoxButton.OK);
            }
            // The busy indicator is cleared after success and after a caught exception alike; only
            // the closing branch returns before reaching here.
            this.BusyIndicator.IsBusy = false;
        }
    }
}
