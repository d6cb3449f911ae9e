using NHibernate;
using NHibernate.Linq;
using System;
using System.Collections.Generic;
using System.Linq;

namespace LORLEDOR.Cache.Instrument.Data
{
    public partial class DataCache
    {
        /// <summary>
        /// Find instruments with their setting, status and channels (with channel settings) loaded,
        /// so they can be read after this cache is disposed
        /// </summary>
        /// <param name="serialNumber">The serial number of the instrument, or null for any</param>
        /// <param name="location">The location of the instrument, or null for any</param>
        /// <returns>The matching instruments</returns>
        private IEnumerable<Instrument> GetFullyLoadedInstruments(string serialNumber, int? location)
        {
            //create the query
            var query = (CurrentSession != null) ? CurrentSession.Query<Instrument>() : CurrentStatelessSession.Query<Instrument>();
            if (serialNumber != null)
            {
                query = query.Where(i => i.SerialNumber == serialNumber);
            }
            if (location != null)
            {
                query = query.Where(i => i.Location == location.Value);
            }

            var instruments = query.ToArray();

            //load the associations while the session is open
            foreach (var instrument in instruments)
            {
                Load(instrument.Setting, s => s.Settings);
                Load(instrument.Status, s => s.Settings);
                NHibernateUtil.Initialize(instrument.Channels);
                foreach (var channel in instrument.Channels)
                {
                    Load(channel.Setting, s => s.Settings);
                }
            }

            return instruments;
        }

        /// <summary>
        /// Find samples with their channel records, settings and status loaded
        /// </summary>
        /// <param name="instrument">The instrument of the samples, or null for any</param>
        /// <param name="exactDate">The exact time of the samples, or null for any</param>
        /// <param name="location">The location of the samples, or null for any</param>
        /// <param name="startDate">The start of the date range, or null</param>
        /// <param name="endDate">The end of the date range, or null</param>
        /// <param name="timeStampDescending">Newest first when true</param>
        /// <param name="page">The page to return, from 1; 0 returns every sample</param>
        /// <param name="pageSize">The number of samples per page</param>
        /// <returns>The samples ordered by the time they were recorded at</returns>
        private IEnumerable<Sample> GetFullyLoadedSamples(Data.Instrument instrument, DateTime? exactDate, int? location, DateTime? startDate = null, DateTime? endDate = null, bool timeStampDescending = false, int page = 0, int pageSize = 100)
        {
            var query = DeviceRecordsQuery(location, startDate, endDate, instrument, exactDate);
            query = timeStampDescending ? query.OrderByDescending(s => s.RecordedAt) : query.OrderBy(s => s.RecordedAt);

            if (page > 0)
            {
                query = query.Skip((page - 1) * pageSize).Take(pageSize);
            }

            var samples = query.ToArray();

            foreach (var sample in samples)
            {
                Load(sample.InstrumentSetting, s => s.Settings);
                Load(sample.InstrumentStatus, s => s.Settings);
                NHibernateUtil.Initialize(sample.ChannelRecords);
                foreach (var channelRecord in sample.ChannelRecords)
                {
                    NHibernateUtil.Initialize(channelRecord.Channel);
                    NHibernateUtil.Initialize(channelRecord.Faults);
                    Load(channelRecord.ChannelSetting, s => s.Settings);
                }
            }

            return samples;
        }

        /// <summary>
        /// Load a setting snapshot with its key/values and their names and values
        /// </summary>
        private static void Load<T, TKeyValue>(T setting, Func<T, IList<TKeyValue>> settings) where T : class where TKeyValue : ISettingKeyValue
        {
            if (setting == null)
            {
                return;
            }

            NHibernateUtil.Initialize(setting);
            NHibernateUtil.Initialize(settings(setting));
            foreach (var keyValue in settings(setting))
            {
                NHibernateUtil.Initialize(keyValue.Name);
                NHibernateUtil.Initialize(keyValue.Value);
            }
        }
    }
}
