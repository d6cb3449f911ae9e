// Stands in for ICommunicationConnection, CommunicationConnection and InvalidLocationException of
// the absent LORLEDOR.Communication library, written from their callers (005, 017, 025, 026): a
// connection to instruments that runs queued work one item at a time on its own thread, high
// priority work first.
using System;
using System.Collections.Generic;
using System.Threading;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Communication
{
    public interface ICommunicationConnection : IDisposable
    {
        IConnectionStructure ConnectionStructure { get; }

        /// <summary>
        /// The instruments that use this connection.
        /// </summary>
        IList<IInstrumentStructure> Instruments { get; }

        bool LoadConnection(ConnectionTypes type, IEnumerable<KeyValuePair<string, string>> settings);

        void Connect();

        void TerminateConnection();

        void HighPriorityEnQueue(IQueueItem queueItem);

        void LowPriorityEnQueue(IQueueItem queueItem);
    }

    public abstract class CommunicationConnection : ICommunicationConnection
    {
        protected QueueManager queueManager = new QueueManager();

        protected CommunicationConnection()
        {
            ConnectionStructure = new ConnectionStructure();
            Instruments = new List<IInstrumentStructure>();
        }

        public IConnectionStructure ConnectionStructure { get; protected set; }

        public IList<IInstrumentStructure> Instruments { get; protected set; }

        public abstract bool LoadConnection(ConnectionTypes type, IEnumerable<KeyValuePair<string, string>> settings);

        public abstract void Connect();

        public abstract void TerminateConnection();

        public void HighPriorityEnQueue(IQueueItem queueItem)
        {
            queueManager.HighPriorityEnQueue(queueItem);
        }

        public void LowPriorityEnQueue(IQueueItem queueItem)
        {
            queueManager.LowPriorityEnQueue(queueItem);
        }

        public virtual void Dispose()
        {
            try
            {
                TerminateConnection();
            }
            catch (Exception)
            {
            }
            queueManager.Dispose();
        }
    }

    /// <summary>
    /// Runs queued items in order on one worker thread; high priority items go before low.
    /// </summary>
    public class QueueManager : IDisposable
    {
        private readonly Queue<IQueueItem> high = new Queue<IQueueItem>();
        private readonly Queue<IQueueItem> low = new Queue<IQueueItem>();
        private readonly object queueLock = new object();
        private Thread worker;
        private bool disposed;

        public int Count
        {
            get { lock (queueLock) { return high.Count + low.Count; } }
        }

        public void HighPriorityEnQueue(IQueueItem item)
        {
            EnQueue(high, item);
        }

        public void LowPriorityEnQueue(IQueueItem item)
        {
            EnQueue(low, item);
        }

        private void EnQueue(Queue<IQueueItem> queue, IQueueItem item)
        {
            lock (queueLock)
            {
                if (disposed)
                {
                    throw new ObjectDisposedException(nameof(QueueManager));
                }
                queue.Enqueue(item);
                if (worker == null)
                {
                    worker = new Thread(Run) { IsBackground = true, Name = "LORLEDOR connection queue" };
                    worker.Start();
                }
                Monitor.PulseAll(queueLock);
            }
        }

        private void Run()
        {
            while (true)
            {
                IQueueItem item;
                lock (queueLock)
                {
                    while (!disposed && high.Count == 0 && low.Count == 0)
                    {
                        Monitor.Wait(queueLock);
                    }
                    if (disposed)
                    {
                        return;
                    }
                    item = high.Count > 0 ? high.Dequeue() : low.Dequeue();
                }

                try
                {
                    item.Execute();
                }
                catch (Exception)
                {
                    // One failing item must not stop the items behind it.
                }
            }
        }

        public void Dispose()
        {
            lock (queueLock)
            {
                disposed = true;
                high.Clear();
                low.Clear();
                Monitor.PulseAll(queueLock);
            }
        }
    }

    /// <summary>
    /// Raised when an instrument is given a location that is taken or that it does not have.
    /// </summary>
    [Serializable]
    public class InvalidLocationException : Exception
    {
        public InvalidLocationException() : base() { }
        public InvalidLocationException(string message) : base(message) { }
        public InvalidLocationException(string message, Exception innerException) : base(message, innerException) { }
        protected InvalidLocationException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }
    }
}
