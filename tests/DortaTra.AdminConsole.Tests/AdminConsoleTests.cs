/*
 * Runs the DortaTra.AdminConsole executable as a child process and checks its exit codes, its
 * console output and the auto-run values it writes. Each test instance creates its own temporary
 * folder laid out as a registry store, with the LocalMachine Run key already present. Run points
 * MONO_REGISTRY_PATH at that folder, so under Mono the console writes there rather than to the
 * machine's registry. Tests create an empty DortaTra.Client.exe beside the console whenever a
 * client must exist to be registered. Dispose deletes that file and the whole registry folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace DortaTra.AdminConsole.Tests
{
    /// <summary>
    /// Runs DortaTra.AdminConsole.exe as the client does, in its own process (it ends with
    /// Environment.Exit), against a registry store of its own: under Mono, MONO_REGISTRY_PATH holds
    /// HKEY_LOCAL_MACHINE, with the Run key that Windows always has.
    /// </summary>
    public class AdminConsoleTests : IDisposable
    {
        /// <summary>
        /// A GUID in "N" format is 32 hex digits with no dashes, so every test instance gets a
        /// store of its own.
        /// </summary>
        readonly string m_sRegistry = Path.Combine(Path.GetTempPath(), "dortatra-admin-registry-" + Guid.NewGuid().ToString("N"));
        readonly string m_sRunValues;
        readonly string m_sClient = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DortaTra.Client.exe");

        public AdminConsoleTests()
        {
            string sRun = Path.Combine(m_sRegistry, "LocalMachine", "software", "microsoft", "windows", "currentversion", "run");
            Directory.CreateDirectory(sRun);
            // RunValues reads this file back to see which auto-run values the console has written.
            m_sRunValues = Path.Combine(sRun, "values.xml");
        }

        public void Dispose()
        {
            // The fake client exists only in tests that created it.
            if (File.Exists(m_sClient)) File.Delete(m_sClient);
            Directory.Delete(m_sRegistry, true);
        }

        int Run(string sArgs, out string sOutput)
        {
            string sExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DortaTra.AdminConsole.exe");
            // The Mono.Runtime type exists only under Mono; there the exe is started through the
            // mono command with its quoted path as the first argument, and elsewhere it is started
            // directly.
            bool bMono = Type.GetType("Mono.Runtime") != null;
            var psi = new ProcessStartInfo(bMono ? "mono" : sExe, bMono ? "\"" + sExe + "\" " + sArgs : sArgs)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            psi.EnvironmentVariables["MONO_REGISTRY_PATH"] = m_sRegistry;
            using (Process proc = Process.Start(psi))
            {
                // Standard output is read to the end before waiting, so a child that fills the
                // pipe is never left blocked while the parent waits for it to exit.
                sOutput = proc.StandardOutput.ReadToEnd();
                proc.WaitForExit();
                return proc.ExitCode;
            }
        }

        string RunValues()
        {
            return File.Exists(m_sRunValues) ? File.ReadAllText(m_sRunValues) : string.Empty;
        }

        [Fact]
        public void HelpExitsZeroAndAnInvalidArgumentStopsWithOneBeforeLaterArguments()
        {
            string sOut;
            // Both "/?" and an empty argument list print the help text and exit with 0.
            Assert.Equal(0, Run("/?", out sOut));
            Assert.Contains("/AutoRunClientEnabled", sOut);
            Assert.Equal(0, Run("", out sOut));
            Assert.Contains("DortaTra Administrator Command Line Tool", sOut);

            // The client exists here, so only the invalid /AutoRun switch can explain the exit
            // code of 1 and the missing Run value; the later switch is never processed.
            File.WriteAllText(m_sClient, string.Empty);
            Assert.Equal(1, Run("/AutoRun=true /AutoRunClientEnabled=true", out sOut));
            Assert.Equal("The argument '/AutoRun' is invalid.", sOut.Trim());
            Assert.DoesNotContain("DortaTra.Client.exe", RunValues());
        }

        [Fact]
        public void AutoRunIsSetToTheClientBesideItAndRemovedAgain()
        {
            string sOut;
            // No client beside the console: nothing to auto-run.
            Assert.Equal(1, Run("/AutoRunClientEnabled=true", out sOut));
            Assert.Contains("Unable to find the DortaTra.Client.exe", sOut);

            File.WriteAllText(m_sClient, string.Empty);
            Assert.Equal(0, Run("/AutoRunClientEnabled=true", out sOut));
            // The value is named DortaTra and holds the client's full path.
            Assert.Contains("name=\"DortaTra\"", RunValues());
            Assert.Contains(m_sClient, RunValues());

            // Any value but true/yes/y/1 disables; names match in any case and with '-'.
            Assert.Equal(0, Run("-autorunclientenabled=no", out sOut));
            Assert.DoesNotContain("DortaTra", RunValues());
            // Removing an absent entry fails.
            Assert.Equal(1, Run("/AutoRunClientEnabled=false", out sOut));

            // A bare switch enables.
            Assert.Equal(0, Run("/AutoRunClientEnabled", out sOut));
            Assert.Contains(m_sClient, RunValues());
        }
    }
}
