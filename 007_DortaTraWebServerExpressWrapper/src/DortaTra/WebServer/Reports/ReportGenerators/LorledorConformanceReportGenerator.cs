/*
 * Builds conformance reports on the historic-data generator base by supplying its report type, a
 * limit of four channels per report, the report name, option decoding and the two report builders.
 * Each single report reads its rows from GetHistoricDataRecordsWithStatus, filtered by one
 * location, one data type group and the date range. A contents report always comes with them.
 */
using System.Collections.Generic;
using DortaTra.ReportingData.DataAccess;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using Newtonsoft.Json;
using Telerik.Reporting;

namespace DortaTra.WebServer.Reports.ReportGenerators
{
    /// <summary>
    /// Conformance report: the stored records with their alarm status, one report per location and
    /// group of up to four data types.
    /// </summary>
    internal class LorledorConformanceReportGenerator : LorledorReportGeneratorHistoricData
    {
        public LorledorConformanceReportGenerator(string reportPath, ExpressWrapper.ExpressWrapper expressWrapper) : base(reportPath, expressWrapper)
        {
        }

        public override LorledorReportTypes ReportType => LorledorReportTypes.Conformance;

        /// <summary>
        /// The four channel columns in CreateSingleReport match this limit.
        /// </summary>
        protected override int MaxChannelsPerReport => 4;

        protected override string ReportName => "Conformance Report";

        protected override ReportSource CreateSingleReport(LorledorDataReportOptions reportOptions, int location, List<string> dataTypeGroup)
        {
            // The data type group goes to the data source as one PrintList string, not as a list.
            Report report = new Report
            {
                DocumentName = $"{ReportName} - Location {location}",
                Columns = { "TimeStamp", "channel1", "channel2", "channel3", "channel4" },
                DataSource = new ObjectDataSource
                {
                    DataSource = typeof(DortaTraDatabase),
                    DataMember = nameof(DortaTraDatabase.GetHistoricDataRecordsWithStatus),
                    Parameters =
                    {
                        { "location", location },
                        { "dataTypes", PrintList(dataTypeGroup) },
                        { "startDate", reportOptions.StartDate },
                        { "endDate", reportOptions.EndDate }
                    }
                }
            };
            // These report parameters are set on the source, apart from the data source parameters
            // above, so the location and group are given in both places.
            ReportSource source = new InstanceReportSource { ReportDocument = report };
            source.Parameters.Add("Location", location);
            source.Parameters.Add("DataTypes", PrintList(dataTypeGroup));
            AddDatesToReport(reportOptions, source);
            return source;
        }

        protected override ReportSource CreateTocReport(LorledorDataReportOptions reportOptions)
        {
            // The contents report has no data source and carries only parameters: all locations,
            // all data types and the dates.
            ReportSource source = new InstanceReportSource { ReportDocument = new Report { DocumentName = $"{ReportName} - Contents" } };
            source.Parameters.Add("Locations", PrintList(reportOptions.Locations));
            source.Parameters.Add("DataTypes", PrintList(reportOptions.DataTypes));
            AddDatesToReport(reportOptions, source);
            return source;
        }

        protected override LorledorDataReportOptions DecodeOptions(string options)
        {
            // The JSON becomes the conformance options type, returned as its base options type.
            return JsonConvert.DeserializeObject<LorledorConformanceReportOptions>(options);
        }

        protected override bool IncludeToc(LorledorDataReportOptions reportOptions)
        {
            // The contents report is included whatever the options hold.
            return true;
        }
    }
}
