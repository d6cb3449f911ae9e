// Stands in for ReportsControllerBase of Telerik Reporting's ASP.NET Core service: under the route
// of the deriving controller, POST documents {report, format} resolves the report through the
// configured resolver, renders it and keeps it in the configured storage; GET documents/{id}
// returns the stored document.
using System;
using Microsoft.AspNetCore.Mvc;
using Telerik.Reporting.Processing;

namespace Telerik.Reporting.Services.AspNetCore
{
    public class DocumentRequest
    {
        public string Format { get; set; } = "PDF";

        public string Report { get; set; }
    }

    public abstract class ReportsControllerBase : Controller
    {
        public ReportServiceConfiguration ReportServiceConfiguration { get; set; }

        [HttpPost("documents")]
        public IActionResult CreateDocument([FromBody] DocumentRequest request)
        {
            var source = request?.Report == null ? null : ReportServiceConfiguration.ReportResolver.Resolve(request.Report);
            if (source == null)
                return NotFound("Report not found.");

            RenderingResult result;
            try
            {
                result = new ReportProcessor().RenderReport(request.Format, source, null);
            }
            catch (NotSupportedException ex)
            {
                return BadRequest(ex.Message);
            }
            var documentId = Guid.NewGuid().ToString("N");
            ReportServiceConfiguration.Storage.SetBytes(documentId, result.DocumentBytes);
            return Json(new { documentId, documentName = result.DocumentName });
        }

        [HttpGet("documents/{documentId}")]
        public IActionResult GetDocument(string documentId)
        {
            var bytes = ReportServiceConfiguration.Storage.GetBytes(documentId);
            if (bytes == null)
                return NotFound("Document not found.");
            return File(bytes, "application/pdf", documentId + ".pdf");
        }
    }
}
