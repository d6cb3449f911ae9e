/*
 * Holds the license data shared by the read and write commands and by any PropertyChanged
 * listeners: identity fields, expiry, customer data, checksum key, file paths and the product
 * collection. Most setters raise PropertyChanged, and each command forwards that as
 * CanExecuteChanged. The commands are created lazily from this object and keep a reference to it,
 * so reading a file fills this very instance and writing serializes it. AddProduct is the route by
 * which parsed products enter the collection and reach an optional callback.
 */
using System;
using System.ComponentModel;

namespace Bribelio.License
{
    public class LicenseSettings : ICloneable, INotifyPropertyChanged
    {        
        /// <summary>
        /// Licence file version
        /// </summary>
        public const int CURRENT_LICENSE_VERSION = 100;        
        /// <summary>
        /// Default license file name
        /// </summary>
        public const string DefaultLicenseFileName = "LMSLicense.lic";
        /// <summary>
        /// License file extension
        /// </summary>
        public const string LicenseFileExtension = "*.lic";

        #region variables
        /// <summary>
        /// Int32.MaxValue never survives construction, because the constructor calls Clear, which
        /// sets CURRENT_LICENSE_VERSION.
        /// </summary>
        private int m_LicenseFileVersion = Int32.MaxValue;
        private string m_HaspId = string.Empty;
        private string m_MachineId = string.Empty;
        private string m_CustomerName = string.Empty;
        private string m_WorkOrderNumber = string.Empty;
        private bool m_ExpirationDateEnabled = true;
        private DateTime m_ExpirationDate = DateTime.Now;
        private string m_ChecksumKey = string.Empty;
        private ProductsCollection m_Products = new ProductsCollection();
        private string m_LicenseTemplateFolderPath = string.Empty;
        private string m_LicenseFileToRead = string.Empty;
        private string m_LicenseFileToWrite = string.Empty;
        private bool m_ValidLicenseFileRead = false;
        private WriteLicenseFileCommand m_writeLicenseFileCommand;
        private ReadLicenseFileCommand m_readLicenseFileCommand;
        private ReadHaspCommand m_readHaspIdCommand;        
        /// <summary>
        /// Holds a single callback set by AddDelegate; a later call replaces it rather than adding
        /// to it.
        /// </summary>
        private ProductAdded m_delUpdateOptions;    
        #endregion

        /// <summary>
        /// This setter raises no PropertyChanged, and neither do the ChecksumKey,
        /// LicenseFileToWrite and ValidLicenseFileRead setters, so changing them does not fire the
        /// commands' CanExecuteChanged.
        /// </summary>
        public int LicenseFileVersion
        {
            get { return m_LicenseFileVersion; }
            set { m_LicenseFileVersion = value; }
        }

        public string HaspId
        {
            get { return m_HaspId; }
            set
            {
                m_HaspId = value;
                OnPropertyChanged("HaspId");
            }
        }

        public string MachineId
        {
            get { return m_MachineId; }
            set
            {
                m_MachineId = value;
                OnPropertyChanged("MachineId");
            }
        }

        public string CustomerName
        {
            get { return m_CustomerName; }
            set
            {
                m_CustomerName = value;
                OnPropertyChanged("CustomerName");
            }
        }

        public string WorkOrderNumber
        {
            get { return m_WorkOrderNumber; }
            set
            {
                m_WorkOrderNumber = value;
                OnPropertyChanged("WorkOrderNumber");
            }
        }

        public DateTime ExpirationDate
        {
            get { return m_ExpirationDate; }
            // Assigning a date always re-enables expiration. Code that wants "Never" must set
            // ExpirationDateEnabled to false after setting the date, not before.
            set
            {
                m_ExpirationDate = value;
                ExpirationDateEnabled = true;
                OnPropertyChanged("ExpirationDate");
            }
        }

        public string ChecksumKey
        {
            get { return m_ChecksumKey; }
            set
            {
                m_ChecksumKey = value;              
            }
        }

