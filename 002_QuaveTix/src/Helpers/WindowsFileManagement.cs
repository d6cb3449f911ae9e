using System;
using System.IO;
using System.Text.RegularExpressions;
using System.Security;

namespace QuaveTix.Helpers
{
    /// <summary>
    /// This class has methods for managing disk file renaming.
    /// </summary>
    public static class WindowsFileManagement
    {
        /// <summary>
        /// Renames a file in the file system to a unique name by appending "(n)" to the file name, where n is an
        /// incrementing number.
        /// </summary>
        /// <param name="sourceFileName">The full path source file.</param>
        /// <returns>Returns the new full path file name, or the source file name if it does not exist.</returns>
        /// <remarks>
        /// <para>This method is to rename a disk file to an unique name. This is different than creating a temporary
        /// file in that it is a real file on disk with potentially useful content using a name that makes sense rather
        /// than a temporary name that is not deleted after the application finishes. The renamed file is to be
        /// retained on disk, not temporarily.</para>
        /// <para><b>NOTE:</b> This method is not thread safe. Access to disk files should be locked or synchronized
        /// somehow.</para>
        /// </remarks>
        public static string RenameDiskFileToMSUnique(string sourceFileName)
        {
            string uniqueName = string.Empty;    // Filled in below.
            long x = 1;                         // Which number to search for. Start at file (1). If duplicate, (2) etc until a unique name is found.
            if (!File.Exists(sourceFileName))   // If the source file name does not exist, there is noting to do.
                return sourceFileName;
            // Assure the source file name is the full path is known. Use whatever current working/path directory.
            if (!Path.IsPathRooted(sourceFileName))
                sourceFileName = Path.GetFullPath(sourceFileName);
            string filePath = Path.GetDirectoryName(sourceFileName);
            string fileName = Path.GetFileNameWithoutExtension(sourceFileName);
            string suffix = string.Empty;
            string extension = Path.GetExtension(sourceFileName);
            // Matches the first "(digits)" group anywhere in the name, so "Run(3)b" counts as
            // already numbered with "b" kept as trailing suffix.
            Regex numberedSuffix = new Regex(@"\(\d+\)");
            Match s = numberedSuffix.Match(fileName);
            if (s.Success)
            {
                // Text after the number is kept as a suffix; e.g. "Run(3)b" gives fileName "Run",
                // suffix "b", next try "Run(4)b".
                if (fileName.Length > (s.Index + s.Length))
                {
                    suffix = fileName.Substring(s.Index + s.Length, fileName.Length - s.Index - s.Length);
                    fileName = fileName.Substring(0, s.Index);
                }
                else
                {
                    // The number ends the name; "Run(3)" is trimmed to "Run" and tried again as
                    // "Run(4)".
                    fileName = fileName.Substring(0, fileName.Length - s.Length);
                }
                // Continues from the existing number plus one; a value too large for Int64 throws
                // OverflowException here.
                x = Convert.ToInt64(s.Value.Substring(1, s.Length - 2)) + 1;
            }
            
            do
            {
                if(s.Success)
                {
                    if (suffix.Length > 0)
                    {
                        uniqueName = Path.Combine(filePath, string.Format("{0}({1}){2}{3}", fileName, x++, suffix, extension));
                    }
                    else
                    {
                        uniqueName = Path.Combine(filePath, string.Format("{0}({1}){2}", fileName, x++, extension));
                    }
                }
                else
                {
                    // An unnumbered name gets a space before the number, e.g. "Log.txt" becomes
                    // "Log (1).txt", then "Log (2).txt"; already numbered names keep no added
                    // space.
                    uniqueName = Path.Combine(filePath, string.Format("{0} ({1}){2}", fileName, x++, extension));
                }
            } while (File.Exists(uniqueName));  // Keep trying different numbers until a unique one is found.
            return uniqueName;
        }
    }
}
