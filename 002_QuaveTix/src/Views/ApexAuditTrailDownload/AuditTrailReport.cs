using Telerik.Reporting;

namespace QuaveTix.Views.ApexAuditTrailDownload
{
    /// <summary>
    /// The audit trail of one instrument: a line per entry (time, user, action, description) under
    /// the instrument's serial number and name.
    /// </summary>
    public class AuditTrailReport : Report
    {
        public AuditTrailReport()
        {
            DocumentName = "Audit Trail";
            Columns.AddRange(new[] { "Timestamp", "User", "Action", "Description" });
            ReportParameters["InstrumentSN"].Value = string.Empty;
            ReportParameters["InstrumentName"].Value = string.Empty;
        }
    }
}
