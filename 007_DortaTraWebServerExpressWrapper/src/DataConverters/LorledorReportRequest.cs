namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// Information regarding an active report request
    /// </summary>
    public class LorledorReportRequest
    {
        /// <summary>
        /// Gets or sets the report options (as a JSON string)
        /// </summary>
        /// <value>The options.</value>
        public string ReportOptions { get; set; }
        
        /// <summary>
        /// Gets or sets the type of the report.
        /// </summary>
        /// <value>The type of the report.</value>
        public LorledorReportTypes ReportType { get; set; }
    }
}
