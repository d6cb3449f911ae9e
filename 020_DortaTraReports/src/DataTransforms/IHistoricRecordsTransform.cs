/*
 * Declares historic-record reads: a paged fetch for one dataset id between two times, and a
 * per-location fetch filtered by data-type names.
 */
using System;
using System.Collections.Generic;
using DortaTra.DataStructures;

namespace DortaTra.Reports.DataTransforms
{
    public interface IHistoricRecordsTransform
    {
        IEnumerable<HistoricRecordsTransform.LorledorRecord> GetRecordsSkipPaging(int datasetId, DateTime startDateTime,
            DateTime endDateTime, int pageSize = 100, int skipCount = 0);

        IEnumerable<HistoricRecordsTransform.LorledorDataReportRecord> GetRecords(DateTime startDate, DateTime endDate,
            int location, IEnumerable<string> dataTypes);
    }
}
