/*
 * Loads license XML into a shared LicenseSettings and checks its integrity. Execute(bool, bool)
 * stores the folder and checksum flags, clears the error list and runs the ICommand Execute. That
 * method picks either LicenseFileToRead or every *.lic file directly inside
 * LicenseTemplateFolderPath, and hands each path to ReadLicenseFile. ReadLicenseFile parses
 * elements into the settings, rebuilds the checksum input from the resulting settings in the
 * writer's field order, and compares it with the stored Key through Cryptography. Problems are
 * collected as messages rather than thrown, and the outcome also lands in ValidLicenseFileRead.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Input;
using System.Xml;
using System.Xml.Linq;
using System.Windows;

namespace Bribelio.License
{
    public class ReadLicenseFileCommand : ICommand
    {
        /// <summary>
        /// One list is reused for every run. Execute(bool, bool) returns this same instance, so a
        /// caller holding it sees it cleared and refilled by the next run.
        /// </summary>
        List<string> m_Errors = new List<string>();
        LicenseSettings m_settings;
        /// <summary>
        /// Must equal the writer's constant, since it opens the checksum input on both sides.
        /// </summary>
        private const string PASSPHRASE = "PLACEHOLDER_PASSPHRASE";
        bool m_VerifyChecksum = true;
        /// <summary>
        /// Both flags persist between calls, so the parameterless ICommand Execute reuses whatever
        /// the last Execute(bool, bool) set.
        /// </summary>
        bool m_ReadFolder = false;

        public ReadLicenseFileCommand(LicenseSettings settings)
        {
            m_settings = settings;
            m_settings.PropertyChanged += new PropertyChangedEventHandler(settings_PropertyChanged);
        }

        void settings_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (CanExecuteChanged != null)
            {
                CanExecuteChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Executes the Read File Command
        /// </summary>
        /// <param name="readFolder">if true, reads all license files in the folder CAUTION: only the last read license is shown on the GUI!</param>
        /// <param name="verifyChecksum">if true, the checksum in the license file will verify a checksums from its data members</param>
        /// <returns>List of errors if there are any</returns>
        public List<string> Execute(bool readFolder, bool verifyChecksum)
        {
            m_ReadFolder = readFolder;
            m_VerifyChecksum = verifyChecksum;

            m_Errors.Clear();

            // The list was cleared above, so it holds only this run's errors. Calling
            // Execute(object) directly skips that clear and appends to earlier messages.
            Execute(null);

            return m_Errors;
        }

        #region ICommand Members

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public event EventHandler CanExecuteChanged;

        public void Execute(object parameter)
        {
            string fileOrFolderPath = m_ReadFolder ? m_settings.LicenseTemplateFolderPath : m_settings.LicenseFileToRead;

            // An empty path for the chosen mode ends the run with one message, before any file
            // access.
            if (fileOrFolderPath.Length <= 0)
            {
                m_Errors.Add("Unable to read a license file because file path is empty");
                return;
            }

            if (m_ReadFolder)
            {
                DirectoryInfo dirInfo = new DirectoryInfo(fileOrFolderPath);
                if (dirInfo == null)
                {
                    m_Errors.Add(string.Format("Cannot create a DirectoryInfo object for the folder name '{0}'!", fileOrFolderPath));
                    return;
                }

                if (!dirInfo.Exists)
                {
                    m_Errors.Add(string.Format("Folder name '{0}' does not exist!", fileOrFolderPath));
                    return;
                }

                List<string> fileList = new List<string>();
                // Only files directly in the folder are collected; no subfolder is visited.
                WalkDirectoryTree(dirInfo, LicenseSettings.LicenseFileExtension, fileList);

                if (fileList.Count() == 0)
                {
                    m_Errors.Add(string.Format("No license files found in folder '{0}'", fileOrFolderPath));
                    return;
                }

                // Every file is parsed into the same settings object in turn, without clearing it.
                // Scalar fields end with the last file's values, products accumulate across files,
                // and each later checksum covers all products gathered so far.
                foreach (string filePath in fileList)
                {
                    // The bool result is ignored; success or failure shows only through m_Errors
                    // and ValidLicenseFileRead.
                    ReadLicenseFile(filePath); 
                }
            }
            else
            {
                ReadLicenseFile(fileOrFolderPath);
            }
        }

        /// <summary>
        /// Appends the full paths of root's matching files to fileList. Access or missing-folder
        /// failures become messages and leave fileList unchanged, which the caller then reports as
        /// no license files found.
        /// </summary>
        private void WalkDirectoryTree(DirectoryInfo root, string fileNameToLookFor, List<string> fileList)
        {
            FileInfo[] files = null;

            try
            {
                // find all license files in folder by file extension name
                files = root.GetFiles(fileNameToLookFor);
            }
            // This is thrown if even one of the files requires permissions greater
            // than the application provides.
            catch (UnauthorizedAccessException e)
            {
                this.m_Errors.Add(e.Message);
            }
            catch (DirectoryNotFoundException e)
            {
                this.m_Errors.Add(e.Message);
            }

            if (files != null)
            {
                foreach (FileInfo fi in files)
                {                    
                    fileList.Add(fi.FullName);                    
                }
            }
        }

        /// <summary>
        /// Reads a license file and store contents to the m_settings global.
        /// </summary>
        /// <param name="filePath">file path to license file</param>
        /// <returns>Returns true if there were no errors</returns>
        private bool ReadLicenseFile(string filePath)
        {
            // Elements the file lacks leave earlier values in place, and a failure partway through
            // keeps whatever was already set. Returns false for a missing file, a checksum
            // mismatch or any exception.
            bool bRet = true;

            try
            {
                FileInfo file = new FileInfo(filePath);

                if (!file.Exists)
                {
                    this.m_Errors.Add(string.Format("File '{0}' does not exist!", filePath));                    
                    return false;
                }

                // Get a Stream.
                using (FileStream licenseFile = System.IO.File.OpenRead(filePath))
                {
                    XmlReaderSettings readerSettings = new XmlReaderSettings();
                    // With DTDs prohibited, a file containing a DOCTYPE fails with an
                    // XmlException, which the catch below records. With no resolver, no external
                    // resources are fetched.
                    readerSettings.DtdProcessing = DtdProcessing.Prohibit;
                    readerSettings.XmlResolver = null;

                    // Load the file into an XElement
                    XElement licenseElement;
                    using (XmlReader reader = XmlReader.Create(licenseFile, readerSettings))
                    {
                        licenseElement = XElement.Load(reader);
                    }

                    // Loop over the elements of the XML
                    foreach (var dataElement in licenseElement.Elements())
                    {
                        // Parse the license XML
                        switch (dataElement.Name.LocalName)
                        {
                            case "FileVersion":
                                // Int32.Parse throws on non-numeric text, which aborts the whole
                                // file through the outer catch.
                                m_settings.LicenseFileVersion = Int32.Parse(dataElement.Value);                                
                                break;
                            case "Product":
                                Product product = new Product();

                                // The product name is the first attribute, whatever that attribute
                                // is called. A Product element without attributes throws a
                                // NullReferenceException here and ends the read through the outer
                                // catch.
                                XAttribute productNameAttr = dataElement.FirstAttribute;

                                product.ProductName = productNameAttr.Value;

                                if (dataElement.HasElements)
                                {
                                    // Loop over the products attributes
                                    foreach (var productInnerElement in dataElement.Elements())
                                    {
                                        switch (productInnerElement.Name.LocalName)
                                        {
                                            case "ProductVersion":
                                                product.ProductVersion = productInnerElement.Value;                                                
                                                break;
                                            case "SWRevision":
                                                product.SoftwareVersion = productInnerElement.Value;                                                
                                                break;
                                            case "Runtime":
                                                product.RunTime = productInnerElement.Value;                                                
                                                break;
                                            case "Feature":
                                                //
                                                // For each product the license is for, there are a number of features.
                                                // Each feature contains three pieces of data: the name of the feature,
                                                // its memory index location and the value for that location.
                                                //
                                                if (productInnerElement.HasElements)
                                                {
                                                    Feature feature = new Feature();
                                                   
                                                    // Loop through the attributes of the feature
                                                    foreach (var featureElement in productInnerElement.Elements())
                                                    {
                                                        switch (featureElement.Name.LocalName)
                                                        {
                                                            case "Name":
                                                                feature.FeatureName = featureElement.Value;                                                                
                                                                break;
                                                            case "MemLocation":
                                                                feature.MemoryIndexLocation = Int32.Parse(featureElement.Value);
                                                                break;
                                                            case "Value":
                                                                feature.Value = Int32.Parse(featureElement.Value);                                                                
                                                                break;
                                                        }
                                                    }

                                                    // Add the feature to the features list for the product
                                                    product.Features.Add(feature);
                                                }
                                                break;
                                        }
                                    }
                                }
                                
                                // Products go through AddProduct, so the settings callback sees
                                // each one along with the collection's Add result.
                                m_settings.AddProduct(product);
                                break;
                            case "Expiration":
                                // Any text containing "Never" disables expiration and keeps the
                                // old date. Otherwise DateTime.Parse uses the current culture,
                                // which must read the writer's short date the same way, or the
                                // exception lands in the catch.
                                if (dataElement.Value.IndexOf("Never") >= 0)
                                {
                                    m_settings.ExpirationDateEnabled = false;
                                }
                                else
                                {
                                    // The setter also sets ExpirationDateEnabled to true, so a
                                    // later Expiration element undoes an earlier "Never".
                                    m_settings.ExpirationDate = DateTime.Parse(dataElement.Value);
                                }
                                break;
                            case "LicenseID":
                                if (dataElement.HasAttributes)
                                {
                                    // The type comes from a substring match on the first
                                    // attribute, so two LicenseID elements can set both
                                    // identities. An attribute matching neither changes nothing.
                                    if (dataElement.FirstAttribute.Value.IndexOf("HASP ID") >= 0)
                                    {
                                        m_settings.HaspId = dataElement.Value;
                                    }
                                    else if (dataElement.FirstAttribute.Value.IndexOf("Machine ID") >= 0)
                                    {
                                        m_settings.MachineId = dataElement.Value;
                                    }
                                }

                                break;
                            case "CustomerName":
                                m_settings.CustomerName = dataElement.Value;
                                break;
                            case "WorkOrderNumber":
                                m_settings.WorkOrderNumber = dataElement.Value;
                                break;
                            case "Key":
                                m_settings.ChecksumKey = dataElement.Value;
                                break;
                        }
                    }

                    // close file
                    licenseFile.Close();
                }

                //add checksum key code
                StringBuilder checksumBuilder = new StringBuilder(PASSPHRASE);


                // The checksum input is rebuilt from the parsed settings, not the raw text, in the
                // writer's exact order. The order is passphrase, file version, expiry text, the
                // HASP ID and machine ID if non-empty, customer name, work order number, then for
                // each product its name, version, software version, runtime and each feature's
                // name, memory location and value.
                checksumBuilder.Append(m_settings.LicenseFileVersion);
                // For example, version 100, expiry Never, HASP ID "12", customer "A", work order
                // "7" and no products append "100Never12A7" after the passphrase.
                checksumBuilder.Append(m_settings.ExpirationDateEnabled ? m_settings.ExpirationDate.ToShortDateString() : "Never");

                if(m_settings.HaspId.Length > 0)
                    checksumBuilder.Append(m_settings.HaspId);

                if(m_settings.MachineId.Length > 0)
                    checksumBuilder.Append(m_settings.MachineId);

                checksumBuilder.Append(m_settings.CustomerName);
                checksumBuilder.Append(m_settings.WorkOrderNumber);

                // Every product in the collection is included, while the writer includes only
                // products marked AddToLicenseFile.
                foreach (Product product in m_settings.Products)
                {
                    checksumBuilder.Append(product.ProductName);
                    checksumBuilder.Append(product.ProductVersion);
                    checksumBuilder.Append(product.SoftwareVersion);
                    checksumBuilder.Append(product.RunTime);
                    foreach (Feature feature in product.Features)
                    {
                        checksumBuilder.Append(feature.FeatureName);
                        checksumBuilder.Append(feature.MemoryIndexLocation.ToString());
                        checksumBuilder.Append(feature.Value.ToString());
                    }
                }

                // With verification off, the comparison is skipped and the file counts as valid. A
                // mismatch records an error, marks the settings invalid and returns false, but the
                // parsed values stay in the settings.
                if (m_VerifyChecksum && !Cryptography.VerifyChecksum(checksumBuilder.ToString(), m_settings.ChecksumKey))
                {
                    this.m_Errors.Add(string.Format("Checksum keys mismatch! License file '{0}' is invalid!", filePath));
                    m_settings.ValidLicenseFileRead = false;
                    return false;
                }
                else
                {
                    m_settings.ValidLicenseFileRead = true;
                }
            }
            catch(Exception ex)
            {
                // Any exception from opening, parsing or the checksum code becomes a message.
                // ValidLicenseFileRead keeps its previous value on this path.
                this.m_Errors.Add(ex.Message);
                bRet = false;
            }

            return bRet;
        }

        #endregion        
    }
}
