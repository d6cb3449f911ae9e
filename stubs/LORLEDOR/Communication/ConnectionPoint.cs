// Stands in for IConnectionPoint of the absent LORLEDOR.Communication library, written from its
// callers (005, 015): a connection as the InstrumentController keeps it, with its instrument
// points and the setting cache's record of it.
using System;
using System.Collections.Generic;
using System.Linq;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Class;

namespace LORLEDOR.Communication
{
    public interface IConnectionPoint
    {
        Guid Id { get; }

        ICommunicationConnection Connection { get; }

        /// <summary>
        /// The setting cache's Connection entity (Id, Name, ConnectionType.Name,
        /// ConnectionSetting.Settings); null when the controller has no setting cache.
        /// </summary>
        dynamic CacheConnection { get; }

        string IPAddress { get; }

        string Port { get; }

        string ComPort { get; }

        IEnumerable<IInstrumentPoint> Instruments { get; }

        IInstrumentPoint FindInstrument(Guid id);
    }

    public class ConnectionPoint : IConnectionPoint
    {
        private readonly List<IInstrumentPoint> instruments = new List<IInstrumentPoint>();

        public ConnectionPoint(ICommunicationConnection connection, object cacheConnection)
        {
            Connection = connection;
            CacheConnection = cacheConnection;
            Id = connection.ConnectionStructure.Id;
        }

        public Guid Id { get; }

        public ICommunicationConnection Connection { get; set; }

        public dynamic CacheConnection { get; set; }

        public string IPAddress => Connection?.ConnectionStructure.IPAddress;

        public string Port => Connection?.ConnectionStructure.Port;

        public string ComPort => Connection?.ConnectionStructure.ComPort;

        public IEnumerable<IInstrumentPoint> Instruments
        {
            get { lock (instruments) { return instruments.ToArray(); } }
        }

        public IInstrumentPoint FindInstrument(Guid id)
        {
            return Instruments.FirstOrDefault(i => i.Id == id);
        }

        public void Add(IInstrumentPoint point)
        {
            lock (instruments)
            {
                instruments.Add(point);
                Connection.Instruments.Add(point.Structure);
            }
        }

        public void Replace(IInstrumentPoint oldPoint, IInstrumentPoint newPoint)
        {
            lock (instruments)
            {
                int index = instruments.IndexOf(oldPoint);
                if (index >= 0) instruments[index] = newPoint; else instruments.Add(newPoint);
                Connection.Instruments.Remove(oldPoint.Structure);
                Connection.Instruments.Add(newPoint.Structure);
            }
        }

        public bool Remove(IInstrumentPoint point)
        {
            lock (instruments)
            {
                Connection.Instruments.Remove(point.Structure);
                return instruments.Remove(point);
            }
        }
    }
}