        public string LicenseTemplateFolderPath
        {
            get { return m_LicenseTemplateFolderPath; }
            set 
            {
                m_LicenseTemplateFolderPath = value;
                OnPropertyChanged("LicenseTemplateFolderPath");
            }
        }

        public string LicenseFileToRead
        {
            get { return m_LicenseFileToRead; }
            set 
            {
                m_LicenseFileToRead = value;
                OnPropertyChanged("LicenseFileToRead");
            }
        }

        public string LicenseFileToWrite
        {
            get { return m_LicenseFileToWrite; }
            set { m_LicenseFileToWrite = value; }
        }

        public bool ExpirationDateEnabled
        {
            get { return m_ExpirationDateEnabled; }
            set
            {
                m_ExpirationDateEnabled = value; 
                OnPropertyChanged("ExpirationDateEnabled");
            }
        }

        public bool ValidLicenseFileRead
        {
            get { return m_ValidLicenseFileRead; }
            set { m_ValidLicenseFileRead = value; }
        }

        public ProductsCollection Products
        {
            get { return m_Products; }
        }

        public LicenseSettings()
        {            
            Clear();
        }

        /// <summary>
        /// Resets the object to a fresh license: the version goes back to CURRENT_LICENSE_VERSION,
        /// text fields become empty, expiration is enabled at the current time and all products are
        /// removed. LicenseTemplateFolderPath and ValidLicenseFileRead are left unchanged. Each
        /// raising setter fires PropertyChanged here, so listeners see the reset.
        /// </summary>
        public void Clear()
        {
            LicenseFileVersion = CURRENT_LICENSE_VERSION;
            HaspId = string.Empty;
            MachineId = string.Empty;
            CustomerName = string.Empty;
            WorkOrderNumber = string.Empty;                     
            ExpirationDateEnabled = true;
            ExpirationDate = DateTime.Now;
            ChecksumKey = string.Empty;
            LicenseFileToWrite = string.Empty;
            LicenseFileToRead = string.Empty;
            Products.Clear();                                                       
        }

        /// <summary>
        /// MemberwiseClone is shallow. The clone shares the same ProductsCollection, the cached
        /// command objects (which still hold the original settings) and the PropertyChanged
        /// subscribers.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }

        public void AddDelegate(ProductAdded del)
        {
            m_delUpdateOptions = del;
        }

        /// <summary>
        /// Adds the product through the collection, then passes both the product and the
        /// collection's bool result to the callback if one was set. That same result is returned.
        /// </summary>
        public bool AddProduct(Product item)
        {
            bool bRet = this.m_Products.Add(item);

            if (m_delUpdateOptions != null)
            {
                m_delUpdateOptions(item, bRet);
            }

            return bRet;
        }

        #region commands

        /// <summary>
        /// Created on first access and reused afterwards. The command's constructor subscribes to
        /// this object's PropertyChanged, so it is notified of every raised property change.
        /// </summary>
        public ReadLicenseFileCommand ReadLicenseCommand
        {
            get
            {
                if (m_readLicenseFileCommand == null)
                {
                    m_readLicenseFileCommand = new ReadLicenseFileCommand(this);
                }

                return m_readLicenseFileCommand;
            }
        }

        public WriteLicenseFileCommand WriteLicenseCommand 
        {
            get
            {
                if (m_writeLicenseFileCommand == null)
                {
                    m_writeLicenseFileCommand = new WriteLicenseFileCommand(this);
                }

                return m_writeLicenseFileCommand;
            }
        }

        public ReadHaspCommand ReadHaspCommand
        {
            get
            {
                if (m_readHaspIdCommand == null)
                {
                    m_readHaspIdCommand = new ReadHaspCommand(this);
                }

                return m_readHaspIdCommand;
            }
        }        

        #endregion

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises the event only when there is a subscriber; listeners filter on the property name
        /// passed in.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        #endregion
    }
}
