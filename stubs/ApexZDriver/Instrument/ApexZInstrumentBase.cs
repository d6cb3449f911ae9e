// Stands in for the ApexZ driver library: what the instrument classes of all firmware generations
// share (the JSON channel, reconnecting, closing, and the generic item commands).
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using ApexZDriver.Communication;
using ApexZDriver.Communication.Concretes;
using Newtonsoft.Json.Linq;
using static ApexZDriver.Communication.Concretes.ApexZAPI_v101;

namespace ApexZDriver.Instrument
{
    public abstract class ApexZInstrumentBase : IApexZInstrumentBase
    {
        protected JsonChannel Channel { get; private set; }
        private Uri address;
        private bool autoReconnect;
        private volatile bool closing;

        public AutoDiscoverResponse InstrumentInfo { get; protected set; }

        internal void Attach(JsonChannel channel, Uri uri, AutoDiscoverResponse info, bool reconnect)
        {
            Channel = channel;
            address = uri;
            autoReconnect = reconnect;
            InstrumentInfo = info;
            channel.OnEvent += HandleEvent;
            channel.OnClosed += HandleClosed;
        }

        /// <summary>
        /// Turns a pushed event into the generation's own typed event.
        /// </summary>
        protected abstract void HandleEvent(string name, JToken data);

        private void HandleClosed()
        {
            if (!autoReconnect || closing)
                return;
            Task.Run(async () =>
            {
                // Retries every two seconds until connected again or closed.
                while (!closing)
                {
                    await Task.Delay(2000).ConfigureAwait(false);
                    var socket = new JsonWebSocket();
                    if (await socket.Connect(address, Channel.DefaultTimeout).ConfigureAwait(false))
                    {
                        if (closing)
                        {
                            await socket.Close(true).ConfigureAwait(false);
                            return;
                        }
                        Channel.Attach(socket);
                        return;
                    }
                }
            });
        }

        public async Task Close(bool forceTerminateConnection = false, bool logout = false, bool throwOnError = false)
        {
            closing = true;
            try
            {
                if (logout)
                    await Channel.Request<bool?>(CommandLogout, null, null, throwOnError).ConfigureAwait(false);
                await Channel.Socket.Close(forceTerminateConnection).ConfigureAwait(false);
            }
            catch (Exception)
            {
                if (throwOnError)
                    throw;
            }
        }

        protected Task<T> Call<T>(string command, object args, int? timeout, bool enableJsonExceptions)
        {
            return Channel.Request<T>(command, args, timeout, enableJsonExceptions);
        }

        protected async Task<IList<T>> CallList<T>(string command, object args, int? timeout, bool enableJsonExceptions)
        {
            return await Channel.Request<List<T>>(command, args, timeout, enableJsonExceptions).ConfigureAwait(false);
        }

        /// <summary>
        /// One item of a collection by number. Item 0 is the collection's default (template) item:
        /// includeDefault allows it, defaultItem falls back to it when the number is unknown.
        /// </summary>
        protected Task<T> GetItem<T>(string type, int number, bool includeDefault, bool defaultItem, int? timeout, bool enableJsonExceptions)
        {
            return Call<T>(CommandGetItem, new { type, number, includeDefault, defaultItem }, timeout, enableJsonExceptions);
        }

        protected Task<IList<T>> GetItems<T>(string type, int? timeout, bool enableJsonExceptions)
        {
            return CallList<T>(CommandGetItems, new { type }, timeout, enableJsonExceptions);
        }

        protected Task<T> UpdateItem<T>(string type, T item, int? timeout, bool enableJsonExceptions)
        {
            return Call<T>(CommandUpdateItem, new { type, item }, timeout, enableJsonExceptions);
        }

        protected Task<bool?> RemoveItem(string type, int number, int? timeout, bool enableJsonExceptions)
        {
            return Call<bool?>(CommandRemoveItem, new { type, number }, timeout, enableJsonExceptions);
        }

        /// <summary>
        /// Makes an item current (a batch is a name, the rest numbers) and returns what is now current.
        /// </summary>
        protected Task<T> ChangeCurrent<T>(string type, object value, int? timeout, bool enableJsonExceptions)
        {
            return Call<T>(CommandChangeCurrent, new { type, value }, timeout, enableJsonExceptions);
        }

        protected Task<IList<T>> GetSamples<T>(int page, int pageSize, DateTime? startDateTime, DateTime? endDateTime, List<int> locations, int? timeout, bool enableJsonExceptions)
        {
            return CallList<T>(CommandGetSamples, new { page, pageSize, start = ToOffset(startDateTime), end = ToOffset(endDateTime), locations }, timeout, enableJsonExceptions);
        }

