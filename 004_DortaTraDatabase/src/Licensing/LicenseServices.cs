/*
 * Builds the LicenseSettings the rest of the program checks, and identifies this machine and any
 * attached dongle. FetchLicense tries a license file read through the license library, then the
 * dongle through DongleHasp, and otherwise fills in free-trial values, all into one settings
 * object. MachineID hashes network, processor and BIOS identifiers into a fingerprint and caches
 * it for the process; HaspID queries the dongle afresh on each read. Dongle memory words and file
 * features share one index scheme, so option N comes from word N or from the feature with memory
 * index N.
 */
using System;
using System.IO;
using System.Net.NetworkInformation;
using System.Management;
using Bribelio.License;
using DortaTra.Core;
using DortaTra.Database.Database;

namespace DortaTra.Database.Licensing
{
    public class LicenseServices
    {

        private LicenseServices() { }

        public static string HaspID
        {
            get
            {
                // The field is reset on every read, so an unplugged dongle shows as an empty
                // string the next time.
                m_HaspID = string.Empty;
                if (!DongleHasp.IsConnected())
                {
                    return (m_HaspID);
                }
                // The numeric dongle ID, which is 0 when the ID service fails, is formatted
                // through LicenseSettings.LicenseIdString.
                m_HaspID = new LicenseSettings { LicenseId = DongleHasp.GetDongleID() }.LicenseIdString;
                return (m_HaspID);
            }
        }

        public static bool LogHWIds
        {
            get
            {
                return (s_bLogHWIds);
            }
            set
            {
                s_bLogHWIds = value;
            }
        }

