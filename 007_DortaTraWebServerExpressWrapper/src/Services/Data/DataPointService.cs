using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using DortaTra.WebServer.ExpressWrapper.Services.Configuration;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.Reports.Models;
using DortaTra.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Alarming;
using DortaTra.Database.Extensions;
using DortaTra.Core;

namespace DortaTra.WebServer.ExpressWrapper.Services.Data
{
    /// <summary>
    /// DataPoint Service Class
    /// </summary>
    public class DataPointService : IDataPointService
    {
        /// <summary>
        /// Protected variable for the configuration service
        /// </summary>
        protected IConfigurationService configService;

        /// <summary>
        /// Protected variable for the database service
        /// </summary>
        protected DatabaseConnection dbService;

        /// <summary>
        /// Public Constructor
        /// </summary>
        public DataPointService(IConfigurationService configService, DatabaseConnection expressDB)
        {
            //Setup
            this.configService = configService;
            this.dbService = expressDB;
        }

        /// <summary>
        /// Get current data points
        /// </summary>
        /// <param name="page">Optional parameter specifying which result page to return, starting at 1</param>
        /// <param name="pageSize">Optional parameter specifying the number of records in a result page</param>
        /// <param name="locations">Optional parameter specifying the locations to return data points for</param>
        /// <param name="dataTypes">Optional parameter specifying the data types to return data points for</param>
        /// <returns>Returns a sublist of current data points depending on parameters provided</returns>
        public List<LorledorNewData> GetCurrentDataPoints(int? page = null, int? pageSize = null, int[] locations = null, string[] dataTypes = null)
        {            
            // Location and data type filters are applied first, and paging is applied after them,
            // so page numbers count only records that passed the filters.
            var filteredData = this.GetFilteredCurrentDataPoints(locations, dataTypes);
            
            //Paging functionality
            if (page.HasValue && pageSize.HasValue)
            {                
                // Paging happens only when both page and pageSize are given, and page 1 is the
                // first page. For example, page 3 with pageSize 20 skips 40 records and takes the
                // next 20. A page of 0 gives a negative skip, which Skip treats as no skip.
                filteredData = filteredData.Skip((page.Value - 1) * pageSize.Value).Take(pageSize.Value);
            }

            // The query is deferred, so the filters and the configuration lookups run when this
            // ToList is reached.
            return filteredData.Select(data => new LorledorNewData(data)).ToList();
        }

