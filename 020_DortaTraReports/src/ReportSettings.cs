using System;
using System.Reflection;

namespace DortaTra.Reports
{
    public static class ReportSettings
    {
        #region Members

        public static string CopyrightText()
        {
            // The end year is read from the clock on every call, so the range moves forward each
            // year.
            return $"Copyright © 2006 - {DateTime.Now.Year}, Example Monitoring Co.";
        }

        public static string PoweredByText()
        {
            // Reads the version of the entry assembly, which can be null when there is no managed
            // entry point.
            var iVersion = Assembly.GetEntryAssembly()?.GetName().Version;
            var sVersion = iVersion?.ToString();
            if (iVersion?.Revision == 0)
            {
                sVersion = sVersion.Substring(0, sVersion.Length - 2);
                if (iVersion.Build == 0)
                    sVersion = sVersion.Substring(0, sVersion.Length - 2);
            }

            return $"DortaTra {sVersion}";
        }

        #endregion
    }
}
