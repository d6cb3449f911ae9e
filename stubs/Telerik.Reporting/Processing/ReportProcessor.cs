// Stands in for ReportProcessor of Telerik Reporting: processes a report source (parameter values
// onto the report, the data source read, a report book's reports in order with its table of
// contents) into text lines and renders them as a plain PDF document (Courier, A4 pages). "PDF" is
// the one format.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;

namespace Telerik.Reporting.Processing
{
    public class RenderingResult
    {
        public byte[] DocumentBytes { get; set; }

        public string DocumentName { get; set; }

        public string Extension { get; set; }

        public string MimeType { get; set; }
    }

    public class ReportProcessor
    {
        private const int LinesPerPage = 64;
        private const int CharsPerLine = 110;
        private const string PageBreak = "\f";

        /// <summary>
        /// deviceInfo is ignored here; Telerik Reporting reads rendering settings for the format
        /// from it.
        /// </summary>
        public RenderingResult RenderReport(string format, ReportSource reportSource, Hashtable deviceInfo)
        {
            if (!string.Equals(format, "PDF", StringComparison.OrdinalIgnoreCase))
                throw new NotSupportedException("Rendering format not supported: " + format);

            var document = GetDocument(reportSource);
            var lines = new List<string>();
            ProcessSource(reportSource, lines);
            return new RenderingResult
            {
                DocumentBytes = WritePdf(lines),
                DocumentName = document.DocumentName ?? document.GetType().Name,
                Extension = "pdf",
                MimeType = "application/pdf"
            };
        }

        /// <summary>
        /// Only an InstanceReportSource is accepted here; Telerik Reporting also renders type, URI
        /// and XML report sources.
        /// </summary>
        private static IReportDocument GetDocument(ReportSource reportSource)
        {
            var document = (reportSource as InstanceReportSource)?.ReportDocument;
            if (document == null)
                throw new NotSupportedException("Only an InstanceReportSource with a document can be rendered.");
            return document;
        }

        private static string Title(IReportDocument document)
        {
            return document.DocumentName ?? document.GetType().Name;
        }

        private static void ProcessSource(ReportSource reportSource, List<string> lines)
        {
            var document = GetDocument(reportSource);
            if (document is ReportBook book)
            {
                var contents = new List<string>();
                foreach (var source in book.ReportSources)
                {
                    var bookLines = new List<string>();
                    ProcessSource(source, bookLines);
                    contents.AddRange(bookLines);
                    contents.Add(PageBreak);
                }
                if (book.TocReportSource != null && book.TocPosition == ReportBookTocPosition.Front)
                    AddToc(book, lines);
                lines.AddRange(contents);
                if (book.TocReportSource != null && book.TocPosition == ReportBookTocPosition.Back)
                    AddToc(book, lines);
                return;
            }

            var report = (Report)document;
            foreach (var parameter in reportSource.Parameters)
                report.ReportParameters[parameter.Name].Value = parameter.Value;

            lines.Add(Title(report));
            lines.Add(string.Empty);
            foreach (ReportParameter parameter in report.ReportParameters)
                lines.Add(parameter.Name + ": " + Format(parameter.Value));
            if (report.ReportParameters.Count > 0)
                lines.Add(string.Empty);

            var data = report.DataSource is ObjectDataSource objectData ? objectData.GetData() : report.DataSource as IEnumerable;
            if (data == null || report.DataSource is string)
                return;
            var count = 0;
            foreach (var item in data)
            {
                lines.Add(Flatten(item, report.Columns));
                count++;
            }
            lines.Add(string.Empty);
            lines.Add(count + " rows");
        }

        private static void AddToc(ReportBook book, List<string> lines)
        {
            ProcessSource(book.TocReportSource, lines);
            var number = 1;
            foreach (var source in book.ReportSources)
            {
                var document = GetDocument(source);
                var names = source.Parameters.Select(p => p.Name + ": " + Format(p.Value));
                lines.Add($"{number++}. {Title(document)} ({string.Join(", ", names)})");
            }
            lines.Add(PageBreak);
        }

        private static bool IsPlain(object value)
        {
            return value == null || value is string || value is IFormattable || value is bool;
        }

        private static string Format(object value)
        {
            if (value is IFormattable formattable)
                return formattable.ToString(null, CultureInfo.InvariantCulture);
            if (value is IEnumerable list && !(value is string))
                return string.Join(", ", list.Cast<object>().Select(Format));
            return value?.ToString() ?? string.Empty;
        }

