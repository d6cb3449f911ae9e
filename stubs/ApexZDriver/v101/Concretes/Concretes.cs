// Stands in for the ApexZ driver library: the first-generation (1.x firmware) records.
using System;
using System.Collections.Generic;
using System.Linq;
using ApexZDriver.Instrument.Components;

namespace ApexZDriver.v101.Concretes
{
    public class Calibration : CalibrationBase
    {
    }

    public class Status : StatusBase
    {
    }

    public class Recipe
    {
        public int id { get; set; }
        public int recipeNumber { get; set; }
        public string name { get; set; }
        public SampleParam sampleParam { get; set; }
        public ParticleParam particleParam { get; set; }
        public RoomParam roomParam { get; set; }
        public IList<int> locations { get; set; }

        /// <summary>
        /// A recipe with the instrument's default sampling: 60 s continuous, six channels, no alarms.
        /// </summary>
        public static Recipe CreateNewEmptyRecipe(string name, int recipeNumber)
        {
            const int channels = 6;
            IList<T> Repeat<T>(T value) => Enumerable.Repeat(value, channels).ToList();
            return new Recipe
            {
                id = recipeNumber,
                recipeNumber = recipeNumber,
                name = name,
                sampleParam = new SampleParam { sampleTime = 60, sampleCycles = 0, sampleMode = "Automatic", sampleVolumeUnits = "ft3" },
                particleParam = new ParticleParam
                {
                    channelMax = channels, channelEnable = Repeat(true),
                    alarmHighEnable = Repeat(false), alarmHighThreshold = Repeat(0), alarmLowEnable = Repeat(false), alarmLowThreshold = Repeat(0),
                    warningHighEnable = Repeat(false), warningHighThreshold = Repeat(0), warningLowEnable = Repeat(false), warningLowThreshold = Repeat(0),
                },
                roomParam = new RoomParam(),
                locations = new List<int>(),
            };
        }
    }

    /// <summary>
    /// The cleanroom a certification recipe samples.
    /// </summary>
    public class RoomParam
    {
        public double area { get; set; }
        public string areaUnits { get; set; }
        public string classOrGrade { get; set; }
        public string airflow { get; set; }
        public string roomStatus { get; set; }
        public string roomType { get; set; }
    }

    public class Room
    {
        public int Id { get; set; }
        public int RoomNumber { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// "userGenerated" for rooms made in the configuration program.
        /// </summary>
        public string Type { get; set; }
        public IList<int> Locations { get; set; } = new List<int>();
        public IList<int> Recipes { get; set; } = new List<int>();
    }

    public class Location
    {
        public int id { get; set; }
        public int locationNumber { get; set; }
        public string name { get; set; }
        public string type { get; set; }
        public int roomNumber { get; set; }
    }

    public class CurrentSettings
    {
        public Recipe CurrentRecipe { get; set; }
        public Room CurrentRoom { get; set; }
        public Location CurrentLocation { get; set; }
        public string CurrentBatch { get; set; }
    }

    public class SimplifiedSample
    {
        public DateTime timestamp { get; set; }
        public Recipe recipe { get; set; }
        public Room room { get; set; }
        public Location location { get; set; }
        public string batch { get; set; }
        public IList<string> channelLabels { get; set; }
        public IList<long> channelData { get; set; }
        public IList<string> analogLabels { get; set; }
        public IList<double?> analogData { get; set; }
        public IList<bool> validAnalogs { get; set; }
        public RecordStatus recordStatus { get; set; }
    }

    public class Validation
    {
        public IList<string> channelLabels { get; set; }
        public int channelMax { get; set; }
        public double flowRate { get; set; }
        public string Model { get; set; }
    }

    public class InstrumentSettings
    {
        public string instrumentName { get; set; }
        public DateTimeParam dateTimeParam { get; set; }
        public TimerParam zeroCountParam { get; set; }
        public TimerParam timeoutParam { get; set; }
        public AuthenticationParam authenticationParam { get; set; }
    }

    public class DateTimeParam
    {
        /// <summary>
        /// Hours * 100 + minutes, signed: UTC-03:30 is -330.
        /// </summary>
        public int timeZone { get; set; }
        public bool daylightSavingTime { get; set; }
        public string dateFormat { get; set; }
        public string timeFormat { get; set; }
    }

    public class TimerParam
    {
        public int timer { get; set; }
        public int delayTimer { get; set; }
    }

    public class AuthenticationParam
    {
        public bool enableUsers { get; set; }
    }

