using System.Collections.Generic;
using System.Linq;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.WebServer.Reports.ReportGenerators;
using Newtonsoft.Json;
using Telerik.Reporting;
using Telerik.Reporting.Services;

namespace DortaTra.WebServer.Reports
{
    /// <summary>
    /// Resolves the report string of a client, a LorledorReportRequest as JSON, to the report
    /// made by the generator of its report type; null for a type without a generator.
    /// </summary>
    public class LorledorReportResolver : IReportResolver
    {
        private readonly List<LorledorReportGenerator> generators;

        public LorledorReportResolver(string reportPath, ExpressWrapper.ExpressWrapper expressWrapper)
        {
            generators = new List<LorledorReportGenerator>
            {
                new LorledorUserReportGenerator(reportPath),
                new LorledorConformanceReportGenerator(reportPath, expressWrapper)
            };
        }

        public ReportSource Resolve(string report)
        {
            LorledorReportRequest request = JsonConvert.DeserializeObject<LorledorReportRequest>(report);
            LorledorReportGenerator generator = generators.FirstOrDefault(g => g.ReportType == request.ReportType);
            return generator?.GenerateReport(request.ReportOptions);
        }
    }
}