        public static string MachineID
        {
            get
            {
                // Computed once per process: a non-empty ID is returned as is, so hardware changes
                // after the first read are not seen until restart.
                if (m_MachineID.Length > 0)
                {
                    return (m_MachineID);
                }
                string sMAC_Wired = string.Empty;
                string sMAC_Wireless = string.Empty;
                foreach (NetworkInterface nicCurrent in NetworkInterface.GetAllNetworkInterfaces())
                {
                    // Only adapters with these exact names and no "Virtual" in the description
                    // count. If several match, the last one wins, and an empty string remains when
                    // none do.
                    if (nicCurrent.Name.Equals("Local Area Connection") && nicCurrent.Description.IndexOf("Virtual") < 0)
                    {
                        sMAC_Wired = nicCurrent.GetPhysicalAddress().ToString();
                    }
                    if (nicCurrent.Name.Equals("Wireless Network Connection") && nicCurrent.Description.IndexOf("Virtual") < 0)
                    {
                        sMAC_Wireless = nicCurrent.GetPhysicalAddress().ToString();
                    }
                }

                string sCPU_Family = string.Empty;
                string sCPU_ID = string.Empty;
                string sBIOS_SN = string.Empty;
                // WMI is not implemented outside Windows (Mono throws NotImplementedException);
                // then the CPU and BIOS values stay empty and the machine id stands in below.
                bool bWmiFailed = false;
                try
                {
                ManagementObjectSearcher managementObjectSearcher = new ManagementObjectSearcher("select * from Win32_Processor");
                if ((object)managementObjectSearcher != null)
                {
                    foreach (ManagementObject managementObject in managementObjectSearcher.Get())
                    {
                        // Processor objects are scanned until one reports a ProcessorId. The
                        // family comes from that same object, or from an earlier one that had a
                        // family but no ID.
                        bool bFinished = false;
                        if (managementObject.Properties.Count > 0)
                        {
                            foreach (PropertyData pd in managementObject.Properties)
                            {
                                if (pd.Name.Equals("Family") && pd.Value != null)
                                {
                                    sCPU_Family = Convert.ToString(pd.Value.ToString());
                                }
                                if (pd.Name.Equals("ProcessorId") && pd.Value != null)
                                {
                                    sCPU_ID = Convert.ToString(pd.Value.ToString());
                                    bFinished = true;
                                }
                            }
                        }
                        if (bFinished)
                        {
                            break;
                        }
                    }
                }

                managementObjectSearcher = new ManagementObjectSearcher("select * from Win32_BIOS");
                if ((object)managementObjectSearcher != null)
                {
                    foreach (ManagementObject managementObject in managementObjectSearcher.Get())
                    {
                        if (managementObject.Properties.Count > 0)
                        {
                            foreach (PropertyData properyData in managementObject.Properties)
                            {
                                // With several BIOS entries, the last SerialNumber wins.
                                if (properyData.Name.Equals("SerialNumber") && properyData.Value != null)
                                {
                                    sBIOS_SN = Convert.ToString(properyData.Value.ToString());
                                }
                            }
                        }
                    }
                }
                }
                catch (Exception ex)
                {
                    Logging.DiagnosticServices.Log(ex);
                    bWmiFailed = true;
                }
                if (bWmiFailed)
                {
                    // The operating system's machine id (or, without one, the machine name) takes
                    // the BIOS serial number's place, so the ID is still this machine's.
                    sBIOS_SN = File.Exists("/etc/machine-id") ? File.ReadAllText("/etc/machine-id").Trim() : Environment.MachineName;
                }

                if (LogHWIds)
                {
                    // Logging is forced on just for these lines and the earlier setting is put
                    // back, so the values are written even when diagnostics are off.
                    bool bCurrentDiagSetting = Logging.DiagnosticServices.Enabled;
                    Logging.DiagnosticServices.Enabled = true;
                    Logging.DiagnosticServices.Log(string.Format("CPU Family = {0}", sCPU_Family));
                    Logging.DiagnosticServices.Log(string.Format("CPU ID = {0}", sCPU_ID));
                    Logging.DiagnosticServices.Log(string.Format("Local Area Connection MAC = {0}", sMAC_Wired));
                    Logging.DiagnosticServices.Log(string.Format("Wireless Network Connection MAC = {0}", sMAC_Wireless));
                    Logging.DiagnosticServices.Log(string.Format("BIOS Serial Number = {0}", sBIOS_SN));
                    Logging.DiagnosticServices.Enabled = bCurrentDiagSetting;
                }

                // The fingerprint is the checksum of the family, processor ID, BIOS serial and one
                // MAC, joined in that order. The wired MAC is used when present and the wireless
                // one otherwise; any change in an input or in the order changes the ID.
                m_MachineID = Convert.ToString(Bribelio.License.Cryptography.GetChecksum(Convert.ToString(sCPU_Family + sCPU_ID + sBIOS_SN + ((sMAC_Wired.Length > 0) ? (sMAC_Wired) : (sMAC_Wireless)).ToString())));

                return (m_MachineID);
            }
        }
        /// <summary>
        /// Dongles whose word 6 is at least this value store options 7 to 14 (except 10) in their
        /// own words. Lower or unreadable versions get fixed defaults.
        /// </summary>
        private static int LicenseDongleVersionMoreOptionsAdded = 100;
        private static string m_HaspID = string.Empty;
        private static string m_MachineID = string.Empty;
        private static bool s_bLogHWIds = false;

        public static LicenseSettings FetchLicense()
        {
            LicenseSettings lData = new LicenseSettings();
            bool bFoundLicense = false;
            // Priority is file, then dongle, then trial. The same object flows through, so fields
            // a failed earlier source already set remain unless a later step overwrites them.
            bFoundLicense = FetchLicenseFromFile(lData);
            if (!bFoundLicense)
            {
                bFoundLicense = FetchLicenseFromDongle(lData);
            }
            if (!bFoundLicense)
            {
                //  Free Trial License Settings  // 
                lData.LicenseId = -1;
                lData.Product = ProductTypes.ThisApplication;
                lData.LicenseType = LicenseTypes.FreeTrial;
                lData.ExpirationDate = System.DateTime.MaxValue;
                lData.MaxRealTimeInstruments = 0;
                lData.MachineID = string.Empty;
                lData.HaspID = string.Empty;
                lData.RunTime = "Unlimited";
                lData.SoftwareVersion = Deployment.DeploymentServices.CurrentApplicationVersionString(false);

                lData.LicenseSource = LicenseSettings.LicenseSourceType.None;

                lData.Product.SetOptionType(new OptionType(7, 1));
                lData.Product.SetOptionType(new OptionType(8, 1));
                lData.Product.SetOptionType(new OptionType(11, 1));
            }
            return (lData);

        }