    public class UserName
    {
        public string first { get; set; }
        public string last { get; set; }
    }

    public class Permission
    {
        public bool read { get; set; }
        public bool write { get; set; }
        public bool modify { get; set; }
        public bool remove { get; set; }
    }

    public class PermissionEx
    {
        public bool execute { get; set; }
    }

    public class Permissions
    {
        public PermissionEx authentication { get; set; }
        public Permission calibration { get; set; }
        public PermissionEx command { get; set; }
        public Permission dataRecord { get; set; }
        public Permission dataReport { get; set; }
        public Permission importExport { get; set; }
        public Permission instrument { get; set; }
        public Permission location { get; set; }
        public PermissionEx realTimeData { get; set; }
        public Permission recipe { get; set; }
        public Permission screen { get; set; }
        public Permission setting { get; set; }
        public PermissionEx status { get; set; }
        public Permission user { get; set; }
    }

    public class User
    {
        public User()
        {
        }

        public User(string userName, string password, string pin, int? level, Permissions permissions, UserName name,
            int userNumber, string email, string phone, IEnumerable<int> locations, string language, string accountType, string type)
        {
            this.userName = userName;
            this.password = password;
            this.pin = pin;
            this.level = level;
            this.permissions = permissions;
            this.name = name ?? new UserName();
            this.userNumber = userNumber;
            this.email = email;
            this.phone = phone;
            this.locations = locations?.ToList() ?? new List<int>();
            this.language = language;
            this.accountType = accountType;
            this.type = type;
            if (permissions == null)
                SetPermisons();
        }

        public int userNumber { get; set; }
        public string userName { get; set; }
        public string password { get; set; }
        public string pin { get; set; }
        /// <summary>
        /// 0 administrator, 1 power user, 2 operator, 3 restricted.
        /// </summary>
        public int? level { get; set; }
        public UserName name { get; set; }
        public string email { get; set; }
        public string phone { get; set; }
        public IList<int> locations { get; set; }
        public string language { get; set; }
        public string accountType { get; set; }
        public string type { get; set; }
        public bool enabled { get; set; } = true;
        public Permissions permissions { get; set; }

        /// <summary>
        /// Sets the permissions that go with the level: everything for administrators, no user or
        /// setting changes for power users, reading and running only below that.
        /// </summary>
        public void SetPermisons()
        {
            var lvl = level ?? 3;
            Permission Grant(bool write, bool modify, bool remove) => new Permission { read = true, write = write, modify = modify, remove = remove };
            var all = lvl == 0;
            var power = lvl <= 1;
            permissions = new Permissions
            {
                authentication = new PermissionEx { execute = true },
                calibration = Grant(all, all, all),
                command = new PermissionEx { execute = lvl <= 2 },
                dataRecord = Grant(power, power, all),
                dataReport = Grant(power, power, all),
                importExport = Grant(power, power, power),
                instrument = Grant(all, all, all),
                location = Grant(power, power, power),
                realTimeData = new PermissionEx { execute = true },
                recipe = Grant(power, power, power),
                screen = Grant(power, power, power),
                setting = Grant(all, all, all),
                status = new PermissionEx { execute = true },
                user = Grant(all, all, all),
            };
        }
    }

    public class InstrumentConfig
    {
        public IList<Location> Locations { get; set; }
        public IList<Recipe> Recipes { get; set; }
        public IList<Room> Rooms { get; set; }
        public IList<User> Users { get; set; }
        public InstrumentSettings Settings { get; set; }
        public Validation Validation { get; set; }
    }

    /// <summary>
    /// Whether the instrument took each part of an uploaded configuration.
    /// </summary>
    public class InstrumentConfigResults
    {
        public bool Locations { get; set; }
        public bool Recipes { get; set; }
        public bool Rooms { get; set; }
        public bool Settings { get; set; }
        public bool Users { get; set; }

        public bool AllSucceeded => Locations && Recipes && Rooms && Settings && Users;
    }

    /// <summary>
    /// Samples downloaded from a first-generation instrument, with what they were measured by.
    /// </summary>
    public class BulkDataRecords
    {
        public IList<SimplifiedSample> DataRecords { get; set; }
        public Calibration Calibration { get; set; }
        public string Firmware { get; set; }
        public bool IncludeDisableChannels { get; set; }
    }

    public class AuditTrail
    {
        public int id { get; set; }
        public DateTime timestamp { get; set; }
        public string user { get; set; }
        public string action { get; set; }
        public string description { get; set; }
    }
}