        protected async Task<int?> GetSampleCount(DateTime? startDateTime, DateTime? endDateTime, List<int> locations, int? timeout, bool enableJsonExceptions)
        {
            var stats = await Call<BufferStats>(CommandGetSampleCount, new { start = ToOffset(startDateTime), end = ToOffset(endDateTime), locations }, timeout, enableJsonExceptions).ConfigureAwait(false);
            return stats?.count;
        }

        protected async Task<int> GetRecordCount(int? timeout, bool enableJsonExceptions)
        {
            return (await Call<BufferStats>(CommandGetSampleCount, new { }, timeout, true).ConfigureAwait(false)).count;
        }

        protected async Task<DateTime?> GetLastRecordTime(int? timeout, bool enableJsonExceptions)
        {
            var stats = await Call<BufferStats>(CommandGetSampleCount, new { }, timeout, enableJsonExceptions).ConfigureAwait(false);
            return stats?.last;
        }

        protected Task<bool?> SetClock(DateTime dateTime, int? timeout, bool enableJsonExceptions)
        {
            return Call<bool?>(CommandSetClock, new { time = new DateTimeOffset(dateTime) }, timeout, enableJsonExceptions);
        }

        /// <summary>
        /// Reads the instrument's description again and keeps it as InstrumentInfo.
        /// </summary>
        public async Task<AutoDiscoverResponse> GetInstrumentInfo(int timeout = 0, bool enableJsonExceptions = false)
        {
            var info = await Call<AutoDiscoverResponse>(CommandGetInfo, null, timeout, enableJsonExceptions).ConfigureAwait(false);
            if (info != null)
            {
                info.DeviceIp = InstrumentInfo?.DeviceIp;
                info.Port = InstrumentInfo?.Port;
                info.LoggedInUser = InstrumentInfo?.LoggedInUser;
                InstrumentInfo = info;
            }
            return info;
        }

        public Task<v101.Concretes.InstrumentSettings> GetInstrumentSettings(int timeout = 0, bool enableJsonExceptions = false) =>
            Call<v101.Concretes.InstrumentSettings>(CommandGetSettings, null, timeout, enableJsonExceptions);

        public Task<v101.Concretes.InstrumentSettings> UpdateInstrumentSettings(v101.Concretes.InstrumentSettings settings, int timeout = 0, bool enableJsonExceptions = false) =>
            Call<v101.Concretes.InstrumentSettings>(CommandUpdateSettings, new { settings }, timeout, enableJsonExceptions);

        /// <summary>
        /// Per location: how many buffered samples between start and end (null = open), first and last.
        /// </summary>
        public Task<IList<v200.Concretes.DataDownload.LocationDataStats>> GetLocationDataStats(DateTime? startDateTime = null, DateTime? endDateTime = null, int timeout = 0, bool enableJsonExceptions = false) =>
            CallList<v200.Concretes.DataDownload.LocationDataStats>(CommandGetLocationStats, new { start = ToOffset(startDateTime), end = ToOffset(endDateTime) }, timeout, enableJsonExceptions);

        protected Task<IList<T>> GetAuditEntries<T>(DateTime? startDateTime, DateTime? endDateTime, int timeout, bool enableJsonExceptions) =>
            CallList<T>(CommandGetAuditTrail, new { start = ToOffset(startDateTime), end = ToOffset(endDateTime) }, timeout, enableJsonExceptions);

        private static DateTimeOffset? ToOffset(DateTime? value)
        {
            return value.HasValue ? new DateTimeOffset(value.Value) : (DateTimeOffset?)null;
        }

        /// <summary>
        /// The instrument's answer to a record count without filters.
        /// </summary>
        protected class BufferStats
        {
            public int count { get; set; }
            public DateTime? last { get; set; }
        }

        /// <summary>
        /// Reads pushed event data as the generation's type; null when it does not fit.
        /// </summary>
        protected static T EventData<T>(JToken data) where T : class
        {
            try
            {
                return data?.ToObject<T>(JsonChannel.Serializer);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }

    /// <summary>
    /// A generation's typed data and status events, raised from the pushed events.
    /// </summary>
    public abstract class ApexZInstrumentBase<TSample, TStatus> : ApexZInstrumentBase
        where TSample : class
        where TStatus : class
    {
        public event Action<TSample> OnNewData;
        public event Action<TStatus> OnNewStatus;

        protected override void HandleEvent(string name, JToken data)
        {
            if (name == EventNewData)
            {
                var sample = EventData<TSample>(data);
                if (sample != null) OnNewData?.Invoke(sample);
            }
            else if (name == EventNewStatus)
            {
                var status = EventData<TStatus>(data);
                if (status != null) OnNewStatus?.Invoke(status);
            }
        }
    }
}