        private static bool FetchLicenseFromDongle(LicenseSettings settings)
        {
            bool bResult = false;
            short siData = 0;

            // Returns false only when no dongle answers. Once connected, the method always reports
            // success, and unreadable words leave their fields unchanged.
            bResult = DongleHasp.IsConnected();
            if (!bResult)
            {
                return (bResult);
            }

            settings.LicenseId = DongleHasp.GetDongleID();
            // Words 0 and 1 hold the product keys; a failed read yields KeyPair.Empty and so a
            // product built from (0, 0).
            settings.Product = new ProductType(DongleHasp.GetProductKeys());
            // The v2, v3 and v5 products keep whatever LicenseType the settings already had; other
            // products read it from word 2.
            if (!settings.Product.Equals(ProductTypes.DortaTra_v2)
                && !settings.Product.Equals(ProductTypes.DortaTra_v3))
            {
                if (!settings.Product.Equals(ProductTypes.DortaTra_v5))
                {
                    if (DongleHasp.ReadWord(2, ref siData))
                    {
                        settings.LicenseType = new LicenseType((LicenseTypeID)Convert.ToInt32(siData));
                    }
                }
            }

            //  License ExpirationDate  // 
            settings.ExpirationDateEnabled = false;
            // Expiry comes from words 3 to 5 for other products only. GetExpirationDate returns
            // DateTime.MaxValue when a word can't be read or the date is invalid, which switches
            // expiry back off.
            if (!settings.Product.Equals(ProductTypes.DortaTra_v2)
                && !settings.Product.Equals(ProductTypes.DortaTra_v3)
                && !settings.Product.Equals(ProductTypes.DortaTra_v5))
            {
                settings.ExpirationDateEnabled = true;
                settings.ExpirationDate = DongleHasp.GetExpirationDate();
                if (settings.ExpirationDate.Equals(System.DateTime.MaxValue))
                {
                    settings.ExpirationDateEnabled = false;
                }

            }

            if (!settings.Product.Equals(ProductTypes.DortaTra_v2)
                && DongleHasp.ReadWord(10, ref siData))
            {
                settings.MaxRealTimeInstruments = Convert.ToInt32(siData);
            }

            int iVersion = 0;
            // Example: word 6 reads 120, so options 7, 8, 9 and 11 to 14 are read from the words
            // with the same numbers. If it reads 5 or fails (iVersion stays 0), the defaults in
            // the else branch apply.
            if (DongleHasp.ReadWord(6, ref siData))
            {
                iVersion = Convert.ToInt32(siData);
            }

            if (iVersion >= LicenseDongleVersionMoreOptionsAdded)
            {
                if (DongleHasp.ReadWord(7, ref siData))
                {
                    settings.Product.SetOptionType(new OptionType(7, Convert.ToInt32(siData)));
                }
                if (DongleHasp.ReadWord(8, ref siData))
                {
                    settings.Product.SetOptionType(new OptionType(8, Convert.ToInt32(siData)));
                }
                if (DongleHasp.ReadWord(9, ref siData))
                {
                    settings.Product.SetOptionType(new OptionType(9, Convert.ToInt32(siData)));
                }
                if (DongleHasp.ReadWord(11, ref siData))
                {
                    settings.Product.SetOptionType(new OptionType(11, Convert.ToInt32(siData)));
                }
                if (DongleHasp.ReadWord(12, ref siData))
                {
                    settings.Product.SetOptionType(new OptionType(12, Convert.ToInt32(siData)));
                }
                if (DongleHasp.ReadWord(13, ref siData))
                {
                    settings.Product.SetOptionType(new OptionType(13, Convert.ToInt32(siData)));
                }
                if (DongleHasp.ReadWord(14, ref siData))
                {
                    settings.Product.SetOptionType(new OptionType(14, Convert.ToInt32(siData)));
                }
            }
            else
            {
                // Old dongle, enable basics  //
                settings.Product.SetOptionType(new OptionType(7, 1));
                settings.Product.SetOptionType(new OptionType(8, 1));
                settings.Product.SetOptionType(new OptionType(11, 1));
                // Real time if necessary  //
                if (settings.SupportsRealTimeDataCollection())
                {
                    settings.Product.SetOptionType(new OptionType(9, 1));
                    settings.Product.SetOptionType(new OptionType(12, 1));
                    settings.Product.SetOptionType(new OptionType(13, 1));
                    settings.Product.SetOptionType(new OptionType(14, 1));
                }
            }

            // override Hasp data as the source  // 
            settings.LicenseSource = LicenseSettings.LicenseSourceType.HASP;
            // Clearing MachineID keeps a value left from a failed file read off a dongle license.
            settings.MachineID = string.Empty;

            //  return success  // 
            return (true);
        }



