namespace DortaTra.WpfForms.ApexZ
{
    using System;
    using System.ComponentModel;
    using System.IO;
    using System.Threading.Tasks;
    using System.Windows.Media;
    using ApexZDriver.v200.Concretes.DataDownload;
    using QuaveTix.ViewModels;
    using QuaveTix.Views.LSDxFile;
    using Telerik.Windows.Controls;

    /// <summary>
    /// The LSDx import dialog: hosts LSDxImporterControl, which parses the data file the reader
    /// holds as soon as it is built and hands the records to onSaveData. DialogResult is true when
    /// the window closes after a save that succeeded, and stays unset otherwise.
    /// </summary>
    public class LSDImportWindow : RadWindow
    {
        private bool saved;

        public LSDImportWindow(StreamReader reader, Func<BulkDataRecords, Task<bool>> onSaveData, ImageSource image)
        {
            this.Header = "Import LSDx File";
            this.Width = 420;
            this.Content = new LSDxImporterControl(new DataFileImporterViewModel(reader), async records =>
            {
                this.saved = await onSaveData(records);
                return this.saved;
            }, image);
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            base.OnClosing(e);
            if (!e.Cancel && this.saved)
            {
                this.DialogResult = true;
            }
        }
    }
}
