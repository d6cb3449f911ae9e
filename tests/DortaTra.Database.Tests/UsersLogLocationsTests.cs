/*
 * Exercises users, login and password rules, properties, the event log and locations against the
 * shared main database. It reads back through SQL where the stored form matters. Count runs a
 * scalar query and is used to check rows the services wrote. Tests that change shared settings,
 * such as login_minimum_password_length and summation_volume, set them back at the end so later
 * tests see the seeded values.
 */
using System;
using System.Data;
using DortaTra.Database.Database;
using DortaTra.Database.Locations;
using DortaTra.Database.Properties;
using DortaTra.DataStructures.Locations;
using Security;
using Xunit;

namespace DortaTra.Database.Tests
{
    [Collection("Database")]
    public class UsersLogLocationsTests
    {
        public UsersLogLocationsTests(DatabaseFixture db) { }

        /// <summary>
        /// Returns the first column of the first row as an int; it relies on the query giving at
        /// least one row, which a COUNT(*) does.
        /// </summary>
        static int Count(string sql)
        {
            using (IDataReader r = DatabaseServices.DB.Main.SqlSelect(sql))
            {
                r.Read();
                return r.GetInt32(0);
            }
        }

        [Fact]
        public void UsersAreStoredAndFoundByLoginNameAnyCaseAndExactPassword()
        {
            var cfg = new ConfigUser
            {
                Enabled = true, Authority = UserAuthorities.PowerUser, NameLogin = "Operator_1", NameFull = "Operator One",
                PasswordEnabled = true, PasswordLogin = UserServices.EncryptPassword("Secret9"), PasswordModifyDate = DateTime.Now,
                EmailAddress = "op@example.com"
            };
            // Adding to Items is expected to store the user and give it a positive UserID.
            Assert.True(UserServices.Items.Add(cfg));
            Assert.True(cfg.UserID > 0);

            // Read back from the table, not from memory.
            ConfigUser stored = UserServices.LoadUsers(DatabaseServices.DB.Main).GetByLogin("OPERATOR_1");
            Assert.Equal("Operator One", stored.NameFull);
            Assert.Equal(UserAuthorities.PowerUser, stored.Authority);
            Assert.Equal("op@example.com", stored.EmailAddress);
            // A description that was never set reads back as an empty string, not null.
            Assert.Equal(string.Empty, stored.Description);

            // The login name matches in any case, but the password is compared in its encrypted
            // form, so "secret9" with a lower-case s fails below.
            Assert.NotNull(UserServices.Items.GetByLogin("operator_1", UserServices.EncryptPassword("Secret9")));
            Assert.Null(UserServices.Items.GetByLogin("operator_1", UserServices.EncryptPassword("secret9")));
            // The seeded "user" has no password, so any password passes.
            Assert.NotNull(UserServices.Items.GetByLogin("USER", "anything"));
            // Authorities order by rank through CompareTo, so a higher authority compares greater.
            Assert.True(UserAuthorities.God.CompareTo(UserAuthorities.Admin) > 0 && UserAuthorities.PowerUser.CompareTo(UserAuthorities.User) > 0);
        }

        [Fact]
        public void PasswordsShiftAlternatelyAndLoginTextIsCheckedForLengthAndCharacters()
        {
            // -5, +5, -5, ... over the ASCII codes.
            Assert.Equal("<j^", UserServices.EncryptPassword("Aec"));
            Assert.Equal(string.Empty, UserServices.EncryptPassword(string.Empty));

            // Two characters and 33 characters are rejected, as is a space, while upper-case
            // letters, a digit and an underscore pass.
            Assert.False(UserServices.IsLoginNameValid("ab"));
            Assert.True(UserServices.IsLoginNameValid("AB_9"));
            Assert.False(UserServices.IsLoginNameValid(new string('A', 33)));
            Assert.False(UserServices.IsLoginNameValid("bad name"));

            // The minimum password length is the property (6 in a new database).
            Assert.False(UserServices.IsLoginPasswordValid("A1234"));
            Assert.True(UserServices.IsLoginPasswordValid("A12345"));
            // Set returns true for an existing key; the value is lowered to 4 for one check and
            // put back to 6 after it, as other tests share the property table.
            Assert.True(PropertyManager.Set("login_minimum_password_length", 4));
            Assert.True(UserServices.IsLoginPasswordValid("A123"));
            PropertyManager.Set("login_minimum_password_length", 6);
        }

