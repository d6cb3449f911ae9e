// Stands in for IFileManager and FileManager of the absent LORLEDOR.Dynamic library, written from
// their caller (017's DriverManager): the concrete types that implement T in the assemblies
// beside the application that match a file pattern.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LORLEDOR.Dynamic.FileManager
{
    public interface IFileManager
    {
        IEnumerable<Tuple<Type, Assembly>> GetAssemblyTypes<T>(string filePattern);
    }

    public class FileManager : IFileManager
    {
        /// <summary>
        /// The folders searched: the application base folder and the folder of this assembly.
        /// </summary>
        public IEnumerable<string> Folders
        {
            get
            {
                return new[] { AppDomain.CurrentDomain.BaseDirectory, Path.GetDirectoryName(typeof(FileManager).Assembly.Location) }
                    .Where(f => !string.IsNullOrEmpty(f) && Directory.Exists(f))
                    .Select(f => Path.GetFullPath(f).TrimEnd(Path.DirectorySeparatorChar))
                    .Distinct();
            }
        }

        public IEnumerable<Tuple<Type, Assembly>> GetAssemblyTypes<T>(string filePattern)
        {
            var found = new List<Tuple<Type, Assembly>>();
            var files = Folders.SelectMany(f => Directory.GetFiles(f, filePattern)).Distinct(StringComparer.OrdinalIgnoreCase);

            foreach (string file in files)
            {
                Assembly assembly;
                Type[] types;
                try
                {
                    assembly = Assembly.LoadFrom(file);
                    types = assembly.GetTypes();
                }
                catch (ReflectionTypeLoadException ex)
                {
                    // Types that load are still offered.
                    assembly = null;
                    types = ex.Types.Where(t => t != null).ToArray();
                }
                catch (Exception)
                {
                    continue;
                }

                foreach (Type type in types.Where(t => typeof(T).IsAssignableFrom(t) && t.IsClass && !t.IsAbstract))
                {
                    found.Add(new Tuple<Type, Assembly>(type, assembly ?? type.Assembly));
                }
            }

            return found;
        }
    }
}
