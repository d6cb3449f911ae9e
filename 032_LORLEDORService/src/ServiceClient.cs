/*
 * Holds a channel and tears it down on disposal, closing it gracefully when possible and clearing
 * the reference either way.
 */
using System;
using System.ServiceModel;

namespace LORLEDOR.Service
{
    /// <summary>
    /// Utility wrapper around a ICommunicationObject, such as a service channel.
    /// </summary>
    /// <typeparam name="T">ICommunicationObject</typeparam>
    public class ServiceClient<T>
        : IDisposable
    {
        #region Properties

        public T Channel { get; protected set; }

        #endregion Properties

        #region Constructors

        public ServiceClient(T channel)
        {
            // For a value-type T this check never fires, because such a value is never null.
            if (channel == null) throw new ArgumentNullException("Error: InstrumentServiceClient could not be created, channel cannot be null.");

            Channel = channel;
        }

        #endregion Constructors

        #region Methods

        public void Dispose()
        {
            var disposable = this.Channel as ICommunicationObject;
            if (disposable == null)
            {
                this.Channel = default(T);
                return;
            }

            try
            {
                // Close can throw on a faulted channel, and Abort then forces teardown; the outer
                // catch swallows any Abort error, so Dispose does not throw from here.
                try { disposable.Close(); }
                catch (Exception) { disposable.Abort(); }
            }
            catch (Exception) { }
            finally { this.Channel = default(T); }
        }

        #endregion Methods
    }
}
