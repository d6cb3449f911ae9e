/*
 * Wraps one ApexZInstrument as a bindable view model. It pulls calibration, configuration,
 * settings and status from the device into properties that raise change notifications, and writes
 * them back on save. LoadData is the main load path: it fetches the config once and hands its
 * locations, rooms, recipes and users to the Load methods, each of which turns its own failure
 * into a false result. DiscardData reloads everything from the instrument. SaveData pushes the
 * configuration and the instrument settings only when UnsavedChanges is set.
 */
using ApexZDriver.Communication;
using ApexZDriver.v101;
using ApexZDriver.v101.Concretes;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.Locations;
using QuaveTix.ViewModels.Rooms;
using QuaveTix.ViewModels.Users;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using Location = ApexZDriver.v101.Concretes.Location;
using Room = ApexZDriver.v101.Concretes.Room;

namespace QuaveTix.ViewModels
{
  public class ApexZViewModel : ApexZViewModelBase
  {
    /// <summary>
    /// The collections start empty, and the Load methods replace them wholesale rather than filling
    /// them in place.
    /// </summary>
    public ApexZViewModel(ApexZInstrument instrument)
    {
      Instrument = instrument;
      Recipes = new ObservableCollection<RecipeViewModel>();
      Users = new ObservableCollection<IUserViewModel>();
      ApexZSettingsViewModel = new ApexZSettingsViewModel();
    }

    private ApexZSettingsViewModel _ApexZSettingsViewModel;
    public ApexZSettingsViewModel ApexZSettingsViewModel
    {
      get => _ApexZSettingsViewModel;
      set
      {
        // The static Equals handles null on either side, so the notification fires only on a real
        // change; every setter below follows the same pattern.
        if (Equals(_ApexZSettingsViewModel, value))
          return;
        _ApexZSettingsViewModel = value;
        OnPropertyChanged(nameof(ApexZSettingsViewModel));
      }
    }

    private CurrentSettings _CurrentSettings;
    public CurrentSettings CurrentSettings
    {
      get => _CurrentSettings;
      set
      {
        if (Equals(_CurrentSettings, value))
          return;
        _CurrentSettings = value;
        OnPropertyChanged(nameof(CurrentSettings));
      }
    }

    private ApexZInstrument _Instrument;
    public ApexZInstrument Instrument
    {
      get => _Instrument;
      set
      {
        if (Equals(_Instrument, value))
          return;
        _Instrument = value;
        OnPropertyChanged(nameof(Instrument));
      }
    }

    private Dictionary<string, string> _ExtraSettings;
    public Dictionary<string, string> ExtraSettings
    {
      get => _ExtraSettings;
      set
      {
        if (Equals(_ExtraSettings, value))
          return;
        _ExtraSettings = value;
        OnPropertyChanged(nameof(ExtraSettings));
      }
    }

    private Status _Status;

    public Status Status
    {
      get => _Status;
      set
      {
        if (Equals(_Status, value))
          return;
        _Status = value;
        OnPropertyChanged("Status");
      }
    }

    public override async Task<bool> Close()
    {
      // Returns true whenever the instrument's Close completes; an exception from it propagates to
      // the caller.
      await Instrument.Close();
      return true;
    }
    public async Task<CurrentSettings> GetCurrentSettings() => await Instrument.GetCurrentSettings().ConfigureAwait(true);


    /// <summary>
    /// Reads the full instrument settings, changes only the daylight flag and the time zone offset,
    /// and writes the whole object back. It then sets the instrument clock to this machine's local
    /// time. Any exception raises CommunicationError with true and yields false, and a failure
    /// before the clock step skips that step.
    /// </summary>
    public async Task<bool> SetUniToSystemTime(bool isDaylight, int totalOffset)
    {
      try
      {
        var newSettings = await Instrument.GetInstrumentSettings().ConfigureAwait(true);
        newSettings.dateTimeParam.daylightSavingTime = isDaylight;
        newSettings.dateTimeParam.timeZone = totalOffset;
        await Instrument.UpdateInstrumentSettings(newSettings).ConfigureAwait(true);
        var now = DateTime.Now;
        UpdateClock(now);
      }
      catch
      {
        CommunicationError?.Invoke(this, true);
        return false;
      }

      return true;
    }

    /// <summary>
    /// A public delegate field rather than an event; the one place that raises it passes true.
    /// </summary>
    public EventHandler<bool> CommunicationError;

    public bool LoadRecipes(IList<Recipe> recipes)
    {
      var loaded = false;
      try
      {
        // Builds into a local collection and assigns it only at the end, so a failure midway keeps
        // the previous Recipes and returns false.
        var newRecipies = new ObservableCollection<RecipeViewModel>();
        foreach (var recipe in recipes)
        {
          newRecipies.Add(new RecipeViewModel(this, recipe));
        }

        Recipes = newRecipies;
        loaded = true;
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message);
      }

      return loaded;
    }

