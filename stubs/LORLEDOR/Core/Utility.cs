// Stands in for Utility of the absent LORLEDOR.Core library, written from its callers (005, 009,
// 014, 015, 032): the application data folder, content hashes as Guids and the service address.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;

namespace LORLEDOR.Core
{
    public class Utility
    {
        public const string IpAddressKey = "LORLEDOR.Service.DataCollector.IPAddress";

        private static string defaultApplicationFolder = "LORLEDOR";

        /// <summary>
        /// The folder under the common application data folder that holds the caches; a rooted
        /// path is used as it is.
        /// </summary>
        public static string DefaultApplicationFolder
        {
            get { return defaultApplicationFolder; }
            set { defaultApplicationFolder = string.IsNullOrEmpty(value) ? "LORLEDOR" : value; }
        }

        /// <summary>
        /// The application data folder (applicationFolder, else DefaultApplicationFolder, under the
        /// common application data folder), or the path of a file in it.
        /// </summary>
        public static string GetApplicationDataPath(string applicationFolder = null, string path = null)
        {
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                applicationFolder ?? DefaultApplicationFolder);
            return string.IsNullOrEmpty(path) ? folder : Path.Combine(folder, path);
        }

        /// <summary>
        /// A Guid made from the MD5 hash of the text, so equal texts give equal Guids.
        /// </summary>
        public static Guid GetGuid(string data)
        {
            using (var md5 = MD5.Create())
            {
                return new Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(data ?? string.Empty)));
            }
        }

        /// <summary>
        /// A Guid made from the items' texts in order.
        /// </summary>
        public static Guid GetGuid<T>(IList<T> data)
        {
            return GetGuid(string.Join("\n", (data ?? new List<T>()).Select(d => d == null ? string.Empty : d.ToString())));
        }

        /// <summary>
        /// The address the service listens on: the configured one, else the loopback address.
        /// </summary>
        public static IPAddress GetIpAddress(IConfigurationProvider configurationProvider)
        {
            IPAddress address;
            string text = configurationProvider == null ? null : configurationProvider[IpAddressKey];
            if (!string.IsNullOrEmpty(text) && IPAddress.TryParse(text, out address))
            {
                return address;
            }
            return IPAddress.Loopback;
        }
    }
}
