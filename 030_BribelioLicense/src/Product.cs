/*
 * Describes a licensed product by name, product version and software version. It also holds a run
 * time that starts as "unlimited", a flag for inclusion in the license file, and a
 * FeaturesCollection. Two products count as equal when those three strings match, whatever their
 * features, run time or flag.
 */
using System;

namespace Bribelio.License
{
    public class Product
    {
        private string m_ProductName = string.Empty;
        private string m_ProductVersion = string.Empty;
        private string m_SoftwareVersion = string.Empty;
        private string m_RunTime = "unlimited";
        private bool m_AddToLicenseFile;
        /// <summary>
        /// Created with the object and never replaced, since Features has no setter; callers change
        /// its contents rather than swap the collection.
        /// </summary>
        private FeaturesCollection m_Features = new FeaturesCollection();

        public string ProductName
        {
            get { return m_ProductName; }
            set { m_ProductName = value; }
        }

        public string ProductVersion
        {
            get { return m_ProductVersion; }
            set { m_ProductVersion = value; }
        }

        public string SoftwareVersion
        {
            get { return m_SoftwareVersion; }
            set { m_SoftwareVersion = value; }
        }

        public string RunTime
        {
            get { return m_RunTime; }
            set { m_RunTime = value; }
        }

        public bool AddToLicenseFile
        {
            get { return m_AddToLicenseFile; }
            set { m_AddToLicenseFile = value; }
        }

        public FeaturesCollection Features
        {
            get { return m_Features; }
        }

        public override string ToString()
        {
            return m_ProductName;
        }

        public bool Equals(Product item)
        {
            if (item == null)
            {
                return false;
            }

            // string.Equals compares ordinally and with case, so "App" and "app" are different
            // products.
            return (m_ProductName.Equals(item.m_ProductName)
                && m_ProductVersion.Equals(item.m_ProductVersion)
                && m_SoftwareVersion.Equals(item.m_SoftwareVersion));
        }

        /// <summary>
        /// Requires the exact Product type, so an instance of a subclass never compares equal
        /// through this overload.
        /// </summary>
        public override bool Equals(object obj)
        {
            // If parameter is null return false.
            if (obj == null || obj.GetType() != typeof(Product))
            {
                return false;
            }
            else
            {
                return Equals((Product)obj);
            }
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

    }
}