    public bool LoadRooms(IList<Room> rooms)
    {
      var loaded = false;
      try
      {
        // Rooms are built against the current Locations, so LoadLocations must run first; LoadData
        // keeps that order.
        Rooms = new RoomsViewModel(rooms, Locations);
        loaded = true;
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message);
      }

      return loaded;
    }

    public async Task<bool> LoadSettings()
    {
      var loaded = false;
      try
      {
        Settings = await Instrument.GetInstrumentSettings();
        loaded = true;
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message);
      }

      return loaded;
    }

    public bool LoadUsers(IList<User> users)
    {
      var loaded = false;
      try
      {
        var newUsers = new ObservableCollection<IUserViewModel>();
        foreach (var user in users)
        {
          newUsers.Add(new UserViewModel(user));
        }

        Users = newUsers;

        // Flags every user whose Username matches LoggedInUser, so duplicate names are all marked;
        // with no logged-in user nothing is flagged.
        if (!string.IsNullOrEmpty(LoggedInUser))
        {
          var loggedInUser = Users.Where(u => u.Username == LoggedInUser);
          foreach (var u in loggedInUser)
            u.IsLoggedInUser = true;
        }

        loaded = true;
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message);
      }

      return loaded;
    }
    
    public void UpdateClock(DateTime newTime)
    {
      Instrument.UpdateClock(newTime);
    }

    private async Task<bool> GetExtraSettings()
    {
      // The keys come from the variable names: main, sib, power and mean. A new dictionary on each
      // call keeps the Add calls from colliding. A section is skipped when its source call returns
      // null. The result is always true, but exceptions from the driver calls are not caught here.
      ExtraSettings = new Dictionary<string, string>();
      var status = await Instrument.GetStatus();
      if (status != null)
      {
        var main = status.linuxStatus.firmware.main;
        var sib = status.linuxStatus.firmware.sib;
        var power = status.linuxStatus.firmware.power;

        ExtraSettings.Add(nameof(main), main);
        ExtraSettings.Add(nameof(sib), sib);
        ExtraSettings.Add(nameof(power), power);
      }

      var info = await Instrument.GetInstrumentInfo();
      if (info != null)
      {
        var mean = info.Firmware.Mean;
        ExtraSettings.Add(nameof(mean), mean);
      }
      
      return true;
    }



    #region Loads
    protected override async Task<bool> DiscardData()
    {
      return await LoadData();
    }

    protected override async Task<Calibration> GetCalibration() => await Instrument.GetCalibration();

    /// <summary>
    /// No validators are registered, so this view model adds no field checks of its own.
    /// </summary>
    protected override Dictionary<string, KeyValuePairMutable<bool, Func<string>>> GetValidators()
    {
      return new Dictionary<string, KeyValuePairMutable<bool, Func<string>>>()
      {
      };
    }

    protected async Task<bool> LoadCalibration()
    {
      var loaded = false;
      try
      {
        Calibration = await Instrument.GetCalibration();
        loaded = true;
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message);
      }

      return loaded;
    }
    protected async Task<bool> LoadCurrentSettings()
    {
      var loaded = false;
      try
      {
        CurrentSettings = await Instrument.GetCurrentSettings();
        loaded = true;
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message);
      }

      return loaded;
    }

    protected override async Task<bool> LoadData()
    {
      Instrument.OnNewStatus += status => Status = status;
      // The &= operator does not short-circuit, so every later step still runs after an earlier
      // one fails, and the result is true only if all steps succeed. GetConfig sits outside any
      // try block, so an exception there leaves this method.
      var loaded = await LoadCalibration();

      var config = await Instrument.GetConfig(exclusive: false);
      loaded &= LoadLocations(config.Locations);
      loaded &= LoadRooms(config.Rooms);
      loaded &= LoadRecipes(config.Recipes);
      loaded &= LoadUsers(config.Users);
      Validation = config.Validation;

      loaded &= await LoadSettings();
      loaded &= await LoadCurrentSettings();
      loaded &= await GetExtraSettings();

      return loaded;
    }

    protected bool LoadLocations(IList<Location> locations)
    {
      var loaded = false;
      try
      {
        Locations = new LocationsViewModel(locations);
        loaded = true;
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message);
      }

      return loaded;
    }
    #endregion

    #region Save 
    protected override async Task<InstrumentConfigResults> SaveConfig()
    {
      var newConfig = GetConfig();
      // Sends whatever GetConfig returns in a single update call and passes the instrument's
      // results back to the caller.
      return await Instrument.UpdateConfig(newConfig);
    }

    protected override async Task<bool> SaveData()
    {
      // Nothing is sent when there are no unsaved changes, and that case counts as success.
      if (!UnsavedChanges)
        return true;

      var saved = false;
      // The config is saved first, then the settings. An exception from either call stops the
      // sequence and yields false.
      try
      {
        await SaveConfig();
        await Instrument.UpdateInstrumentSettings(Settings);
        saved = true;
      }
      catch (Exception)
      {
      }
      return saved;
    }
    #endregion
  }
}