        /// <summary>
        /// Get the count of alarms across the entire range based on the parameters provided
        /// </summary>
        /// <param name="start">Optional parameter specifying the start for counting alarms</param>
        /// <param name="end">Optional parameter specifying the end for counting alarms</param>
        /// <param name="locations">Optional parameter specifying the list of locations to filter by</param>
        /// <param name="dataTypes">Optional parameter specifying the list of data types to filter by</param>
        /// <returns>Returns the filtered number of alarms as an int</returns>
        public int GetAlarmReportCount(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
        {
            // One alarm report entry is counted per distinct pair of location and data type
            // string. Several data sets that share the same pair are counted once.
            return this.GetFilteredAlarmDataSets(start, end, locations, dataTypes).GroupBy(data => new { Location = data.Config.LocationID, DataType = data.Config.DataType.TypeString }).Count();
        }

        /// <summary>
        /// Gets a summary of all the channel -> record summary analogues between the start and end date
        /// </summary>
        /// <param name="start">DateTime indicating the beginning of returned channel records</param>
        /// <param name="end">DateTime indicating the end of returned channel records</param>
        /// <param name="locations">Optional parameter detailing which locations to pull records from</param>
        /// <param name="dataTypes">Optional parameter detailing which data types to pull records from</param>
        /// <returns>Returns a list of Channel / Record count details as an object matching the query parameters</returns>
        public IEnumerable<ChannelRecordSummary> GetChannelRecordSummaries(DateTime start, DateTime end, int[] locations = null, string[] dataTypes = null)
        {
            // The query text is built by concatenation because the location and data type filters
            // are optional and vary in length.
            var results = new List<ChannelRecordSummary>();
            var query = new StringBuilder(1024);
            // A null array and an empty array are treated the same, and in both cases that filter
            // is left out.
            var useLocations = locations != null && locations.Length > 0;
            var useDataTypes = dataTypes != null && dataTypes.Length > 0;
            query.AppendLine("Select ds.location_id, dp.data_set_id, ds.data_type, count(*) as records");
            query.AppendLine("From data_point dp, data_set ds");
            query.AppendLine("Where dp.data_set_id = ds.id");
            query.Append("AND dp.date_time >= ");
            // Both bounds are inclusive. Dates are written in the form produced by the
            // connection's own converter.
            query.AppendLine(this.dbService.Convert.DateTimeToSql(start));
            query.Append("AND dp.date_time <= ");
            query.AppendLine(this.dbService.Convert.DateTimeToSql(end));

            if (useLocations)
            {
                query.Append("AND ds.location_id IN(");
                // Locations are ints, so joining them cannot put quotes or other SQL text into the
                // IN list.
                query.Append(string.Join(",", locations));
                query.AppendLine(")");
            }

            if (useDataTypes)
            {
                query.Append("AND ds.data_type IN('");
                // Each data type is quoted, and every single quote inside it is doubled. A null
                // entry becomes an empty string, so Replace is never called on null.
                query.Append(string.Join("','", dataTypes.Select(type => (type ?? "").Replace("'", "''"))));
                query.AppendLine("')");
            }

            // Rows are grouped per data set. This keeps data_type single-valued for each group,
            // since a data set row carries one data type.
            query.AppendLine("Group By ds.Location_Id, ds.id");
            // Rows are ordered by location and then by data type, so report pages list channels
            // grouped by location.
            query.AppendLine("Order By ds.Location_Id, ds.data_type");

            using (var reader = this.dbService.SqlSelect(query.ToString()))
            {
                // A null reader is handled as an empty result instead of an error.
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        var channelRecord = new ChannelRecordSummary()
                        {
                            Location = reader.GetInt32(0),
                            DataSetId = reader.GetInt32(1),
                            DataType = reader.IsDBNull(2) ? "" : reader.GetString(2),
                            TotalRecords = reader.GetInt32(3)
                        };

                        results.Add(channelRecord);
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Get the count of all current data points
        /// </summary>
        /// <param name="locations">Optional array of locations as ints provided to filter the counting of data points</param>
        /// <param name="dataTypes">Optional array of strings of data types provided to filter the counting of data points</param>
        /// <returns>Returns the total amount of data points as a whole int</returns>
        public int GetCurrentDataPointCount(int[] locations = null, string[] dataTypes = null)
        {
            // The count is taken over the same filter as GetCurrentDataPoints, so it matches the
            // total of all pages. Each record is converted to LorledorNewData before counting, so the
            // conversion runs for every record.
            return this.GetFilteredCurrentDataPoints(locations, dataTypes).Select(data => new LorledorNewData(data)).Count();
        }

        /// <summary>
        /// Tests whether the current data point is a virtual data point
        /// </summary>
        /// <param name="data">DortaTra.Database.DataSets.CurrentData data record for the particular data type of the instrument</param>
        /// <returns>Returns boolean of whether or not the data point is virtual</returns>
        public bool IsVirtual(CurrentData data)
        {
            return (data.Config.IsVirtual());
        }

        /// <summary>
        /// Tests whether the current data point is a particle channel
        /// </summary>
        /// <param name="data">DortaTra.Database.DataSets.CurrentData data record for the particular data type of the instrument</param>
        /// <returns>Returns boolean of whether or not the data point is a particle channel</returns>
        public bool IsParticle(CurrentData data)
        {
            return (data.Config.DataType.IsParticle());
        }
        
        /// <summary>
        /// Test whether the current data type is enabled for collection.<br/>
        /// If the data type is not one of the particle count types, it will always return as <i>true</i> for enabled
        /// </summary>
        /// <param name="data">DortaTra.Database.DataSets.CurrentData data record for the particular data type of the instrument</param>
        /// <returns>Returns boolean of whether or not the data type is enabled</returns>
        public bool DataTypeIsEnabled(CurrentData data)
        {
            //Load configuration
            var config = this.configService.GetSystemConfiguration();
            var isEnabled = true;

            // The order of these checks matters, because a type may match more than one check. The
            // more specific particle kinds are tested first, and the general particle count check
            // comes last, so it only catches cumulative counts.
            if (data.Config.DataType.IsDifferentialParticleCount())
            {
                isEnabled = config.DifferentialCountsEnable;
            }
            else if (data.Config.DataType.IsIAQMassConcentration())
            {
                isEnabled = config.IAQCountsEnable;
            }
            else if (data.Config.DataType.IsNormalizedParticleCount())
            {
                isEnabled = config.NormalizedCountsEnable;
            }
            else if (data.Config.DataType.IsSummationParticleCount())
            {
                isEnabled = config.SummationCountsEnable;
            }
            else if (data.Config.DataType.IsParticleCount())
            {
                isEnabled = config.CumulativeCountsEnable;
            }

            // Any type that is not a particle kind is always enabled.
            return isEnabled;
        }

        /// <summary>
        /// Get a filtered set of data sets that have data points in the given range
        /// </summary>
        /// <param name="start">Optional parameter specifying the beginning of the alarms filter</param>
        /// <param name="end">Optional parameter specifying the ending of the alarms filter</param>
        /// <param name="locations">Optional parameter specifying the locations to filter by</param>
        /// <param name="dataTypes">Optional parameter specifying the data types to filter by</param>
        /// <returns>Returns a filtered IEmumerable of DortaTra.Database.DataSets.CurrentData</returns>
        public IEnumerable<CurrentData> GetFilteredAlarmDataSets(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
        {
            var dataSetIds = new List<int>();

            // The start and end values are optional. A missing date leaves that bound out of the
            // query, so the range is open on that side.
            var cmd = $@"select data_set_id from
                (select distinct(data_set_id) as data_set_id
                from data_point
                where 1 = 1
                {(start.HasValue ? "and date_time >= " + this.dbService.Convert.DateTimeToSql(start.Value) : "")}
                {(end.HasValue ? "and date_time <= " + this.dbService.Convert.DateTimeToSql(end.Value) : "")})
                order by data_set_id";

            using (var reader = this.dbService.SqlSelect(cmd))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        dataSetIds.Add(reader.GetInt32(0));
                    }
                }
            }

            // Data sets whose type is turned off in the system configuration are excluded before
            // any other filter is applied.
            var filteredAlarmData = DataSetServices.CurrentData.Where(data => DataTypeIsEnabled(data));

            if (dataSetIds != null)
            {
                // Only data sets that have at least one data point inside the date range are kept.
                // If the range holds no points, the result is empty.
                filteredAlarmData = filteredAlarmData.Where(data => dataSetIds.Contains(data.Config.DataSetID));
            }

            if (locations != null && locations.Length > 0)
            {
                filteredAlarmData = filteredAlarmData.Where(data => locations.Contains(data.Config.LocationID));
            }

            if (dataTypes != null && dataTypes.Length > 0)
            {
                // Data type matching is exact and case-sensitive against TypeString.
                filteredAlarmData = filteredAlarmData.Where(data => dataTypes.Contains(data.Config.DataType.TypeString));
            }

            return filteredAlarmData;
        }


        /// <summary>
        /// Get a filtered set of all current points
        /// </summary>
        /// <param name="locations">Optional parameter provided to filter by location</param>
        /// <param name="dataTypes">Optional parameter provided to filter by data type</param>
        /// <returns>Returns a filtered IEmumerable of DortaTra.Database.DataSets.CurrentData</returns>
        protected IEnumerable<CurrentData> GetFilteredCurrentDataPoints(int[] locations = null, string[] dataTypes = null)
        {
            // Channels whose collection type is the "none" value are never listed.
            var filteredData = DataSetServices.CurrentData.Where(data => data.DataCollectionType.Name != Strings.DataCollectionTypeNone && DataTypeIsEnabled(data));

            if (locations != null && locations.Length > 0)
            {
                filteredData = filteredData.Where(data => locations.Contains(data.Config.LocationID));
            }

            if (dataTypes != null && dataTypes.Length > 0)
            {
                filteredData = filteredData.Where(data => dataTypes.Contains(data.Config.DataType.TypeString));
            }

            return filteredData;
        }
    }
}
