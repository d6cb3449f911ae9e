/*
 * Tests the configuration logic that sits under the windows, using only in-memory objects and
 * files in a private temporary folder. The tests cover new configurations, editing a configuration
 * file (recipes, rooms, save and discard), classifying upload results, encoding time zones,
 * firmware labels and unique file names. File-based tests write a freshly generated ApexZ3
 * configuration as JSON, open it through ApexZConfigFileViewModel and block on its tasks with
 * Result.
 */
using System;
using System.IO;
using System.Linq;
using ApexZDriver.Instrument;
using ApexZDriver.v101.Concretes;
using Newtonsoft.Json;
using QuaveTix.Helpers;
using QuaveTix.ViewModels;
using QuaveTix.ViewModels.ConfigFiles;
using QuaveTix.Views.ApexUploadConfig;
using Xunit;

namespace QuaveTix.Tests
{
    /// <summary>
    /// The configuration rules below the windows: new configurations, the editing view model over a
    /// configuration file, the upload result, the time zone, firmware labels and unique file names.
    /// </summary>
    public class ConfigViewModelTests : IDisposable
    {
        /// <summary>
        /// Each test class instance gets its own GUID-named folder under the temp path, so tests
        /// never share or collide on files.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "quavetix-" + Guid.NewGuid().ToString("N"));

        public ConfigViewModelTests()
        {
            Directory.CreateDirectory(folder);
        }

