/*
 * Checks UserAuthority ranking, ConfigUser clamping, change tracking and identity, and
 * DiagnosticServices file logging. The log test uses reflection to point the private static log
 * path at a fresh temporary folder, enables logging, writes entries and reads the file back. In
 * finally it disables logging again and deletes the folder, so the shared static log is left off
 * for later tests.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using Logging;
using Security;
using Xunit;

// DiagnosticServices is one static log that other tests write to (ExpressConvert logs its errors).
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DortaTra.Core.Tests
{
   public class SecurityLoggingTests
   {
      [Fact]
      public void AuthoritiesRankUserPowerUserAdminGod()
      {
         // Collection lists the authorities in ascending rank.
         Assert.Equal(new[] { UserAuthorities.User, UserAuthorities.PowerUser, UserAuthorities.Admin, UserAuthorities.God },
            UserAuthorities.Collection);
         // The ID numbers (User 0, Admin 1, God 2, PowerUser 3) are not the rank.
         Assert.Equal(1, UserAuthorities.Admin.CompareTo(UserAuthorities.PowerUser));
         Assert.Equal(-1, UserAuthorities.PowerUser.CompareTo(UserAuthorities.God));
         Assert.Equal(1, UserAuthorities.PowerUser.CompareTo(UserAuthorities.User));
         Assert.Equal(-1, UserAuthorities.User.CompareTo(UserAuthorities.PowerUser));
         // A new UserAuthority built from God's ID compares equal to God.
         Assert.Equal(0, new UserAuthority(2).CompareTo(UserAuthorities.God));
         // Any authority ranks above null.
         Assert.Equal(1, UserAuthorities.User.CompareTo(null));
      }

      [Fact]
      public void ConfigUserClampsItsFieldsAndMarksOnlyRealChanges()
      {
         var cfg = new ConfigUser();

         // On a fresh ConfigUser, neither of these assignments counts as a change.
         cfg.NameLogin = null;
         cfg.AutoLogoutTime = 10;
         Assert.False(cfg.WasModified);

         // Strings longer than their limits are cut to the maximum lengths, and negative numbers
         // are clamped to 0; each of these counts as a modification.
         cfg.NameLogin = new string('a', 40);
         cfg.NameFull = new string('b', 70);
         cfg.PasswordLogin = new string('c', 33);
         cfg.PasswordExpires = -3;
         cfg.AutoLogoutTime = -1;
         Assert.True(cfg.WasModified);
         Assert.Equal(ConfigUser.MaxLoginNameLength, cfg.NameLogin.Length);
         Assert.Equal(ConfigUser.MaxFullNameLength, cfg.NameFull.Length);
         Assert.Equal(ConfigUser.MaxPasswordLength, cfg.PasswordLogin.Length);
         Assert.Equal(0, cfg.PasswordExpires);
         Assert.Equal(0, cfg.AutoLogoutTime);
         // Authority starts as User.
         Assert.Equal(UserAuthorities.User, cfg.Authority);
      }

      [Fact]
      public void ConfigUsersWithTheSameIdAreOneKeyInAHashedSet()
      {
         var saved = new ConfigUser { UserID = 7, NameFull = "Saved Name" };
         var edited = new ConfigUser { UserID = 7, NameFull = "Edited Name", PasswordLogin = "secret1" };

         // Equality and hashing depend on UserID alone, so differing names and passwords still
         // make the two one key in a hashed set.
         Assert.True(edited.Equals(saved));
         Assert.Contains(edited, new System.Collections.Generic.HashSet<ConfigUser> { saved });
      }

      [Fact]
      public void DiagnosticLogWritesOneDatedFilePerDayWithTimestampedLines()
      {
         string dir = Path.Combine(Path.GetTempPath(), "diag-" + Guid.NewGuid().ToString("N"));
         // Redirects the private static log folder so the test never touches the real log
         // location.
         typeof(DiagnosticServices).GetField("s_sLogPath", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, dir);
         try
         {
            // While logging is disabled nothing is written, and the folder is not even created.
            DiagnosticServices.Log("not written while disabled");
            Assert.False(Directory.Exists(dir));

            DiagnosticServices.Enabled = true;
            // The line break inside the message becomes two spaces, so each entry stays on one
            // line.
            DiagnosticServices.LogInfo("first" + Environment.NewLine + "second");
            DiagnosticServices.Log(new InvalidOperationException("boom"));

            // One file per day, named by the local date in yyyy-MM-dd form.
            string file = Path.Combine(dir, "Diagnostic Log " + DateTime.Now.ToString("yyyy-MM-dd") + ".txt");
            string[] lines = File.ReadAllLines(file);
            Assert.Single(Directory.GetFiles(dir));
            Assert.Equal(2, lines.Length);
            // Each line is a dd/dd/yyyy date, a time with milliseconds, two spaces, the level in
            // brackets, and then the message.
            Assert.Matches(@"^\d\d/\d\d/\d{4} \d\d:\d\d:\d\d\.\d{3}  \[Info\] first  second$", lines[0]);
            // An exception is logged with its full type name in brackets and its message in
            // quotes.
            Assert.EndsWith("  [System.InvalidOperationException] \"boom\"", lines[1]);
         }
         finally
         {
            DiagnosticServices.Enabled = false;
            if (Directory.Exists(dir))
               Directory.Delete(dir, true);
         }
      }
   }
}
