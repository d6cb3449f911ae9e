/*
 * Implements the connection over a websocket. It accepts only WEBSOCKET settings, connects through
 * ApexFactory on a background task bounded by the configured timeout, and chooses a translator
 * matching the instrument type it gets back. Connect and TerminateConnection both hold
 * connectionLock while changing connection and the translator, so teardown waits for any exchange
 * in progress. Event handlers are attached after a successful connect and detached before the
 * translator is disposed.
 */
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument.JsonInterfaces;
using LORLEDOR.Communication.Socket.Concretes;
using System;
using System.Collections.Generic;
using System.Net;
using System.Threading.Tasks;
using LORLEDOR.Core;


namespace LORLEDOR.Communication.Socket
{
    public class WebSocketConnection : SocketConnection, ISocketConnection
    {
        public override bool LoadConnection(ConnectionTypes type, IEnumerable<KeyValuePair<string, string>> settings)
        {
            // Any other connection type is refused without changing the stored settings.
            if (type != ConnectionTypes.WEBSOCKET)
                return false;
            return base.LoadConnection(type, settings);
        }

        /// <summary>
        /// Does nothing until LoadConnection has stored settings. The whole connect must finish
        /// within the Timeout setting or a TimeoutException is thrown; the background task is not
        /// cancelled and may still finish later.
        /// </summary>
        public override void Connect()
        {
            if (settings == null)
                return;

            var completed = Task.Run(() =>
            {
                Uri uri = null;

                if (!IPAddress.TryParse(settings.IP, out var intendedIpAddress) &&
                    (!Uri.TryCreate("http://" + settings.IP, UriKind.Absolute, out uri) ||
                     !IPAddress.TryParse(uri.Host, out intendedIpAddress))) return;

                // Without a port in the IP string, the Port setting is used.
                var ep = new IPEndPoint(intendedIpAddress, uri?.Port ?? settings.Port);

                // The factory call blocks on .Result while the lock is held, so concurrent Connect
                // callers queue here and then find the connection already made.
                lock (connectionLock)
                {
                    if (connection != null) //use a lock and recheck -- as this might have been connected by another thred while waiting on the lock
                        return;
                    
                    connection = ApexFactory.Connect(
                        new AutoDiscoverResponse
                        {
                            DeviceIp = ep.Address.ToString(),
                            Port = ep.Port.ToString()
                        }, false, settings.Timeout).Result;

                    // Picks the translator for the instrument's firmware. An unmatched type closes
                    // the connection and ends the task without one.
                    switch (connection)
                    {
                        case ApexZDriver.v101.ApexZInstrument _:
                            ApexZDriverTranslator = new ApexZDriverTranslator_v101();
                            break;
                        case ApexZDriver.v200.ApexZInstrument _:
                            ApexZDriverTranslator = new ApexZDriverTranslator_v200();
                            break;
                        case ApexZDriver.v210.ApexZInstrument _:
                            ApexZDriverTranslator = new ApexZDriverTranslator_v210();
                            break;
                        case ApexZDriver.v220.ApexZInstrument _:
                            ApexZDriverTranslator = new ApexZDriverTranslator_v220();
                            break;
                        case ApexZDriver.v230.ApexZInstrument _:
                            ApexZDriverTranslator = new ApexZDriverTranslator_v230();
                            break;
                        case ApexZDriver.v240.ApexZInstrument _:
                            ApexZDriverTranslator = new ApexZDriverTranslator_v240();
                            break;
                        default:
                            connection?.Close(true, true, false);
                            connection = null;
                            return;
                    }
                }

                // These run outside the lock; the handlers forward translator events to this
                // connection's OnNewSample and OnStatusChanged subscribers.
                ApexZDriverTranslator.LoadSettings(connection, ConnectionTimeoutAdjustment);
                ApexZDriverTranslator.OnNewSample += OnNotifyNewSample;
                ApexZDriverTranslator.OnStatusChanged += OnNotifyNewStatusChange;
            }).Wait(TimeSpan.FromMilliseconds(settings.Timeout));

            // Wait returns false only when the timeout elapses; a fault inside the task is
            // rethrown by Wait as an AggregateException instead.
            if (!completed)
                throw new TimeoutException($"Error: Could not open a websocket to IP: {settings.IP} on Port: {settings.Port}.");
        }

        /// <summary>
        /// Detaches the handlers before Dispose so that a disposed translator raises nothing here;
        /// errors are swallowed, and the finally block resets connected, connection and the
        /// translator in every case.
        /// </summary>
        public override void TerminateConnection()
        {
            lock (connectionLock)
            {
                try
                {
                    if (ApexZDriverTranslator != null)
                    {
                        ApexZDriverTranslator.OnNewSample -= OnNotifyNewSample;
                        ApexZDriverTranslator.OnStatusChanged -= OnNotifyNewStatusChange;

                        ApexZDriverTranslator.Dispose();
                    }
                    connection?.Close(true, true, false);
                }
                catch (Exception)
                {
                    //Ignored
                }
                finally
                {
                    connected = false;
                    connection = null;
                    ApexZDriverTranslator = null;
                }
            }
        }

        /// <summary>
        /// disposeLock keeps concurrent Dispose calls from overlapping; any failure in teardown or
        /// queue disposal is swallowed, and the connection is still marked down.
        /// </summary>
        public override void Dispose()
        {
            lock (disposeLock)
            {
                try
                {
                    TerminateConnection();
                    queueManager.Dispose();
                }
                catch
                {
                }
                connected = false;
            }
        }


        #region SupportClasses

        /// <summary>
        /// Splits a dotted version string: "2.4.1" gives Major 2, Minor 4 and Build 1, while any
        /// other part count, such as "2.4", sets all three to -1. A non-numeric part makes
        /// Int32.Parse throw FormatException.
        /// </summary>
        public class FirmwareVersion
        {
            public FirmwareVersion(string fwstring)
            {
                var FirmwareVersionNumbers = fwstring.Split('.');
                if (FirmwareVersionNumbers.Length != 3)
                {
                    Major = -1;
                    Minor = -1;
                    Build = -1;
                    return;
                }
                Major = Int32.Parse(FirmwareVersionNumbers[0]);
                Minor = Int32.Parse(FirmwareVersionNumbers[1]);
                Build = Int32.Parse(FirmwareVersionNumbers[2]);
            }
            public int Major { get; set; }
            public int Minor { get; set; }
            public int Build { get; set; }
        }
        #endregion
    }
}
