using System;
using System.IO;
using System.Threading.Tasks;
using System.Windows.Media;
using ApexZDriver.v200.Concretes.DataDownload;
using QuaveTix.ViewModels;

namespace QuaveTix.Views.LSDxFile
{
    /// <summary>
    /// Hosts the importer for one data file read from reader (the JSON entry of an .lsdx archive);
    /// the import starts as soon as the window is built. A null reader reports the file as corrupt.
    /// </summary>
    public partial class LSDImportWindow
    {
        public LSDImportWindow(StreamReader reader, Func<BulkDataRecords, Task<bool>> onSaveData, ImageSource image)
        {
            InitializeComponent();
            Content = new LSDxImporterControl(new DataFileImporterViewModel(reader), onSaveData, image);
        }
    }
}
