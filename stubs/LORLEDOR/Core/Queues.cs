// Stands in for ThreadSafeQueue, IQueueItem, QueueItem and ModbusCommunicationException of the
// absent LORLEDOR.Core library, written from their callers (015, 017, 026) and the connections of
// this stand-in, which run queued work on their own thread.
using System;
using System.Collections.Generic;
using System.Threading;

namespace LORLEDOR.Core
{
    /// <summary>
    /// A first-in first-out queue that several threads may use at once.
    /// </summary>
    public class ThreadSafeQueue<T>
    {
        private readonly Queue<T> queue = new Queue<T>();

        public int Count
        {
            get { lock (queue) { return queue.Count; } }
        }

        public void Push(T item)
        {
            lock (queue)
            {
                queue.Enqueue(item);
            }
        }

        /// <summary>
        /// Takes the oldest item, or the default value when the queue is empty.
        /// </summary>
        public T Pop()
        {
            lock (queue)
            {
                return queue.Count > 0 ? queue.Dequeue() : default(T);
            }
        }
    }

    /// <summary>
    /// Work queued on a connection: run once, in order with the connection's other work.
    /// </summary>
    public interface IQueueItem
    {
        /// <summary>
        /// How long the work may take, in milliseconds.
        /// </summary>
        int Timeout { get; }

        void Execute();
    }

    public class QueueItem : IQueueItem
    {
        private readonly Action action;

        public QueueItem(Action action, int timeout)
        {
            this.action = action;
            Timeout = timeout;
        }

        public int Timeout { get; }

        public void Execute()
        {
            action?.Invoke();
        }
    }

    [Serializable]
    public class ModbusCommunicationException : Exception
    {
        public ModbusCommunicationException() : base() { }
        public ModbusCommunicationException(string message) : base(message) { }
        public ModbusCommunicationException(string message, Exception innerException) : base(message, innerException) { }
        protected ModbusCommunicationException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }
    }
}
