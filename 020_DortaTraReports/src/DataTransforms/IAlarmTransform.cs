/*
 * Declares alarm-log queries that return ReportAlarmLogEntry items for one date or a date range.
 * Each query can be narrowed by location ids and data-type names, and both filters default to
 * null.
 */
using System;
using System.Collections.Generic;
using DortaTra.Database;
using DortaTra.Reports.Models;

namespace DortaTra.Reports.DataTransforms
{
    public interface IAlarmTransform
    {
        /// <summary>
        /// Returns an IEnumerable rather than a List, and DortaTraDatabase.GetAlarmLogEntries sorts
        /// this result by DateTimeAlarmRaised.
        /// </summary>
        IEnumerable<ReportAlarmLogEntry> AlarmLogEntries(DateTime startDate, DateTime endDate,
            int[] locations = null, string[] dataTypes = null);

        List<ReportAlarmLogEntry> GetPreviousAlarmReportEntries(DateTime date,
            int[] locations = null, string[] dataTypes = null);

        List<ReportAlarmLogEntry> GetNextAlarmReportEntries(DateTime date, int[] locations = null,
            string[] dataTypes = null);

        List<ReportAlarmLogEntry> GetAlarmReportEntries(DateTime start, DateTime end, int[] locations = null,
            string[] dataTypes = null);
    }
}
