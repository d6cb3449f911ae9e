/*
 * Serializes a LicenseSettings into license XML and signs it. Execute() clears the error list and
 * runs the ICommand Execute, which builds the XML tree and the checksum input string in lockstep.
 * Every value written is appended to the checksum in the same order the reader later rebuilds it.
 * The final Key element holds Cryptography.GetChecksum of that string, and the document then
 * replaces the file at LicenseFileToWrite.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Input;
using System.Xml.Linq;
using System.IO;

namespace Bribelio.License
{
    public class WriteLicenseFileCommand : ICommand
    {
        List<string> m_Errors = new List<string>();

        /// <summary>
        /// Must match the reader's constant; it begins the checksum input.
        /// </summary>
        private const string PASSPHRASE = "PLACEHOLDER_PASSPHRASE";
        private const string LICENSE = "License";
        private const string FILE_VERSION = "FileVersion";
        private const string EXPIRATION = "Expiration";
        private const string LICENSE_ID = "LicenseID";
        private const string LICENSE_ID_TYPE_ATTRIBUTE = "type";
        private const string CUSTOMER_NAME = "CustomerName";
        private const string WORK_ORDER_NUMBER = "WorkOrderNumber";
        private const string KEY = "Key";
        private const string PRODUCT = "Product";
        /// <summary>
        /// The reader takes the product name from the first attribute, so this must stay the only
        /// attribute on Product.
        /// </summary>
        private const string PRODUCT_NAME_ATTRIBUTE = "name";
        private const string PRODUCT_VERSION = "ProductVersion";
        private const string SW_REVISION = "SWRevision";
        private const string RUNTIME = "Runtime";
        private const string FEATURE = "Feature";
        private const string FEATURE_NAME = "Name";
        private const string FEATURE_MEM_LOCATION = "MemLocation";
        private const string FEATURE_VALUE = "Value";

        LicenseSettings m_settings;

        public WriteLicenseFileCommand(LicenseSettings settings)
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
        /// Executes command to write a license file
        /// </summary>
        /// <returns>List of errors if there are any</returns>
        public List<string> Execute()
        {
            m_Errors.Clear();

            // Only the empty-path case reaches m_Errors. Exceptions from creating or saving the
            // file propagate to the caller.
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
            if (m_settings.LicenseFileToWrite.Length <= 0)
            {
                m_Errors.Add("Unable to create a license file because file path is empty");
                return;
            }                

            StringBuilder checksumBuilder = new StringBuilder(PASSPHRASE);

            // start at root node
            XElement license = new XElement(LICENSE);
            // The current constant is written, not LicenseSettings.LicenseFileVersion, so
            // rewriting a file that was read with another version stamps it with
            // CURRENT_LICENSE_VERSION.
            license.Add(new XElement(FILE_VERSION, LicenseSettings.CURRENT_LICENSE_VERSION));
            checksumBuilder.Append(LicenseSettings.CURRENT_LICENSE_VERSION);

            //Expiration date
            license.Add(new XElement(EXPIRATION, this.m_settings.ExpirationDateEnabled ? this.m_settings.ExpirationDate.ToShortDateString() : "Never"));
            // ToShortDateString follows the current culture and drops the time, so the reader must
            // parse under a compatible culture. The same text goes into the checksum.
            checksumBuilder.Append(this.m_settings.ExpirationDateEnabled ? this.m_settings.ExpirationDate.ToShortDateString() : "Never");

            //Machine Id            
            if(m_settings.HaspId.Length > 0)
            {
                // Empty identities are left out of both the file and the checksum. When both are
                // set, two LicenseID elements are written, told apart by the type attribute, which
                // the reader matches by substring.
                license.Add(new XElement(LICENSE_ID, m_settings.HaspId, new XAttribute(LICENSE_ID_TYPE_ATTRIBUTE, "HASP ID")));
                checksumBuilder.Append(m_settings.HaspId);
            }

            if (m_settings.MachineId.Length > 0)
            {
                license.Add(new XElement(LICENSE_ID, m_settings.MachineId, new XAttribute(LICENSE_ID_TYPE_ATTRIBUTE, "Machine ID")));
                checksumBuilder.Append(m_settings.MachineId);
            }

            //Customer name
            license.Add(new XElement(CUSTOMER_NAME, m_settings.CustomerName));
            checksumBuilder.Append(m_settings.CustomerName);

            //Work order number
            license.Add(new XElement(WORK_ORDER_NUMBER, m_settings.WorkOrderNumber));
            checksumBuilder.Append(m_settings.WorkOrderNumber);

            //Products list
            XElement p;
            XElement f;
            foreach (Product product in m_settings.Products)
            {
                // Products not marked AddToLicenseFile are omitted from both the XML and the
                // checksum, so the key covers only the products written.
                if (product.AddToLicenseFile)
                {
                    p = new XElement(PRODUCT, new XAttribute(PRODUCT_NAME_ATTRIBUTE, product.ProductName));
                    checksumBuilder.Append(product.ProductName);
                    p.Add(new XElement(PRODUCT_VERSION, product.ProductVersion));
                    checksumBuilder.Append(product.ProductVersion);
                    p.Add(new XElement(SW_REVISION, product.SoftwareVersion));
                    checksumBuilder.Append(product.SoftwareVersion);
                    p.Add(new XElement(RUNTIME, product.RunTime));
                    checksumBuilder.Append(product.RunTime);
                    foreach (Feature feature in product.Features)
                    {
                        f = new XElement(FEATURE);

                        f.Add(new XElement(FEATURE_NAME, feature.FeatureName));
                        checksumBuilder.Append(feature.FeatureName);
                        // Numbers are written with ToString and read back with Int32.Parse, and
                        // both sides append the same string form to the checksum.
                        f.Add(new XElement(FEATURE_MEM_LOCATION, feature.MemoryIndexLocation.ToString()));
                        checksumBuilder.Append(feature.MemoryIndexLocation.ToString());
                        f.Add(new XElement(FEATURE_VALUE, feature.Value.ToString()));
                        checksumBuilder.Append(feature.Value.ToString());

                        p.Add(f);
                    }

                    license.Add(p);
                }
            }

            //checksum key
            license.Add(new XElement(KEY, Cryptography.GetChecksum(checksumBuilder.ToString())));

            XDeclaration declaration = new XDeclaration("1.0", "", "");
            XDocument doc = new XDocument(declaration, license);
            // StreamWriter creates or overwrites the target file, and the using block flushes and
            // closes it before the message box appears.
            using (StreamWriter stream = new StreamWriter(m_settings.LicenseFileToWrite))
            {
                doc.Save(stream);
            }

            // The success message is shown from inside the command, so Execute() blocks until it
            // is dismissed and then returns an empty list.
            MessageBox.Show("Write was successfull! Read again to verify.", "License file", MessageBoxButton.OK);
        }

        #endregion
    }
}