        /// <summary>
        /// One line per data item: its public properties (the report's columns when it names some)
        /// as name=value, those of a nested object as name.inner=value; a property that throws is
        /// left out.
        /// </summary>
        private static string Flatten(object item, List<string> columns, string prefix = "", int depth = 0)
        {
            if (IsPlain(item) || item is IEnumerable)
                return prefix + Format(item);

            var parts = new List<string>();
            var properties = item.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.GetIndexParameters().Length == 0 && (depth > 0 || columns.Count == 0 || columns.Contains(p.Name)))
                .OrderBy(p => depth > 0 ? 0 : columns.IndexOf(p.Name));
            foreach (var property in properties)
            {
                object value;
                try
                {
                    value = property.GetValue(item);
                }
                catch (Exception)
                {
                    continue;
                }
                if (IsPlain(value) || value is IEnumerable || depth > 0)
                    parts.Add(prefix + property.Name + "=" + Format(value));
                else
                    parts.Add(Flatten(value, columns, prefix + property.Name + ".", depth + 1));
            }
            return string.Join("; ", parts);
        }

        /// <summary>
        /// Pages hold at most 64 lines of at most 110 characters. A longer line wraps, so a
        /// 250-character line takes 110, 110 and 30. A page-break line ends the current page unless
        /// that page is empty, and empty input still gives one blank page.
        /// </summary>
        private static IEnumerable<List<string>> Paginate(List<string> lines)
        {
            var page = new List<string>();
            foreach (var line in lines)
            {
                if (line == PageBreak)
                {
                    if (page.Count > 0)
                        yield return page;
                    page = new List<string>();
                    continue;
                }
                var rest = line;
                do
                {
                    if (page.Count == LinesPerPage)
                    {
                        yield return page;
                        page = new List<string>();
                    }
                    var take = Math.Min(CharsPerLine, rest.Length);
                    page.Add(rest.Substring(0, take));
                    rest = rest.Substring(take);
                } while (rest.Length > 0);
            }
            if (page.Count > 0 || lines.Count == 0)
                yield return page;
        }

        /// <summary>
        /// Parentheses and backslashes are escaped for a PDF string, and characters below 32 or
        /// above 255 become '?', since the Courier font is written with WinAnsi encoding.
        /// </summary>
        private static string Escape(string text)
        {
            var builder = new StringBuilder();
            foreach (var c in text)
            {
                if (c == '(' || c == ')' || c == '\\')
                    builder.Append('\\').Append(c);
                else if (c < 32 || c > 255)
                    builder.Append('?');
                else
                    builder.Append(c);
            }
            return builder.ToString();
        }

        /// <summary>
        /// Objects: 1 catalog, 2 page tree, 3 font, then a page and its content stream for each page.
        /// </summary>
        private static byte[] WritePdf(List<string> lines)
        {
            var pages = Paginate(lines).ToList();
            var latin1 = Encoding.GetEncoding(28591);
            var output = new MemoryStream();
            var offsets = new List<long>();

            void Write(string text)
            {
                var bytes = latin1.GetBytes(text);
                output.Write(bytes, 0, bytes.Length);
            }

            void Object(string body)
            {
                offsets.Add(output.Position);
                Write($"{offsets.Count} 0 obj\n{body}\nendobj\n");
            }

            Write("%PDF-1.4\n");
            Object("<< /Type /Catalog /Pages 2 0 R >>");
            // Page i is object 4 + 2i and its content stream is 5 + 2i, so the second page (i = 1)
            // is object 6 with content 7.
            var kids = string.Join(" ", Enumerable.Range(0, pages.Count).Select(i => $"{4 + 2 * i} 0 R"));
            Object($"<< /Type /Pages /Kids [{kids}] /Count {pages.Count} >>");
            Object("<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>");
            for (var i = 0; i < pages.Count; i++)
            {
                Object($"<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents {5 + 2 * i} 0 R >>");
                var content = new StringBuilder("BT\n/F1 8 Tf\n12 TL\n30 800 Td\n");
                foreach (var line in pages[i])
                    content.Append('(').Append(Escape(line)).Append(") '\n");
                content.Append("ET");
                var stream = content.ToString();
                Object($"<< /Length {latin1.GetByteCount(stream)} >>\nstream\n{stream}\nendstream");
            }
            var xref = output.Position;
            Write($"xref\n0 {offsets.Count + 1}\n0000000000 65535 f \n");
            foreach (var offset in offsets)
                Write($"{offset:D10} 00000 n \n");
            Write($"trailer\n<< /Size {offsets.Count + 1} /Root 1 0 R >>\nstartxref\n{xref}\n%%EOF\n");
            return output.ToArray();
        }
    }
}
