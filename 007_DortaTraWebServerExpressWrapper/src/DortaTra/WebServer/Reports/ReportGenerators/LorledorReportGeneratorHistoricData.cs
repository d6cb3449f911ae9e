/*
 * Builds a multi-part historic data report. The subclass decodes the options, empty location or
 * data type lists are filled from the alarm filters, and alarm data sets in the date range are
 * grouped by location. For each requested location with data, the matching data types are split
 * into chunks of MaxChannelsPerReport, and the subclass creates one report per chunk in a single
 * ReportBook. A table of contents is put in front when there is more than one report and the
 * subclass asks for it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DortaTra.WebServer.ExpressWrapper;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using Telerik.Reporting;

namespace DortaTra.WebServer.Reports.ReportGenerators
{
    abstract class LorledorReportGeneratorHistoricData : LorledorReportGenerator
    {
        protected LorledorReportGeneratorHistoricData(string reportPath, ExpressWrapper.ExpressWrapper expressWrapper) : base(reportPath)
        {
            ExpressWrapper = expressWrapper;
        }

        public ExpressWrapper.ExpressWrapper ExpressWrapper { get; }

        public override ReportSource GenerateReport(string options)
        {
            try
            {
                ReportBook reportBook = new ReportBook();

                // The decoded options are changed below when a list is empty, so the filled lists
                // are what CreateSingleReport and CreateTocReport receive.
                LorledorDataReportOptions  reportOptions = DecodeOptions(options);

                List<LorledorAlarmFilterData> alarmFilters = ExpressWrapper.GetAlarmFilters().ToList();

                // An empty location list means every location that appears on any alarm filter, in
                // first-seen order.
                if (reportOptions.Locations.Length == 0)
                {
                    reportOptions.Locations = GetAllLocations(alarmFilters);
                }

                if (reportOptions.DataTypes.Length == 0)
                {
                    reportOptions.DataTypes = GetAllDataTypes(alarmFilters);
                }

                // Maps each location ID to the type strings of its returned data sets. A location
                // with no data sets has no key, so the loop below skips it and it gets no report.
                Dictionary<int, List<string>> allData = ExpressWrapper
                    .GetFilteredAlarmDataSets(reportOptions.StartDate, reportOptions.EndDate, reportOptions.Locations, reportOptions.DataTypes)
                    .GroupBy(data => data.Config.LocationID)
                    .ToDictionary(dataGroup => dataGroup.Key, dataGroup => dataGroup.Select(data => data.Config.DataType.TypeString).ToList());


                foreach (int location in reportOptions.Locations)
                {
                    if (allData.ContainsKey(location))
                    {
                        List<string> dataTypesWithDataForThisLocation = allData[location];
                        // Keeps the requested data types, in requested order, that have an alarm
                        // filter for this location and at least one data set here. This can be
                        // empty, which gives no chunks and so no reports for the location.
                        List<string> channelsForProcessing 
                            = reportOptions.DataTypes.Where(dataType => 
                                    alarmFilters.FirstOrDefault(x => x.LocationId == location && x.DataType.TypeString == dataType && dataTypesWithDataForThisLocation.Contains(dataType)) != null).ToList();

                        List<List<string>> channelGroups = SplitToSubLists(channelsForProcessing, MaxChannelsPerReport);

                        foreach (List<string> dataTypeGroup in channelGroups)
                        {
                            reportBook.ReportSources.Add(CreateSingleReport(reportOptions, location, dataTypeGroup));
                        }
                    }
                }

                // When there is one report or none, no table of contents is built.
                if ((reportBook.ReportSources.Count > 1) && IncludeToc(reportOptions))
                {
                    ReportSource tocReport = CreateTocReport(reportOptions);
                    reportBook.TocReportSource = tocReport;
                    reportBook.TocPosition = ReportBookTocPosition.Front;
                }

                reportBook.DocumentName = $"{DateTime.Now:s} - {ReportName}";

                return new InstanceReportSource()
                {
                    ReportDocument = reportBook
                };
            }
            catch (Exception)
            {
                // Any failure is replaced by a generic exception whose message names only
                // ReportName.
                throw new Exception("Error Processing " + ReportName);
            }
        }

        protected abstract int MaxChannelsPerReport { get; }

        protected abstract string ReportName { get; }

        protected abstract ReportSource CreateSingleReport(LorledorDataReportOptions reportOptions, int location, List<string> dataTypeGroup);

        protected abstract ReportSource CreateTocReport(LorledorDataReportOptions reportOptions);

        /// <summary>
        /// Chunks in source order by integer-dividing each item's index by groupSize. Five items
        /// with groupSize 2 have indices 0..4 and keys 0,0,1,1,2, giving [a,b],[c,d],[e]. An empty
        /// source gives an empty list, and a groupSize of zero throws DivideByZeroException.
        /// </summary>
        public List<List<string>> SplitToSubLists(List<string> source, int groupSize)
        {
            return source
                .Select((x, i) => new {Index = i, Value = x})
                .GroupBy(x => x.Index / groupSize)
                .Select(x => x.Select(v => v.Value).ToList())
                .ToList();
        }

        /// <summary>
        /// Passes the option dates to the report as its StartDate and EndDate parameters.
        /// </summary>
        protected void AddDatesToReport(LorledorDataReportOptions reportOptions, ReportSource report)
        {
            report.Parameters.Add("StartDate", reportOptions.StartDate);
            report.Parameters.Add("EndDate", reportOptions.EndDate);
        }

        protected string PrintList(IEnumerable<int> list)
        {
            return string.Join(", ", list);
        }

        protected string PrintList(IEnumerable<string> list)
        {
            return string.Join(", ", list);
        }

        protected abstract LorledorDataReportOptions DecodeOptions(string options);

        protected abstract bool IncludeToc(LorledorDataReportOptions reportOptions);

        /// <summary>
        /// Collects type strings in first-seen order from non-virtual filters whose IsVirtual,
        /// DataType and TypeString are all set. A filter is also skipped when its DataType.Name
        /// equals a type string already collected.
        /// </summary>
        private string[] GetAllDataTypes(List<LorledorAlarmFilterData> alarmFilters)
        {
            List<string> dataTypes = new List<string>();

            foreach (LorledorAlarmFilterData filter in alarmFilters)
            {
                if ((filter.IsVirtual != null) && (filter.DataType != null) && (filter.DataType.TypeString != null))
                {
                    if (!filter.IsVirtual.Value)
                    {
                        if (!dataTypes.Contains(filter.DataType.Name) && !dataTypes.Contains(filter.DataType.TypeString))
                        {
                            dataTypes.Add(filter.DataType.TypeString);
                        }
                    }
                }
            }

            return dataTypes.ToArray();
        }

        /// <summary>
        /// Returns distinct non-null LocationIds in first-seen order; for example, filters with IDs
        /// 3, null, 1, 3 give [3, 1].
        /// </summary>
        private int[] GetAllLocations(List<LorledorAlarmFilterData> alarmFilters)
        {
            List<int> locations = new List<int>();

            foreach (LorledorAlarmFilterData filter in alarmFilters)
            {
                if (filter.LocationId != null)
                {
                    if (!locations.Contains(filter.LocationId.Value))
                    {
                        locations.Add(filter.LocationId.Value);
                    }
                }
            }

            return locations.ToArray();
        }
    }
}
