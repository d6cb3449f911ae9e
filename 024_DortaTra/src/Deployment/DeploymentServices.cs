using static System.Environment;
using System;
using System.IO;
using System.Linq;
using System.Diagnostics;
using System.Windows.Forms;
using System.Security.AccessControl;
using Logging;
using Microsoft.Win32;
using System.Reflection;

namespace Deployment
{
	/// <summary>
	/// Static-only holder for install, license, version and logging settings; the private
	/// constructor blocks instances. Install data lives under HKLM, so every read here goes through
	/// Registry.LocalMachine.
	/// </summary>
	public class DeploymentServices
	{
		#region Constants
		public const string DortaTraRegistryKeyName = @"Software\EvriVia\DortaTra";
		/// <summary>
		/// Cached path, built on the first read of DefaultApplicationInstallPath and kept for the
		/// life of the process.
		/// </summary>
		private static string s_sDefaultInstallationPath = null;
		private static string s_sDefaultLicensePath = null;
		/// <summary>
		/// Cached entry assembly version, filled on the first read of CurrentApplicationVersion.
		/// </summary>
		private static Version s_appVersion = null;
		#endregion
		#region Constructor/Destructor

		private DeploymentServices()
		{
		}

		#endregion
		#region Properties

		/// <summary>
		/// Get path for default application installation path.
		/// </summary>
		/// <remarks>
		///	<para> This property behave in the same way as DefaultDatabaseInstallPath
		/// </para>
		/// </remarks>
		public static string DefaultApplicationInstallPath
		{
			// This is built from the Program Files folder of the running process, so a 32-bit
			// process on 64-bit Windows gets the (x86) folder.
			get
			{
				// Lazy build with no lock; two threads can both compute it, but they get the same
				// string, so the race does no harm.
				if (s_sDefaultInstallationPath == null)
				{
					// Add first level folder: \Program Files
					s_sDefaultInstallationPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);

					// Add second level folder: \Program Files\EvriVia
					s_sDefaultInstallationPath = Path.Combine(s_sDefaultInstallationPath, "EvriVia");

					// Add application specific folder
					s_sDefaultInstallationPath = Path.Combine(s_sDefaultInstallationPath, "DortaTra 7");
				}
				return s_sDefaultInstallationPath;
			}
		}
		public static string DefaultApplicationLicensePath
		{
			get
			{
				// The same lazy, unlocked caching as the install path, kept in a separate field.
				if (s_sDefaultLicensePath == null)
				{
					// Add first level folder: \Program Files (x86) or \Program Files
					if (Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86).Length > 0)
					{
						s_sDefaultLicensePath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);
					}
					else
					{
						s_sDefaultLicensePath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
					}

					// Add second level folder: \Program Files...\EvriVia
					s_sDefaultLicensePath = Path.Combine(s_sDefaultLicensePath, "EvriVia");

					// Add third level folder: \Program Files...\EvriVia\Licenses
					s_sDefaultLicensePath = Path.Combine(s_sDefaultLicensePath, "Licenses");
				}

