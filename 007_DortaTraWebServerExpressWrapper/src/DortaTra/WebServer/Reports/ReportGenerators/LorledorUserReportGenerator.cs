/*
 * Produces the user report by wrapping a new LorledorUsers document in an InstanceReportSource,
 * with User as its report type.
 */
using DortaTra.Database;
using Telerik.Reporting;

namespace DortaTra.WebServer.Reports.ReportGenerators
{
    internal class LorledorUserReportGenerator : LorledorReportGenerator
    {
        public LorledorUserReportGenerator(string reportPath) : base(reportPath)
        {
        }

        public override ExpressWrapper.DataConverters.LorledorReportTypes ReportType =>
            ExpressWrapper.DataConverters.LorledorReportTypes.User;

        /// <summary>
        /// The options string is ignored, and each call builds a fresh LorledorUsers instance.
        /// </summary>
        public override ReportSource GenerateReport(string options)
        {
            return new InstanceReportSource()
            {
                ReportDocument = new LorledorUsers()
            };
        }
    }
}
