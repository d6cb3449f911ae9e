namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// Represents the options provided to generate a conformance report
    /// </summary>
    /// <seealso cref="DortaTra.WebServer.ExpressWrapper.DataConverters.LorledorDataReportOptions" />
    public class LorledorConformanceReportOptions : LorledorDataReportOptions
    {
        /// <summary>
        /// Gets or sets a value indicating whether [summary only].
        /// </summary>
        /// <value><c>true</c> if [summary only]; otherwise, <c>false</c>.</value>
        public bool SummaryOnly { get; set; }
    }
}
