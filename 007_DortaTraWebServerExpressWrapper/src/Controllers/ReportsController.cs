using System.IO;
using DortaTra.WebServer;
using DortaTra.WebServer.ExpressWrapper;
using DortaTra.WebServer.Reports;
using DortaTra.WebServer.ExpressWrapper.Services.Log;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Hosting;
using Telerik.Reporting;
using Telerik.Reporting.Cache.File;
using Telerik.Reporting.Processing;
using Telerik.Reporting.Services;
using Telerik.Reporting.Services.AspNetCore;
using Telerik.Reporting.Cache.Interfaces;

namespace DortaTra.WebServer.ExpressWrapper.Controllers
{
    /// <summary>
    /// Serves stored reports through the Telerik report service, resolving report names against the
    /// Reports folder under the web root. Its actions are under api/reports.
    /// </summary>
    [Route("api/reports")]
    public class ReportsController : ReportsControllerBase
    {
        readonly ExpressWrapper expressWrapper;
        public ReportsController(IHostingEnvironment environment)
        {
            // Reads the static wrapper set by DortaTraWebServer.Init, so this controller must
            // not be built before Init has run.
            expressWrapper = DortaTraWebServer.express;
            string reportsPath = Path.Combine(environment.WebRootPath, "Reports");
            var reportResolver = new LorledorReportResolver(reportsPath, expressWrapper);
            
            // Reports are cached in file storage, and both timeouts are set to one.
            this.ReportServiceConfiguration = new ReportServiceConfiguration
            {
                HostAppId       = "DortaTra 8",
                Storage         = new FileStorage(),
                ReportResolver  = reportResolver,
                ReportSharingTimeout = 1,
                ClientSessionTimeout = 1
            };
        }
    }
}
