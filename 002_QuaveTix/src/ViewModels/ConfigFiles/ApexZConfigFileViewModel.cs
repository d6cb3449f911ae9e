using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using ApexZDriver.Instrument.Components;
using ApexZDriver.v101.Concretes;
using Newtonsoft.Json;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.Locations;
using QuaveTix.ViewModels.Rooms;
using QuaveTix.ViewModels.Users;

namespace QuaveTix.ViewModels.ConfigFiles
{
    /// <summary>
    /// A configuration kept in a .json file, edited like an instrument's: saving writes the file
    /// back, discarding reads it again.
    /// </summary>
    public class ApexZConfigFileViewModel : ApexZViewModelBase
    {
        private readonly FileInfo file;

        public ApexZConfigFileViewModel(FileInfo file)
        {
            this.file = file;
        }

        /// <summary>
        /// The file name without its extension.
        /// </summary>
        public string Name => Path.GetFileNameWithoutExtension(this.file.Name);

        /// <summary>
        /// The configuration as last read from the file; null before Initialize.
        /// </summary>
        public InstrumentConfig InstrumentConfig { get; private set; }

        public override Task<bool> Close() => Task.FromResult(true);

        public void DeleteFile()
        {
            this.file.Delete();
        }

        protected override async Task<bool> DiscardData() => await this.LoadData();

        /// <summary>
        /// A file holds no calibration: the model, flow rate (l/min) and channel sizes come from its
        /// validation section.
        /// </summary>
        protected override Task<Calibration> GetCalibration()
        {
            var validation = this.InstrumentConfig?.Validation;
            return Task.FromResult(new Calibration
            {
                InstrumentParam = new CalibrationInstrumentParam { Model = validation?.Model },
                FlowParam = new CalibrationFlowParam { FlowRate = validation?.flowRate ?? 0, FlowRateUnits = "LPM" },
                ChannelParam = new ApexZDriver.v200.Concretes.CalibrationChannelParam { ChannelLabels = validation?.channelLabels ?? new List<string>() },
            });
        }

        protected override Dictionary<string, KeyValuePairMutable<bool, Func<string>>> GetValidators()
        {
            return new Dictionary<string, KeyValuePairMutable<bool, Func<string>>>();
        }

        /// <summary>
        /// A file that cannot be read or parsed throws; the list that loads it reports the file.
        /// </summary>
        protected override Task<bool> LoadData()
        {
            string text;
            using (var reader = new StreamReader(this.file.FullName))
            {
                text = reader.ReadToEnd();
            }

            var config = JsonConvert.DeserializeObject<InstrumentConfig>(text) ?? throw new InvalidDataException(this.file.FullName);
            this.InstrumentConfig = config;

            // Rooms link to the locations, and recipes find their rooms, so this order is needed.
            this.Locations = new LocationsViewModel(config.Locations ?? new List<Location>());
            this.Rooms = new RoomsViewModel(config.Rooms ?? new List<Room>(), this.Locations);
            this.Recipes = new ObservableCollection<RecipeViewModel>();
            foreach (var recipe in config.Recipes ?? new List<Recipe>())
            {
                this.Recipes.Add(new RecipeViewModel(this, recipe));
            }

            this.Users = new ObservableCollection<IUserViewModel>();
            foreach (var user in config.Users ?? new List<User>())
            {
                this.Users.Add(new UserViewModel(user, this.Users));
            }

            this.Settings = config.Settings;
            this.Validation = config.Validation;
            this.Type = config.Validation?.Model;
            return Task.FromResult(true);
        }

        /// <summary>
        /// The file takes every part, so every part is reported as saved.
        /// </summary>
        protected override Task<InstrumentConfigResults> SaveConfig()
        {
            var config = this.GetConfig();
            File.WriteAllText(this.file.FullName, JsonConvert.SerializeObject(config));
            this.InstrumentConfig = config;
            return Task.FromResult(new InstrumentConfigResults { Locations = true, Recipes = true, Rooms = true, Settings = true, Users = true });
        }

        protected override async Task<bool> SaveData()
        {
            if (!this.UnsavedChanges)
                return true;
            await this.SaveConfig();
            return true;
        }
    }
}
