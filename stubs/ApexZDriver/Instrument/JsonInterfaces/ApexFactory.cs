// Stands in for the ApexZ driver library: connects to an instrument and hands back the instrument
// class of the firmware generation it reports.
using System;
using System.Globalization;
using System.Threading.Tasks;
using ApexZDriver.Communication;
using ApexZDriver.Communication.Concretes;

namespace ApexZDriver.Instrument.JsonInterfaces
{
    public static class ApexFactory
    {
        public const int DefaultPort = 8181;

        /// <summary>
        /// Opens ws://DeviceIp:Port/ (8181 when no port is given), reads the instrument's description
        /// and returns v101 for 1.x firmware, v200 … v240 for 2.0 … 2.4 and later. autoReconnect keeps
        /// reconnecting after the connection drops until Close. Throws TimeoutException when the
        /// instrument cannot be reached within timeout milliseconds.
        /// </summary>
        public static async Task<IApexZInstrumentBase> Connect(AutoDiscoverResponse instrument, bool autoReconnect, int timeout = 10000)
        {
            var port = string.IsNullOrEmpty(instrument.Port) ? DefaultPort.ToString(CultureInfo.InvariantCulture) : instrument.Port;
            var uri = new Uri($"ws://{instrument.DeviceIp}:{port}/");

            var socket = new JsonWebSocket();
            if (!await socket.Connect(uri, timeout).ConfigureAwait(false))
                throw new TimeoutException($"Could not connect to the instrument at {uri}.");

            var channel = new JsonChannel(socket, timeout);
            AutoDiscoverResponse info;
            try
            {
                info = await channel.Request<AutoDiscoverResponse>(ApexZAPI_v101.CommandGetInfo, null, timeout, true).ConfigureAwait(false);
            }
            catch (Exception)
            {
                await socket.Close(true).ConfigureAwait(false);
                throw;
            }
            info.DeviceIp = instrument.DeviceIp;
            info.Port = port;
            info.LoggedInUser = instrument.LoggedInUser;

            var created = Create(info.Firmware?.Mean);
            if (created == null)
            {
                await socket.Close(true).ConfigureAwait(false);
                throw new NotSupportedException($"Firmware {info.Firmware?.Mean} is not supported.");
            }
            created.Attach(channel, uri, info, autoReconnect);
            return created;
        }

        /// <summary>
        /// "1.01.010" → 1.01, "2.30.000" → 2.30; null for anything else.
        /// </summary>
        private static ApexZInstrumentBase Create(string firmware)
        {
            if (firmware == null)
                return null;
            var parts = firmware.Split('.');
            if (parts.Length < 2 || !int.TryParse(parts[0], out var major) || !int.TryParse(parts[1], out var minor))
                return null;
            if (major == 1)
                return new v101.ApexZInstrument();
            if (major != 2)
                return null;
            // The minor number is read as written ("10" and "1" both mean 2.1).
            var generation = minor >= 10 ? minor / 10 : minor;
            switch (generation)
            {
                case 0: return new v200.ApexZInstrument();
                case 1: return new v210.ApexZInstrument();
                case 2: return new v220.ApexZInstrument();
                case 3: return new v230.ApexZInstrument();
                default: return new v240.ApexZInstrument();
            }
        }
    }
}
