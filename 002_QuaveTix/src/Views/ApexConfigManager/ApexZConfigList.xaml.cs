/*
 * Lists instrument configuration JSON files from a folder in a grid and raises events when the
 * user picks or edits one. Setting DirectoryPath binds a fresh collection to the grid and loads
 * every matching file under that folder, and ReloadConfigs later clears and refills the same
 * collection. New configs, whether generated from a type or read from a connected instrument, are
 * serialized to a uniquely named file in the folder and then loaded into the list. Deleting asks
 * for confirmation, then removes the entry and its file.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ApexZDriver.v101;
using ApexZDriver.v101.Concretes;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument;
using ApexZDriver.Instrument.JsonInterfaces;
using QuaveTix.Helpers;
using QuaveTix.ViewModels;
using QuaveTix.ViewModels.ConfigFiles;
using Newtonsoft.Json;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace QuaveTix.Views.ApexConfigManager
{
    /// <summary>
    ///     Interaction logic for ApexZConfigList.xaml
    /// </summary>
    public partial class ApexZConfigList
    {
        public ApexZConfigList()
        {

            InitializeComponent();
            Loaded += OnLoaded;
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            ReloadConfigs();
        }

        public event Action<ApexZConfigFileViewModel> ConfigFileSelected;
        public event EventHandler<SelectionChangeEventArgs> SelectedConfigChanged;

        public ObservableCollection<ApexZConfigFileViewModel> ConfigList { get; set; }

        private string directoryPath;
        public string DirectoryPath
        {
            get => directoryPath;
            set
            {
                directoryPath = value;
                // A new collection is created and rebound to the grid on every set, so entries
                // from a previous folder are dropped rather than merged.
                ConfigList = new ObservableCollection<ApexZConfigFileViewModel>();
                ConfigGridView.ItemsSource = ConfigList;
                LoadConfigFiles(directoryPath);
                directoryPath = value;
            }
        }

        /// <summary>
        /// Null when nothing is selected; the cast throws if the grid holds another item type.
        /// </summary>
        public ApexZConfigFileViewModel SelectedConfigProp => (ApexZConfigFileViewModel)ConfigGridView.SelectedItem;

        public void CreateNewConfig(ApexConfigType configType)
        {
            InstrumentConfig newConfig = InstrumentConfigHelper.GenerateNewConfig(configType);
            SaveConfigToFile(newConfig);
        }

        public void ReloadConfigs()
        {
            // ConfigList stays null until DirectoryPath is set, so a reload before then, such as
            // from Loaded, does nothing. Clearing first keeps a later reload from duplicating
            // files the setter already loaded.
            if (ConfigList != null)
            {
                ConfigList.Clear();
                LoadConfigFiles(directoryPath);
            }
        }

        public async Task<bool> SaveInstrumentConfigToFile(AutoDiscoverResponse apex)
        {
            ApexZInstrument instrument = null;
            try
            {
                // Resuming on the captured context keeps the later file write and list update on
                // the UI thread.
                var i = await ApexFactory.Connect(apex, false, 20000).ConfigureAwait(true);
                instrument = (ApexZInstrument)i;
                
                ApexZViewModel viewModel = new ApexZViewModel(instrument);
                int retryCount = 0;
                const int retryLimit = 20;
                // Initialize is retried while it returns false, up to 21 further attempts; after
                // that retryCount is 21 and the config is not saved, and the method returns
                // false.
                while (!await viewModel.Initialize().ConfigureAwait(true) && retryCount <= retryLimit)
                {
                    retryCount++;
                }

                if (retryCount <= retryLimit)
                {
                    InstrumentConfig config = viewModel.GetConfig();

                    SaveConfigToFile(config, apex.Name);
                }

                // The instrument is closed whether or not the config was saved.
                await instrument.Close(false, true, false);
                return retryCount <= retryLimit;
            }
            catch (Exception)
            {
                // instrument is still null when Connect or the cast failed, so there is nothing to
                // close.
                if (instrument != null) await instrument.Close(false, true, false);
                return false;
            }
        }

        private void DeviceViewSelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            SelectedConfigChanged?.Invoke(sender, e);
        }

        private void LoadConfigFile(string filename)
        {
            var fileInfo = new FileInfo(filename);
            LoadConfigFile(fileInfo);
        }

        private void LoadConfigFile(FileInfo fileInfo)
        {
            try
            {
                var config = new ApexZConfigFileViewModel(fileInfo);
                // Wait blocks until the view model finishes initializing; a failure there or in
                // the constructor is caught and reported for this file alone, so one bad file does
                // not stop the rest from loading.
                config.Initialize().Wait();
                ConfigList.Add(config);
            }
            catch (Exception)
            {
                MessageBox.Show("Error Parsing file " + fileInfo.FullName,"File Error",MessageBoxButton.OK,MessageBoxImage.Error);
            }

        }
        private void LoadConfigFiles(string dirPath)
        {
            try
            {
                var directory = new DirectoryInfo(dirPath);
                // A missing folder is created, which gives an empty list instead of an error.
                if (!directory.Exists) directory.Create();

                // Subfolders are searched too, and the pattern also matches extensions that merely
                // begin with .json.
                var files = directory.GetFiles("*.json*", SearchOption.AllDirectories);

                foreach (var fileInfo in files)
                {
                    LoadConfigFile(fileInfo);
                }
            }
            catch (Exception)
            {
            }
        }

        private void OnEditConfig(object sender, RoutedEventArgs e)
        {
            if (!(sender is RadButton button))
            {
                return;
            }

            if (!(button.DataContext is ApexZConfigFileViewModel configFile))
            {
                return;
            }

            ConfigFileSelected?.Invoke(configFile);
        }

        private void OnRemoveConfig(object sender, RoutedEventArgs e)
        {
            if (!(sender is RadButton button))
            {
                return;
            }

            if (!(button.DataContext is ApexZConfigFileViewModel configFile))
            {
                return;
            }

            if (MessageBox
                .Show($"Are you sure you want to delete file \"{configFile.Name}\".", "Delete Confirmation",
                    MessageBoxButton.YesNo, MessageBoxImage.Information).Equals(MessageBoxResult.Yes))
            {
                ConfigList.Remove(configFile);
                configFile.DeleteFile();
            }
        }

        private void OnSelectedConfig(object sender, MouseButtonEventArgs mouseButtonEventArgs)
        {
            // A click while a row is in edit mode does not open the config.
            if (ConfigGridView.RowInEditMode != null) return;
            var selectedConfig = ((RadGridView)sender)?.SelectedItem as ApexZConfigFileViewModel;
            if (selectedConfig != null)
            {
                ConfigFileSelected?.Invoke(selectedConfig);
            }
        }

        private string SaveConfigToFile(InstrumentConfig config, string filename = null)
        {
            // With no filename, the model from the config's validation section names the file, so
            // model M gives M.json, while a given name N gives N.json; either way the file goes
            // into directoryPath.
            filename = filename == null ? config.Validation.Model + ".json" : filename + ".json";
            filename = WindowsFileManagement.RenameDiskFileToMSUnique(directoryPath + "\\" + filename);

            StreamWriter textWriter = new StreamWriter(filename);
            string jsonString = JsonConvert.SerializeObject(config);
            textWriter.Write(jsonString);
            textWriter.Flush();
            textWriter.Close();
            // Loading the file just written adds it to the list through the same parsing path as
            // files found on disk.
            LoadConfigFile(filename);
            return filename;
        }
    }
}