        private static bool FetchLicenseFromFile(LicenseSettings settings, string filePath = "")
        {
            // This turns diagnostic logging on for the whole process and leaves it on.
            Logging.DiagnosticServices.Enabled = true;
            FileInfo fileInfo = null;
            Bribelio.License.LicenseSettings licenseSettings = null;
            Bribelio.License.Product foundProduct = null;
            OptionType foundMaxOption = null;

            try
            {
                // With no path passed in, the deployment setting is tried first. When it is empty,
                // LMSLicense.lic is looked for in the default license folder and then the working
                // directory, and the first existing one wins.
                if (filePath == null || filePath.Length <= 0)
                {

                    try
                    {
                        filePath = Deployment.DeploymentServices.LicenseFilePathString;
                    }
                    catch (Exception exception)
                    {
                        Logging.DiagnosticServices.Log(exception);
                    }

                    if (filePath == null || filePath.Length <= 0)
                    {
                        string sPathCurrent = GetDefaultLicensePath();
                        FileInfo fiCurrent = GetFileInfo(sPathCurrent);
                        string sPathLegacy = GetWorkingDirectoryLicensePath();
                        FileInfo fiLegacy = GetFileInfo(sPathLegacy);

                        if (fiCurrent != null)
                        {
                            filePath = sPathCurrent;
                            fileInfo = fiCurrent;
                        }
                        else if (fiLegacy != null)
                        {
                            filePath = sPathLegacy;
                            fileInfo = fiLegacy;

                        }
                        else
                        {
                            return (false);
                        }
                    }
                    else
                    {
                        fileInfo = new FileInfo(filePath);
                        if (fileInfo == null || !fileInfo.Exists)
                        {
                            // A configured path that doesn't exist falls back to LMSLicense.lic in
                            // the default license folder. The existence check below decides
                            // whether that file is usable.
                            filePath = System.IO.Path.Combine(Deployment.DeploymentServices.DefaultApplicationLicensePath, "LMSLicense.lic");
                        }
                    }
                }
                // fileInfo is still null when a path was passed in or came from the deployment
                // setting, so only those paths are checked for existence here.
                if (fileInfo == null)
                {
                    fileInfo = new FileInfo(filePath);
                    if (fileInfo == null || !fileInfo.Exists)
                    {
                        return (false);
                    }
                }

                licenseSettings = new Bribelio.License.LicenseSettings();
                licenseSettings.LicenseFileToRead = filePath;
                licenseSettings.ReadLicenseCommand.Execute(false, true);

                // override Hasp statistics now that we've found a valid license  // 
                settings.LicenseSource = LicenseSettings.LicenseSourceType.File;
                settings.MachineID = licenseSettings.MachineId;
                settings.HaspID = licenseSettings.HaspId;
                settings.ValidLicenseFileRead = licenseSettings.ValidLicenseFileRead;
                settings.ExpirationDateEnabled = licenseSettings.ExpirationDateEnabled;
                if (settings.ExpirationDateEnabled)
                {
                    settings.ExpirationDate = licenseSettings.ExpirationDate;
                }
                else
                {
                    settings.ExpirationDate = System.DateTime.MaxValue;
                }
                Bribelio.License.ProductsCollection productsCollection = licenseSettings.Products;
                foundProduct = null;
                // The loop stops at the first product named "DortaTra". With no such product the
                // last one in the collection is used, and only an empty collection fails, after
                // the fields above were already copied.
                foreach (Bribelio.License.Product product in productsCollection)
                {
                    foundProduct = product;
                    if (foundProduct.ToString().Equals("DortaTra"))
                    {
                        break;
                    }
                }
                if (foundProduct == null)
                {
                    return (false);
                }

                settings.LicenseFilePath = licenseSettings.LicenseFileToRead;
                settings.Product = new ProductType(foundProduct.ProductVersion);
                // A file with an expiry date gives a subscription; one without gives a standard
                // license.
                settings.LicenseType = new LicenseType(((licenseSettings.ExpirationDateEnabled) ? (LicenseTypeID.Subscription) : (LicenseTypeID.Standard)));

                settings.SoftwareVersion = foundProduct.SoftwareVersion;
                // Each feature sets the option at its memory index, so a file can carry the same
                // numbered options a dongle stores in its words.
                foreach (Bribelio.License.Feature feature in foundProduct.Features)
                {
                    settings.Product.SetOptionType(new OptionType(feature.MemoryIndexLocation, feature.Value));
                }
                // Option 10 supplies MaxRealTimeInstruments, as word 10 does on a dongle; without
                // that feature the value is 0.
                foundMaxOption = settings.Product.GetOptionType(10);
                if (foundMaxOption == null)
                {
                    settings.MaxRealTimeInstruments = 0;
                }
                else
                {
                    settings.MaxRealTimeInstruments = foundMaxOption.Value;
                }

                return (true);
            }
            catch (Exception exception)
            {
                // Any failure, including one thrown by the library, is logged and reported as not
                // found, so FetchLicense goes on to the dongle.
                Logging.DiagnosticServices.Log(exception);
                return (false);
            }
        }

        /// <summary>
        /// Returns null when the deployment service throws, which GetFileInfo then turns into a
        /// null FileInfo.
        /// </summary>
        private static string GetDefaultLicensePath()
        {
            string sFilePath = null;
            try
            {
                sFilePath = System.IO.Path.Combine(Deployment.DeploymentServices.DefaultApplicationLicensePath, "LMSLicense.lic");
            }
            catch (Exception)
            {
            }
            return (sFilePath);
        }

        private static string GetWorkingDirectoryLicensePath()
        {
            string sFilePath = null;
            try
            {
                sFilePath = System.IO.Path.Combine(System.Environment.CurrentDirectory, "LMSLicense.lic");
            }
            catch (Exception)
            {
            }

            return (sFilePath);
        }

        /// <summary>
        /// Returns null for a path that doesn't exist and for one FileInfo rejects, such as null or
        /// malformed, so callers need only test for null.
        /// </summary>
        private static FileInfo GetFileInfo(string path)
        {
            FileInfo fi = null;
            try
            {
                fi = new FileInfo(path);
                if (!System.IO.File.Exists(path))
                {
                    fi = null;
                }
            }
            catch (Exception)
            {
            }
            return (fi);
        }
    }
}
