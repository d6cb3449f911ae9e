// Stands in for the storage of the report service of Telerik Reporting: rendered documents kept
// by key, in files of a folder (FileStorage) under the temporary folder by default.
using System;
using System.IO;
using System.Linq;
using System.Text;
using Telerik.Reporting.Cache.Interfaces;

namespace Telerik.Reporting.Cache.Interfaces
{
    public interface IStorage
    {
        bool Exists(string key);

        byte[] GetBytes(string key);

        void SetBytes(string key, byte[] value);

        void Delete(string key);
    }
}

namespace Telerik.Reporting.Cache.File
{
    public class FileStorage : IStorage
    {
        private readonly string directory;

        public FileStorage() : this(Path.Combine(Path.GetTempPath(), "ReportServiceStorage"))
        {
        }

        public FileStorage(string directory)
        {
            this.directory = directory;
            Directory.CreateDirectory(directory);
        }

        /// <summary>
        /// Keys become file names, hex-encoded so that any key is a valid name.
        /// </summary>
        private string PathOf(string key)
        {
            var name = string.Concat(Encoding.UTF8.GetBytes(key).Select(b => b.ToString("x2")));
            return Path.Combine(directory, name);
        }

        public bool Exists(string key) => System.IO.File.Exists(PathOf(key));

        public byte[] GetBytes(string key) => Exists(key) ? System.IO.File.ReadAllBytes(PathOf(key)) : null;

        public void SetBytes(string key, byte[] value) => System.IO.File.WriteAllBytes(PathOf(key), value);

        public void Delete(string key) => System.IO.File.Delete(PathOf(key));
    }
}
