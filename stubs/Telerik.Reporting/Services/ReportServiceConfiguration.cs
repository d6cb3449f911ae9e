// Stands in for the report service configuration of Telerik Reporting: the resolver that turns a
// report name into a report source, the storage for rendered documents, and the host's settings.
using Telerik.Reporting.Cache.Interfaces;

namespace Telerik.Reporting.Services
{
    /// <summary>
    /// Turns the report string a client sends into a report source; null when it names no report.
    /// </summary>
    public interface IReportResolver
    {
        ReportSource Resolve(string report);
    }

    public class ReportServiceConfiguration
    {
        public int ClientSessionTimeout { get; set; }

        public string HostAppId { get; set; }

        public IReportResolver ReportResolver { get; set; }

        public int ReportSharingTimeout { get; set; }

        public IStorage Storage { get; set; }
    }
}
