using System;
using System.Collections.Generic;
using DataUtility;
using Newtonsoft.Json;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// One stored data point of a data set
    /// </summary>
    public class LorledorHistoricRecord
    {
        public int Id { get; set; }

        [JsonConverter(typeof(JSONDateConverter))]
        public DateTime Timestamp { get; set; }

        public double Value { get; set; }
    }

    /// <summary>
    /// Options of GetHistoricData: the data set, the time range (an open end reaches one hour past
    /// now) and the page
    /// </summary>
    public class LorledorHistoricDataOptions
    {
        public int Id { get; set; }

        public DateTime StartDateTime { get; set; }

        public DateTime? EndDateTime { get; set; }

        public LorledorHistoricDataPage Page { get; set; }
    }

    public class LorledorHistoricDataPage
    {
        public int Skip { get; set; }

        public int Take { get; set; }
    }

    /// <summary>
    /// One page of records and the count of all records in the range
    /// </summary>
    public class LorledorHistoricDataResult
    {
        public IEnumerable<LorledorHistoricRecord> Records { get; set; }

        public int Count { get; set; }
    }
}