        [Fact]
        public void PropertiesKeepSeededValuesAndUnseededKeysGiveTheDefault()
        {
            // These values come from the seeded rows; the defaults passed (0, 0.0, false) differ
            // from them, so a missing key would fail each assertion.
            Assert.Equal(62, PropertyManager.Get("db_auto_expire_older_than", 0));
            Assert.Equal(2.5, PropertyManager.Get("particle_density", 0.0));
            Assert.True(PropertyManager.Get("alarm_ack_alerts_enable", false));

            // A key that was never seeded cannot be set; reading it gives the default.
            Assert.False(PropertyManager.Set("no_such_key", "x"));
            Assert.Equal("fallback", PropertyManager.Get("no_such_key", "fallback"));

            // A value holding a quote is stored as written; the SQL check doubles the quote inside
            // its literal to match it.
            Assert.True(PropertyManager.Set("notification_host_name", "x'y"));
            Assert.Equal(1, Count("SELECT COUNT(*) FROM property WHERE name = 'notification_host_name' AND val = 'x''y'"));
            Assert.True(PropertyManager.Set("summation_volume", 1.25));
            Assert.Equal(1.25, PropertyManager.Get("summation_volume", 0.0));
            PropertyManager.Set("summation_volume", 1.0);
        }

        [Fact]
        public void LongLogMessagesSplitAtASpaceAndEntriesBeforeADateAreDeleted()
        {
            // Five-character words are added until the text reaches 300 characters, and the test
            // expects Write to store it as exactly two rows.
            string sWord = "word ";
            string sMessage = string.Empty;
            while (sMessage.Length < 300) sMessage += sWord;
            LogServices.Write("tester", Logging.LogEntryType.Alert, "marker " + sMessage);

            using (IDataReader r = DatabaseServices.DB.Main.SqlSelect("SELECT message FROM event_log WHERE user_name = 'tester' ORDER BY id"))
            {
                Assert.True(r.Read());
                string sFirst = r.GetString(0);
                Assert.True(r.Read());
                string sSecond = r.GetString(0);
                Assert.False(r.Read());
                Assert.True(sFirst.Length <= LogServices.MaxLogMessageLength);
                Assert.EndsWith(" ...", sFirst);
                Assert.StartsWith("...word", sSecond);
                // Rebuilds the text: the first part loses its last three characters ("..." after
                // the kept space) and the second loses its leading "...", and the joined text must
                // equal what was written.
                Assert.Equal("marker " + sMessage, sFirst.Substring(0, sFirst.Length - 3) + sSecond.Substring(3));
            }

            // An entry written directly with a timestamp about a day before the cutoff below;
            // Delete must remove it while the two 'tester' rows written now stay.
            DatabaseServices.DB.Main.SqlExecute("INSERT INTO event_log (date_time, type, user_name, message) VALUES ('2001-05-01 10:00:00', 1, 'old', 'old')");
            Assert.True(LogServices.Delete(new DateTime(2001, 5, 2, 9, 0, 0)));
            Assert.Equal(0, Count("SELECT COUNT(*) FROM event_log WHERE user_name = 'old'"));
            Assert.Equal(2, Count("SELECT COUNT(*) FROM event_log WHERE user_name = 'tester'"));
        }

        [Fact]
        public void LocationsUpdateShortNamesFollowTheRulesAndApexZLocationsStartAfterTheLast()
        {
            // Location 12 is one of the 999 rows the fixture reset; its fields are changed in
            // memory, then written by Update.
            ConfigLocation loc = LocationServices.Items[12];
            loc.NameLong = "Filling line";
            loc.NameShort = "FILL_1";
            loc.ValidForPortables = true;
            Assert.True(LocationServices.Update(12));
            Assert.Equal(1, Count("SELECT COUNT(*) FROM location WHERE id = 12 AND name = 'Filling line' AND name_short = 'FILL_1' AND valid_for_portables = 1"));
            // IsNameShortUnique ignores the location whose ID is passed, so FILL_1 is unique when
            // checked for 12 itself but taken when checked for 13.
            Assert.False(LocationServices.IsNameShortUnique("FILL_1", 13));
            Assert.True(LocationServices.IsNameShortUnique("FILL_1", 12));

            // Upper-case letters, digits and an underscore pass; lower case, nine characters
            // ("TOOLONG99") and empty text fail.
            Assert.True(LocationServices.IsNameShortValid("A_9"));
            Assert.False(LocationServices.IsNameShortValid("fill"));
            Assert.False(LocationServices.IsNameShortValid("TOOLONG99"));
            Assert.False(LocationServices.IsNameShortValid(""));

            // Apex locations take IDs after the last existing one: with locations up to 999, the
            // first gets 1000.
            ConfigLocation apex = LocationServices.AddApexLocation("Apex room A", "APXA", "Room A");
            Assert.Equal(1000, apex.ID);
            // Adding the same apex location again returns the existing object instead of creating
            // another.
            Assert.Same(apex, LocationServices.AddApexLocation("Apex room A", "APXA", "Room A"));
            // A second apex location in the same room gets the next ID, 1001, and reuses the room,
            // so only one room row named Room A exists.
            Assert.Equal(1001, LocationServices.AddApexLocation("Apex room B", "APXB", "Room A").ID);
            Assert.Equal(apex.RoomNumber, LocationServices.Items[1001].RoomNumber);
            Assert.Equal(1, Count("SELECT COUNT(*) FROM room WHERE name = 'Room A'"));
        }
    }
}
