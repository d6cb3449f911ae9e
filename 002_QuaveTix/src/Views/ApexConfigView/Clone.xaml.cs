/*
 * Exports the bound view model's configuration to a JSON file, and lets the user pick a JSON file
 * to check that it parses as an InstrumentConfig. Saving builds a name from the instrument name or
 * model and passes the path through RenameDiskFileToMSUnique. It then writes the serialized
 * GetConfig result and shows the bare file name.
 */
using System.IO;
using QuaveTix.Helpers;
using QuaveTix.ViewModels;
using Newtonsoft.Json;
using System.Windows;
using ApexZDriver.v101.Concretes;
using System;
using Microsoft.Win32;


namespace QuaveTix.Views.ApexConfigView
{
    /// <summary>
    ///     Interaction logic for Clone.xaml
    /// </summary>
    public partial class Clone
    {
        public Clone()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Null when DataContext is not an IApexZViewModel; SaveConfigClick requires a bound view
        /// model.
        /// </summary>
        private IApexZViewModel ViewModel => DataContext as IApexZViewModel;

        private void LoadConfigClick(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog
            {
                FileName = "ApexZ3",
                DefaultExt = ".json",
                Filter = "Json documents (.json)|*.json"
            };

            bool? result = dlg.ShowDialog();

            // A cancelled dialog returns false or null, and then nothing is read.
            if (result == true)
            {
                string text = new StreamReader(dlg.FileName).ReadToEnd();
                try
                {
                    JsonConvert.DeserializeObject<InstrumentConfig>(text);
                }
                catch (Exception)
                {
                    // Reached when the text cannot be deserialized as an InstrumentConfig.
                    MessageBox.Show("Error Parsing file.", "File Error", MessageBoxButton.OK, MessageBoxImage.Error);
                }
            }
        }

        private void SaveConfigClick(object sender, RoutedEventArgs e)
        {
            //Create a unique file name that wont delete other existing files.
            var ConfigFileDirectory = Directory.GetCurrentDirectory() + "\\tempjson";
            string NextFile = ViewModel.Settings.instrumentName;
            // The model name is used only when no instrument name is set.
            if (NextFile == null)
                NextFile = ViewModel.Calibration.InstrumentParam.Model + ".json";
            else
                NextFile = NextFile + ".json";

            string fileName = WindowsFileManagement.RenameDiskFileToMSUnique(ConfigFileDirectory + "\\" + NextFile);

            StreamWriter file = new StreamWriter(fileName);
            var jsonOutput = JsonConvert.SerializeObject(this.ViewModel.GetConfig());
            file.Write(jsonOutput);
            file.Flush();
            file.Close();

            // Strips the folder, separators and extension for display, e.g.
            // C:\app\tempjson\Unit7.json becomes \Unit7.json, then Unit7.json, then Unit7; every
            // backslash and every ".json" occurrence is removed, not just those at the ends.
            string _fileName = fileName.Replace(ConfigFileDirectory, "");
            _fileName = _fileName.Replace("\\", "");
            _fileName = _fileName.Replace(".json", "");

            MessageBox.Show("Configuration file saved as " + _fileName, "Export completed");

        }
    }
}
