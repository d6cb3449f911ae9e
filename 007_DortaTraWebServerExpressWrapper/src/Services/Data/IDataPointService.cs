/*
 * Declares the data point queries: alarm report counts and filtered alarm data sets, channel
 * record summaries over a date range, and paged current data points with a matching count. Each
 * list and count query takes optional location ID and data type name filters. Three predicates
 * classify a single CurrentData record.
 */
using System.Collections.Generic;
using DortaTra.Database;
using DortaTra.Database.DataSets;
using DortaTra.Reports.Models;
using System;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Data
{
	public interface IDataPointService
	{
		int GetAlarmReportCount(DateTime? start = null, DateTime? end = null, int[] locations = null,
			string[] dataTypes = null);

		IEnumerable<CurrentData> GetFilteredAlarmDataSets(DateTime? start = null, DateTime? end = null,
			int[] locations = null, string[] dataTypes = null);

		/// <summary>
		/// Unlike the other queries, start and end are required here rather than nullable.
		/// </summary>
		IEnumerable<ChannelRecordSummary> GetChannelRecordSummaries(DateTime start, DateTime end,
			int[] locations = null, string[] dataTypes = null);

		/// <summary>
		///     Retrieves a page of the current data points.
		/// </summary>
		/// <param name="page">The page number to retrieve</param>
		/// <param name="pageSize">The number of items to retrieve</param>
		List<LorledorNewData> GetCurrentDataPoints(int? page = null, int? pageSize = null, int[] locations = null,
			string[] dataTypes = null);

		int GetCurrentDataPointCount(int[] locations = null, string[] dataTypes = null);
		bool IsVirtual(CurrentData data);
		bool IsParticle(CurrentData data);
		bool DataTypeIsEnabled(CurrentData data);
	}
}
