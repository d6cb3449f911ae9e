using DortaTra.WebServer.ExpressWrapper.DataConverters;
using Telerik.Reporting;

namespace DortaTra.WebServer.Reports
{
    /// <summary>
    /// Base of the report generators; each makes the reports of one report type from the options
    /// (a JSON string) of a request.
    /// </summary>
    public abstract class LorledorReportGenerator
    {
        protected LorledorReportGenerator(string reportPath)
        {
            ReportPath = reportPath;
        }

        /// <summary>
        /// The folder of the report files under the web root
        /// </summary>
        public string ReportPath { get; }

        public abstract LorledorReportTypes ReportType { get; }

        public abstract ReportSource GenerateReport(string options);
    }
}