        /// <summary>
        /// xUnit creates a new instance for each test and calls Dispose after it, so the folder
        /// lives for exactly one test.
        /// </summary>
        public void Dispose()
        {
            // The delete is recursive so it also removes every JSON and text file the test wrote.
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// Every file-based test starts from this: a blank ApexZ3 configuration on disk, opened and
        /// initialized, with no rooms and no recipes.
        /// </summary>
        private ApexZConfigFileViewModel OpenNewZ3File()
        {
            var path = Path.Combine(folder, "ApexZ3.json");
            File.WriteAllText(path, JsonConvert.SerializeObject(InstrumentConfigHelper.GenerateNewConfig(ApexConfigType.ApexZ3)));
            var viewModel = new ApexZConfigFileViewModel(new FileInfo(path));
            // Initialize must succeed before any editing call; Result blocks until the file has
            // been read.
            Assert.True(viewModel.Initialize().Result);
            return viewModel;
        }

        [Fact]
        public void InstrumentConfigHelper_NewConfigs()
        {
            var z3 = InstrumentConfigHelper.GenerateNewConfig(ApexConfigType.ApexZ3);
            var z50 = InstrumentConfigHelper.GenerateNewConfig(ApexConfigType.ApexZ50);
            // A new Z3 has 999 locations named with three-digit numbers starting at 1, so index 6
            // is "Location 007".
            Assert.Equal(999, z3.Locations.Count);
            Assert.Equal("Location 007", z3.Locations[6].name);
            Assert.Empty(z3.Recipes);
            Assert.Equal((ApexConfigType.ApexZ3, 28.316, "0.3"), (z3.GetConfigType(), z3.Validation.flowRate, z3.Validation.channelLabels[0]));
            Assert.Equal((ApexConfigType.ApexZ50, 100.0, "0.5"), (z50.GetConfigType(), z50.Validation.flowRate, z50.Validation.channelLabels[0]));
            // An unknown configuration type gives null rather than a configuration.
            Assert.Null(InstrumentConfigHelper.GenerateNewConfig(ApexConfigType.Unknown));
            Assert.Equal("ApexZ50", ApexConfigType.ApexZ50.GetPrettyString());
        }

        [Fact]
        public void ConfigFile_RecipeNumberingFollowsDeletesAndRooms()
        {
            var vm = OpenNewZ3File();
            Assert.Equal("ApexZ3", vm.Name);
            var room = vm.CreateRoom("Fill");
            // The first room is numbered 1 and gets one location, location 1.
            Assert.Equal((1, 1), (room.RoomNumber, room.Locations.Single()));
            var roomVm = vm.Rooms.Items.Single(r => r.Room == room);

            var r1 = vm.CreateRecipe("One");
            var r2 = vm.CreateRecipe("Two");
            var r3 = vm.CreateRecipe("Three");
            Assert.Equal(new[] { 1, 2, 3 }, vm.Recipes.Select(r => r.Recipe.recipeNumber));
            // A new recipe starts in the shared NoRoom entry, not in the room just created.
            Assert.Same(vm.Rooms.NoRoom, r1.SelectedRoom);
            r2.SelectedRoom = roomVm;
            r3.SelectedRoom = roomVm;
            // Only r2 and r3 join the room's list; r1 stays out of it.
            Assert.Equal(new[] { 0, 2, 3 }, room.Recipes);

            // Deleting 2 takes it out of its room and moves 3 down to 2, in the room's list too.
            vm.DeleteRecipe(r2);
            Assert.Equal(new[] { 1, 2 }, vm.Recipes.Select(r => r.Recipe.recipeNumber));
            Assert.Equal(new[] { 0, 2 }, room.Recipes);
            // The next number is one above the highest.
            r3.Recipe.recipeNumber = 5;
            // The number comes from the current recipe numbers rather than a running counter: once
            // r3 is set to 5, the next number is 6, not 3.
            Assert.Equal(6, vm.CreateRecipe("Four").Recipe.recipeNumber);
        }

        [Fact]
        public void ConfigFile_RemoveRoomRenumbersAndFreesItsParts()
        {
            var vm = OpenNewZ3File();
            // Rooms are created in order, so room i is numbered i and gets location i as its only
            // location.
            var rooms = Enumerable.Range(1, 3).Select(i => vm.CreateRoom("Room " + i)).ToList();
            var recipe = vm.CreateRecipe("In room 2");
            recipe.SelectedRoom = vm.Rooms.Items.Single(r => r.Room == rooms[1]);
            // The view model for room 3's location is captured before the removal so its room
            // number can be checked afterwards.
            var locationOfRoom3 = vm.Locations.Items.Single(l => l.locationNumber == rooms[2].Locations.Single());

            // This removes room 2, the room the recipe was just assigned to.
            vm.RemoveRoom(recipe.SelectedRoom);

            Assert.Equal(new[] { "Room 1", "Room 3" }, vm.Rooms.GetRooms().Select(r => r.Name));
            Assert.Equal(new[] { 1, 2 }, vm.Rooms.GetRooms().Select(r => r.RoomNumber));
            // Room 3 moves down to number 2, and its location's roomNumber follows it.
            Assert.Equal(2, locationOfRoom3.Location.roomNumber);
            Assert.Same(vm.Rooms.NoRoom, recipe.SelectedRoom);
            // Location 2 belonged to the removed room, so it falls back to NoRoom, just as the
            // recipe does.
            Assert.Same(vm.Rooms.NoRoom, vm.Locations.Items.Single(l => l.locationNumber == 2).Room);
        }

        [Fact]
        public void ConfigFile_SaveWritesTheEditsAndDiscardRereads()
        {
            var vm = OpenNewZ3File();
            vm.CreateRoom("Kept");
            // Saving writes the room to ApexZ3.json on disk.
            Assert.True(vm.SaveChanges().Result);
            vm.CreateRecipe("Dropped");
            // Discarding rereads the file, so the unsaved recipe is dropped and the saved room is
            // kept.
            Assert.True(vm.DiscardChanges().Result);

            Assert.Empty(vm.Recipes);
            Assert.Equal("Kept", vm.Rooms.GetRooms().Single().Name);
            Assert.Equal("Kept", JsonConvert.DeserializeObject<InstrumentConfig>(File.ReadAllText(Path.Combine(folder, "ApexZ3.json"))).Rooms.Single().Name);
        }

        [Fact]
        public void UploadResult_AnythingButAllTakenRollsBack()
        {
            // All five parts are taken, and only Users varies.
            InstrumentConfigResults Results(bool users) => new InstrumentConfigResults { Locations = true, Recipes = true, Rooms = true, Settings = true, Users = users };
            Assert.Equal(UploadConfigResult.Successful, UploadConfigResults.Classify(Results(true)));
            // A single refused part, here Users, is enough to make the result PartiallyFailed.
            Assert.Equal(UploadConfigResult.PartiallyFailed, UploadConfigResults.Classify(Results(false)));
            // A default result with every part false is Failed.
            Assert.Equal(UploadConfigResult.Failed, UploadConfigResults.Classify(new InstrumentConfigResults()));
        }

        [Theory]
        [InlineData(-3, -30, -330)]
        [InlineData(5, 30, 530)]
        [InlineData(0, -30, -30)]
        public void TimeZone_EncodedAsSignedHoursAndMinutes(int hours, int minutes, int expected)
        {
            var zone = TimeZoneInfo.CreateCustomTimeZone("test", new TimeSpan(hours, minutes, 0), "test", "test");
            // The offset encodes as sign × (hours × 100 + minutes), for example −3 h −30 min gives
            // −330 and 0 h −30 min gives −30.
            Assert.Equal(expected, new ApexZSettingsViewModel().TimeZoneInfoToApexZTimeZone(zone));
        }

        [Fact]
        public void FirmwareVersion_Labels()
        {
            Assert.Equal(FirmwareLabel.Fw21, new FirmwareVersion("2.10.000").Label);
            // Any version from 2.10 upward, including major 3, is labelled Fw21.
            Assert.Equal(FirmwareLabel.Fw21, new FirmwareVersion("3.0.4").Label);
            Assert.Equal(FirmwareLabel.Fw10, new FirmwareVersion("1.01.010").Label);
            // A two-part string such as "2.1" gives Major −1 and is labelled Fw10.
            Assert.Equal((-1, FirmwareLabel.Fw10), (new FirmwareVersion("2.1").Major, new FirmwareVersion("2.1").Label));
        }

        [Fact]
        public void WindowsFileManagement_UniqueNames()
        {
            string Path_(string name) => Path.Combine(folder, name);
            // A name that is still free comes back unchanged.
            Assert.Equal(Path_("Log.txt"), WindowsFileManagement.RenameDiskFileToMSUnique(Path_("Log.txt")));
            File.WriteAllText(Path_("Log.txt"), "");
            File.WriteAllText(Path_("Log (1).txt"), "");
            // With "Log.txt" and "Log (1).txt" both present, the next free suffix is " (2)".
            Assert.Equal(Path_("Log (2).txt"), WindowsFileManagement.RenameDiskFileToMSUnique(Path_("Log.txt")));
            File.WriteAllText(Path_("Run(3)b.txt"), "");
            File.WriteAllText(Path_("Run(4)b.txt"), "");
            // A number already in parentheses inside the name is counted up until the name is
            // free: 3 and 4 are taken, so the result is 5.
            Assert.Equal(Path_("Run(5)b.txt"), WindowsFileManagement.RenameDiskFileToMSUnique(Path_("Run(3)b.txt")));
            File.WriteAllText(Path_("Run(3).txt"), "");
            // The same counting applies when the parenthesised number sits right before the
            // extension.
            Assert.Equal(Path_("Run(4).txt"), WindowsFileManagement.RenameDiskFileToMSUnique(Path_("Run(3).txt")));
        }
    }
}