				return s_sDefaultLicensePath;
			}
		}

		/// <summary>
		/// Path for default database install.
		/// </summary>
		/// <remarks>
		///	<para> This property behave in the same way as DefaultApplicationInstallPath
		/// i.e. return the same path because Enviromental Express Database is located in
		/// application's install folder.
		/// </para>
		/// </remarks>
		public static string DefaultDatabaseInstallPath
		{
			get
			{
				// The database shares the application folder, so this always gives the same value
				// as DefaultApplicationInstallPath.
				return DefaultApplicationInstallPath;
			}
		}

		/// <summary>
		/// Get whether application is installed.
		/// </summary>
		/// <remarks>
		/// <para>
		/// Installation is derived from the client executable in the install path stored in the registry.
		/// </para>
		/// </remarks>
		public static bool IsApplicationInstalled()
		{
			// Locate the install configuration registry key
			RegistryKey key = null;
			string sKeyName = null;
			string sPath = null;

			sKeyName = @"Software\EvriVia\DortaTra\Install";

			// The key is opened read-only. Under a 32-bit process the registry view is the one set
			// by the process bitness, and that decides which Install key is found.
			key = Registry.LocalMachine.OpenSubKey(sKeyName);
			if (key == null)
			{
				// No key under such name, application cannot be installed.
				return false;
			}

			// Key is found return path assigned to it
			sPath = (string)key.GetValue("Path");
			// The key is closed before the file check so the handle is not kept while the disk is
			// read.
			key.Close();

			// Verify that client is installed
			sPath = Path.Combine(sPath, "DortaTra.Client.exe");
			// A key with no client executable next to its Path still counts as not installed, so a
			// stale registry entry left after removal gives false.
			if (!File.Exists(sPath))
			{
				// No client executable found, application cannot be installed
				return false;
			}

			return true;
		}

		/// <summary>
		/// Get whetherdatabase is installed.
		/// </summary>
		/// <remarks>
		/// <para>
		/// Volatile: This function bends the rules of database installation policy - DortaTra
		/// Database is installed together with the application and database installation is derived
		/// by querying for the database file in the install path.
		/// </para>
		/// </remarks>
		public static bool IsDatabaseInstalled()
		{
			// Locate the install configuration registry key
			RegistryKey key = null;
			string sKeyName = null;
			string sPath = null;

			sKeyName = @"Software\EvriVia\DortaTra\Install";

			// This repeats the lookup in IsApplicationInstalled but tests for main.mdb rather than
			// the client executable, so the two results can differ.
			key = Registry.LocalMachine.OpenSubKey(sKeyName);
			if (key == null)
			{
				// No such registry key, database cannot be installed.
				return false;
			}

			// Registry key is found, get path from it
			sPath = (string)key.GetValue("Path");
			key.Close();

			// Verify that database is installed
			sPath = Path.Combine(sPath, "main.mdb");
			if (!File.Exists(sPath))
			{
				// No database file found, database cannot be installed
				return false;
			}

			return true;
		}

		/**
		 * Get the path to web resources if this program is running in development environment.
		 */
		public static string GetWebRoot()
		{
			// The relative paths resolve against the current working directory, not the executable
			// folder. The first is tried as the deployed layout and the second as the source tree
			// two levels up.
			string devRoot = Path.GetFullPath(@".\wwwroot");
			if (!Directory.Exists(devRoot))
				devRoot = Path.GetFullPath(@"..\..\Source\DortaTra.wwwRoot\wwwroot");
			return devRoot;
		}

		/// <summary>
		/// Path for application install location.
		/// </summary>
		/// <remarks>
		/// This property returns actual application's folder extracted from the registry.
		/// </remarks>
		/// <exception cref="InvalidOperationException">
		/// This exception is thrown if application is not installed.
		/// </exception>
		public static string ApplicationInstallPath
		{
			get
			{
				// Check if ELE 7 Client is installed
				if (false == IsApplicationInstalled())
					throw new InvalidOperationException(DortaTra.Core.Strings.ErrorCannotFetchInstallInfoForApp);

				// Locate the install configuration registry key		
				string key = @"Software\EvriVia\DortaTra\Install";
				// The install check has already opened this key, but it is opened again because
				// the key could be removed between the two calls.
				RegistryKey reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key);

				if (reg == null)
					throw new InvalidOperationException(DortaTra.Core.Strings.ErrorCannotFetchInstallInfoForApp);

				// Key is found return path assigned to it
				string slastInstallPath = (string)reg.GetValue("Path");

				reg.Close();

				return slastInstallPath;
			}
		}

		/// <summary>
		/// Path for database install location.
		/// </summary>
		/// <remarks>
		///	<para> This property behave in the same way as ApplicationInstallPath
		/// i.e. return the same path because database is located in
		/// application's install folder.
		/// </para>
		/// </remarks>
		public static string DatabaseInstallPath
		{
			get
			{
				return ApplicationInstallPath;
			}
		}

		///<summary>
		///Get current application's version.
		///</summary>
		///<value>
		///Application version from the entry assembly's file version.
		///</value>
		public static Version CurrentApplicationVersion
		{
			get
			{
				if (s_appVersion == null)
				{
					FileVersionInfo fvi = null;
					// GetEntryAssembly returns null when the entry point is not a managed
					// executable, for example in some hosting or test runners.
					fvi = FileVersionInfo.GetVersionInfo(Assembly.GetEntryAssembly().Location);
					s_appVersion = new Version(fvi.FileMajorPart, fvi.FileMinorPart, fvi.FileBuildPart);
				}

				return s_appVersion;
			}
		}

		/// <summary>
		/// Application version to display in About dialog window.
		/// </summary>
		/// <remarks>
		/// This version number never contains revision - its format is full version without
		/// revision (major.minor.build).
		/// </remarks>
		public static string CurrentApplicationVersionString(bool bShowBuildNumber)
		{
			// Get raw version
			Version appVersion = CurrentApplicationVersion;

			// Compose version string
			string appVersionString = appVersion.Major.ToString() + "." + appVersion.Minor.ToString();
			if (bShowBuildNumber)
			{
				// Build is padded to at least two digits, for example 7.1.5 gives "7.1.05". Build
				// 123 stays "7.1.123".
				appVersionString += "." + appVersion.Build.ToString("00");
			}

			return appVersionString;
		}

		/// <summary>
		/// Full version of currently intalled application.
		/// </summary>
		/// <remarks>
		///	This property returns version from the registry. The version must be
		///	written into the registry during installation into the Install subkey in the ELE7 key.
		/// </remarks>
		/// <exception cref="InvalidOperationException">
		///	This exception is thrown if application is not installed.
		/// </exception>
		public static Version InstalledApplicationVersion
		{
			get
			{
				// new Version throws if the Version value is missing or is not a dotted number,
				// not only when the application is not installed.
				return new Version(InstalledApplicationVersionString);
			}
		}

		/// <summary>
		/// Full version of currently intalled application.
		/// </summary>
		/// <remarks>
		///	This property returns version from the registry as string.
		///	The version must be written into the registry during installation into the Install subkey
		///	in the ELE7 key.
		/// </remarks>
		/// <exception cref="InvalidOperationException">
		///	This exception is thrown if application is not installed.
		/// </exception>
		public static string InstalledApplicationVersionString
		{
			get
			{
				// Check if application is installed
				if (false == IsApplicationInstalled())
					throw new InvalidOperationException(DortaTra.Core.Strings.ErrorCannotFetchInstallInfoForApp);

				// Locate the install configuration registry key
				string key = @"Software\EvriVia\DortaTra\Install";
				RegistryKey reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key);

				if (reg == null)
					throw new InvalidOperationException(DortaTra.Core.Strings.ErrorCannotFetchInstallInfoForApp);

				// Key is found return version assigned to it
				string sLastInstallVersion = (string)reg.GetValue("Version");

				reg.Close();

				return sLastInstallVersion;
			}
		}

		/// <summary>
		/// Gets and sets paths to the target license file.
		/// </summary>
		/// <remarks>
		///	<para>
		///	This property is required by the secondary Hardware Monitor client - whenever new
		///	license file is installed, this property is set by the main application.
		///	</para>
		///	<para>
		///	If application is not installed, this call will fail.
		/// </para>
		/// </remarks>
		public static String LicenseFilePathString
		{
			get
			{
				// Validate Application installation
				if (false == IsApplicationInstalled())
					throw new InvalidOperationException(DortaTra.Core.Strings.ErrorCannotFetchInstallInfoForApp);

				// Open registry with read access
				string key = DortaTraRegistryKeyName;
				// ExecuteKey gives read access only, so this get works for non-administrators.
				RegistryKey reg = Registry.LocalMachine.OpenSubKey(key, RegistryKeyPermissionCheck.Default, RegistryRights.ExecuteKey);

				if (reg == null)
					throw new InvalidOperationException(DortaTra.Core.Strings.ErrorCannotFetchInstallInfoForApp);

				// Key is found return path assigned to it
				String sValue = (String)reg.GetValue("LicenseFilePath");
				reg.Close();

				return sValue;
			}
			set
			{
				// Validate Application installation
				if (false == IsApplicationInstalled())
					throw new InvalidOperationException(DortaTra.Core.Strings.ErrorCannotFetchInstallInfoForApp);

				try
				{
					// Open registry with read-write access
					string key = DortaTraRegistryKeyName;
					// Writing under HKLM needs elevation. When it is missing, OpenSubKey or
					// SetValue throws, and the catch below logs it, so the setter never throws for
					// that reason.
					RegistryKey reg = Registry.LocalMachine.OpenSubKey(key, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.SetValue);

					// A missing key makes the write silently do nothing, unlike the getter, which
					// throws.
					if (reg == null)
						return;

					// Set path to license file into the registry
					reg.SetValue("LicenseFilePath", value);
					reg.Close();
				}
				catch (Exception ex)
				{
					// Log the event (should stop here)
					DiagnosticServices.Log(ex.Message);
				}
			}
		}

		/// <summary>
		/// Gets diagnostic logs count from registry.
		/// </summary>
		public static int MaxDiagnosticLogFiles
		{
			get
			{
				RegistryKey oEleRegHome = null;
				string sEleRegHomeKeyName = DortaTraRegistryKeyName;
				string sMaxDiagLogFiles = null;

				// -1 means "not configured" here: a missing key, a missing value and a non-numeric
				// value all give -1.
				oEleRegHome = Registry.LocalMachine.OpenSubKey(sEleRegHomeKeyName, RegistryKeyPermissionCheck.Default, RegistryRights.ExecuteKey);
				if (oEleRegHome == null)
				{
					return -1;
				}
				// The value must be stored as a string (REG_SZ). A DWORD value would make this
				// cast throw InvalidCastException.
				sMaxDiagLogFiles = (string)oEleRegHome.GetValue("MaxDiagLogFiles");
				oEleRegHome.Close();

				if (sMaxDiagLogFiles == null)
				{
					return -1;
				}

				int iMaxDiagLogFiles = -1;

				if (int.TryParse(sMaxDiagLogFiles, out iMaxDiagLogFiles))
				{
					return iMaxDiagLogFiles;
				}

				return -1;
			}
		}

		/// <summary>
		/// Gets diagnostic logging level from registry.
		/// </summary>
		public static string DiagnosticLogLoggingLevel
		{
			get
			{
				RegistryKey oEleRegHome = null;
				string sEleRegHomeKeyName = DortaTraRegistryKeyName;
				string sDiagnosticLoggingLevel = string.Empty;

				oEleRegHome = Registry.LocalMachine.OpenSubKey(sEleRegHomeKeyName, RegistryKeyPermissionCheck.Default, RegistryRights.ExecuteKey);
				if (oEleRegHome == null)
				{
					return string.Empty;
				}
				// A missing value gives null here, not the string.Empty returned for a missing
				// key, so callers see two different "unset" results.
				sDiagnosticLoggingLevel = (string)oEleRegHome.GetValue("DiagnosticLoggingLevel");
				oEleRegHome.Close();

				return sDiagnosticLoggingLevel;
			}
		}

		/// <summary>
		/// Gets one second data update supported models from registry.
		/// </summary>
		public static string OneSecondDataUpdateSupportedModels
		{
			get
			{
				RegistryKey oEleRegHome = null;
				string sEleRegHomeKeyName = null;
				string sOneSecondDataUpdateSupportedModels = string.Empty;

				sEleRegHomeKeyName = DortaTraRegistryKeyName;

				oEleRegHome = Registry.LocalMachine.OpenSubKey(sEleRegHomeKeyName, RegistryKeyPermissionCheck.Default, RegistryRights.ExecuteKey);
				if (oEleRegHome == null)
				{
					return string.Empty;
				}
				// As with the logging level, a missing value returns null while a missing key
				// returns string.Empty.
				sOneSecondDataUpdateSupportedModels = (string)oEleRegHome.GetValue("OneSecondDataUpdateSupportedModels");
				oEleRegHome.Close();

				return sOneSecondDataUpdateSupportedModels;
			}
		}

		#endregion
	}
}
