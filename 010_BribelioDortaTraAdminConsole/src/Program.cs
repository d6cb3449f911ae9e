/*
 * Adds or removes a "DortaTra" entry under the machine-wide Windows Run key so that
 * DortaTra.Client.exe starts after logon. Main prints usage when there are no arguments or the
 * first is a help switch. Otherwise it parses each name=value argument in turn and assigns the
 * write-only AutoRunClientEnabled property, whose setter changes the registry immediately. An
 * unknown argument or any failure in the setter exits with code 1, and earlier arguments stay
 * applied.
 */
using System;
using System.IO;
using Microsoft.Win32;
using Bribelio.DortaTra.Service.Deployment;

namespace Bribelio.DortaTra.AdminConsole
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            Environment.ExitCode = 0;

            // Only the first argument is checked for a help switch, so "/x /?" is parsed as
            // arguments and fails on "/x".
            if (args == null || args.Length == 0 || args[0].Equals("/?") || args[0].Equals("-?"))
            {
                System.Console.WriteLine("DortaTra Administrator Command Line Tool");
                System.Console.WriteLine();
                System.Console.WriteLine("Performs operations on the DortaTra system requiring Windows");
                System.Console.WriteLine("administrator permissions.");
                System.Console.WriteLine();
                System.Console.WriteLine("DortaTra.AdminConsole [/AutoRunClientEnabled=[true|false]]");
                System.Console.WriteLine();
                System.Console.WriteLine("  /AutoRunClientEnabled    Set to true to setup the DortaTra.Client.exe");
                System.Console.WriteLine("                           to be auto-started after Windows logon.");
                System.Console.WriteLine();
                return;
            }

            foreach (var arg in args)
            {
                // For "a=b=c", pair[1] is "b" and anything after the second '=' is ignored.
                var pair = arg.Split(new char[] {'='});
                var argName = pair[0].ToLower();
                var argValue = string.Empty;
                if (pair.Length > 1)
                {
                    argValue = pair[1].ToLower();
                }

                // Both sides are lowered, so the match ignores case, and every '-' becomes '/', so
                // "-AutoRunClientEnabled" is accepted.
                if (argName.Replace('-', '/').Equals("/AutoRunClientEnabled".ToLower()))
                {
                    // A missing or empty value counts as true, as do "true", "yes", "y" and "1".
                    // Any other value, such as "no" or "maybe", removes the entry.
                    AutoRunClientEnabled = (argValue.Length <= 0 || argValue.Equals("true") || argValue.Equals("yes") || argValue.Equals("y") || argValue.Equals("1"));
                }
                else
                {
                    System.Console.WriteLine(string.Format("The argument '{0}' is invalid.", pair[0]));
                    Environment.Exit(1);
                }
            }
        }

        private static bool AutoRunClientEnabled
        {
            set
            {
                RegistryKey key = null;

                try
                {
                    // The key is opened writable, which needs administrator rights. Errors raised
                    // here are handled by the catch below.
                    key = Registry.LocalMachine.OpenSubKey(
                      "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Run", true);

                    if (value)
                    {
                        // This app modifies the registry when it is run with 
                        // using an administrator account.

                        //Running this app sets up an auto-run for DortaTra.Client.exe after the user is logged into Windows.
                        string leClientFullPath;
                        if (DeploymentServices.IsApplicationInstalled())
                        {
                            leClientFullPath = DeploymentServices.ApplicationInstallPath;
                        }
                        else
                        {
                            //We'll assume that we are installed in non-ClickOnce mode and that this exe is in the same folder as DortaTra.Client.exe.
                            leClientFullPath = AppDomain.CurrentDomain.BaseDirectory;
                        }

                        // For example, a base folder of C:\App\ gives C:\App\DortaTra.Client.exe.
                        leClientFullPath = Path.Combine(leClientFullPath, "DortaTra.Client.exe");
                        if (!File.Exists(leClientFullPath))
                        {
                            throw new InvalidOperationException("Unable to find the DortaTra.Client.exe file to be auto-run.");
                        }

                        key.SetValue("DortaTra", leClientFullPath);
                    }
                    else
                    {
                        // DeleteValue throws when there is no "DortaTra" value, so disabling an
                        // entry that is not there prints the message and exits with code 1.
                        key.DeleteValue("DortaTra");
                    }
                }
                catch (Exception ex)
                {
                    System.Console.WriteLine(ex.Message);
                    Environment.Exit(1);
                }
                finally
                {
                    if (key != null) key.Close();
                }
            }
        }
    }
}
