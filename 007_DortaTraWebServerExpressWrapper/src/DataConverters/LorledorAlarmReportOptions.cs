using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// Represents the options provided to generate an alarm report
    /// </summary>
    /// <seealso cref="DortaTra.WebServer.ExpressWrapper.DataConverters.LorledorDataReportOptions" />
    public class LorledorAlarmReportOptions : LorledorDataReportOptions
    {
    }
}
