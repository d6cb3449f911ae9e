/*
 * Declares a disposable contract for caching instruments and timestamped device records per
 * location, with date-ranged paged queries, counts, existence checks, batch writes and pruning by
 * date.
 */
using System;
using System.Collections.Generic;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Cache.Instrument.Data
{
    public interface ICacheController : IDisposable
    {
        void DeleteOldData(DateTime date);
        IEnumerable<IInstrument> GetInstruments(int locationNumber);
        /// <summary>
        /// Both date bounds are optional, and paging defaults to page 1 with 100 records per page.
        /// </summary>
        IEnumerable<IDeviceRecord> GetRecords(int location, DateTime? startDate = null, DateTime? endDate = null, bool timeStampDescending = false, int page = 1, int pageSize = 100);
        IDeviceRecord GetRecord(DateTime timestamp, int location);
        bool RecordExists(DateTime timestamp, int location);
        int GetRecordsCount(int location, DateTime? startDate = null, DateTime? endDate = null);
        void RecordDataBatch(object data);
    }
}
