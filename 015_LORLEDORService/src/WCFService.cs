/*
 * Hosts a single-instance WCF service that passes client requests to an injected data collector
 * and pushes the collector's messages and data samples back to subscribed clients over their
 * callback channels. Most operations return at once and do the collector call on a background
 * task, handing the result to the collector's PublishMessage. The constructor wires the
 * collector's MessageReceived and SampleReceived events to this class's PublishMessage and
 * PublishData, which fan out to subscribers. Clients are known by an "InstanceId" message header:
 * Subscribe stores their callback channel under that id, and copying the id into a reply's From
 * lets PublishMessage route the reply to that client alone. The host is built and opened in the
 * constructor and rebuilt whenever a SYNCHRONIZATION message is published.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Threading.Tasks;
using System.Xml.Linq;
using LORLEDOR.Communication;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Service
{
  /// <summary>Provides WCF based subscription services.</summary>
  [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Reentrant)]
  public class WCFService : IInstrumentService, IDisposable
  {
    /// <summary>
    /// Fixed for the life of this object; it goes out as From on every message sent to subscribers
    /// and fills an empty InstanceId metadata value.
    /// </summary>
    private readonly Guid instanceId = Guid.NewGuid();

    /// <summary>
    /// Read by StartService each time the host is built, for base addresses and endpoint metadata.
    /// </summary>
    private IConfigurationProvider configurationProvider;

    /// <summary>
    /// Every operation goes through this collector, and its events feed PublishMessage and
    /// PublishData.
    /// </summary>
    private IDataCollector dataCollector;

    /// <summary>
    /// Replaced by StartService on each restart and set to null by Dispose; guarded by serviceLock.
    /// </summary>
    private ServiceHost host;

    private readonly ILogger logger;

    /// <summary>
    /// Guards creation, opening and closing of the host only; the subscriber list uses its own
    /// lock.
    /// </summary>
    private readonly object serviceLock = new object();

    /// <summary>
    /// Pairs each client's InstanceId header value with its callback client; access is locked on
    /// the list itself, and Subscribe keeps at most one entry per id.
    /// </summary>
    private readonly IList<KeyValuePair<string, ServiceClient<IInstrumentServiceCallback>>> subscribers = new List<KeyValuePair<string, ServiceClient<IInstrumentServiceCallback>>>();

    /// <summary>Initializes a new <see cref="WCFService"/> class.</summary>
    /// <param name="configurationProvider"></param>
    /// <param name="logger"></param>
    /// <param name="dataCollector"></param>
    public WCFService(IConfigurationProvider configurationProvider, ILogger logger, IDataCollector dataCollector)
    {
      this.logger = logger;
      this.configurationProvider = configurationProvider;
      this.dataCollector = dataCollector;
      // From here on, every message and sample the collector raises is forwarded to subscribers.
      this.dataCollector.MessageReceived += this.PublishMessage;
      this.dataCollector.SampleReceived += this.PublishData;
      // Opening the host here means the service is reachable as soon as construction ends; a bad
      // base address or open failure throws out of the constructor.
      this.StartService();
    }

    #region Properties

    /// <summary>Retrieves the instance identifier.</summary>
    public Guid InstanceId
    {
      get
      {
        return this.instanceId;
      }
    }

    #endregion

    #region Methods

    /// <summary>Adds a connection of the specified type and settings.</summary>
    /// <param name="name"></param>
    /// <param name="type"></param>
    /// <param name="settings"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void AddConnection(string name, ConnectionTypes type, IEnumerable<KeyValuePair<string, string>> settings)
    {
      // The one-way call returns before the collector runs; the outcome reaches clients only as a
      // published message.
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.AddConnection(name, type, settings)); });
    }

    /// <summary>Adds an instrument with the specified settings at the specified connection, if available.</summary>
    /// <param name="location"></param>
    /// <param name="connectionId"></param>
    /// <param name="settings">Key-Value pair for different settings.</param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void AddInstrument(string location, Guid connectionId, IEnumerable<KeyValuePair<string, string>> settings)
    {
      // Runs like AddConnection: the collector's result message is published rather than returned.
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.AddInstrument(location, connectionId, settings)); });
    }

    /// <summary>Retrieves instruments.</summary>
    /// <param name="instrumentId"></param>
    /// <param name="connectionId"></param>
    /// <param name="serialNumber"></param>
    /// <param name="location"></param>
    /// <param name="modelName"></param>
    /// <param name="productName"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void AsyncGetInstruments(Guid? instrumentId = null, Guid? connectionId = null, string serialNumber = null, int? location = null, string modelName = null, string productName = null)
    {
      // OperationContext.Current belongs to the calling thread, so the context and header are read
      // here, before the work moves to a task thread.
      var context = OperationContext.Current;

      // Yields null when the caller sent no "InstanceId" header, and the reply is then broadcast
      // to every subscriber.
      var instanceHeader = context.IncomingMessageHeaders.Where(h => h.Name == "InstanceId").Select(h => new { MessageHeaderInfo = h, Value = context.IncomingMessageHeaders.GetHeader<string>(h.Name, h.Namespace) }).FirstOrDefault();

      Task.Factory.StartNew(() =>
      {
        // The collector takes location as text, so an int such as 3 becomes "3" and a null stays
        // null.
        var getInstrumentsMessage = this.dataCollector.GetInstruments(instrumentId, connectionId, serialNumber, location == null ? null : location.ToString(), modelName, productName);

        // Setting From to the caller's id makes PublishMessage send the reply to that subscriber
        // only.
        getInstrumentsMessage.From = instanceHeader == null ? null : instanceHeader.Value;

        // Ensure we have a configuration.
        var instruments = getInstrumentsMessage.Data as List<InstrumentStructure>;

        // Data that is not a List of InstrumentStructure, or is null, is treated as an empty
        // result.
        List<InstrumentStructure> configurations = instruments == null ? new List<InstrumentStructure>() : instruments;

        // An empty result is never sent; the caller always receives at least one entry.
        if (configurations.Count < 1)
        {
          // The placeholder echoes the query: the requested id, or a default Guid when none was
          // given, and location 0 when none was given.
          configurations.Add(new InstrumentStructure { Id = instrumentId ?? new Guid(), Settings = new DeviceSettings { SerialNumber = serialNumber, ModelName = modelName, ProductName = productName, Location = location ?? 0 } });

          // Needed when Data was not a list, since the new list is not yet attached to the
          // message.
          getInstrumentsMessage.Data = configurations;
        }

        // Passed to the collector rather than to this class's PublishMessage; routing to
        // subscribers happens through the collector's MessageReceived event wired in the
        // constructor.
        this.dataCollector.PublishMessage(getInstrumentsMessage);
      });
    }

    /// <summary>Retrieves the node name.</summary>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void AsyncGetNodeName()
    {
      // Captured before the task starts for the same thread-bound reason as in
      // AsyncGetInstruments.
      var context = OperationContext.Current;

      var instanceHeader = context.IncomingMessageHeaders.Where(h => h.Name == "InstanceId").Select(h => new { MessageHeaderInfo = h, Value = context.IncomingMessageHeaders.GetHeader<string>(h.Name, h.Namespace) }).FirstOrDefault();

      Task.Factory.StartNew(() =>
      {
        var message = this.dataCollector.GetNodeName();

        // A missing header leaves From null, which broadcasts the node name to all subscribers.
        message.From = instanceHeader == null ? null : instanceHeader.Value;

        this.dataCollector.PublishMessage(message);
      });
    }

    /// <summary>Disposes this service.</summary>
    public void Dispose()
    {
      // Taken so disposal cannot overlap a restart in StartService.
      lock (this.serviceLock)
      {
        this.host.Close();

        // Clearing the field makes a later StartService build a new host without closing this one
        // again.
        this.host = null;
      }
    }

    /// <summary>Retrieves the available connections of the specified type.</summary>
    /// <param name="type"></param>
    /// <returns>The available connections of the specified type.</returns>
    [OperationBehavior(AutoDisposeParameters = false)]
    public IEnumerable<IConnectionStructure> GetConnections(ConnectionTypes? type)
    {
      // Unlike the one-way operations, this call waits for the collector and returns its answer
      // directly.
      try
      {
        var getConnectionsMessage = this.dataCollector.GetConnections(type);

        // Data must be an IConnectionStructure array; any other type throws an
        // InvalidCastException, which is logged below.
        return (IConnectionStructure[])getConnectionsMessage.Data;
      }
      catch (Exception e)
      {
        this.logger.Log(string.Format("Error: WCFService Get Connections Error.\r\n{0}", e), LogType.ERROR);
      }

      // Reached only after an error, so callers get an empty sequence instead of a fault.
      return Enumerable.Empty<IConnectionStructure>();
    }

    /// <summary>Retrieves instruments.</summary>
    /// <param name="instrumentId"></param>
    /// <param name="connectionId"></param>
    /// <param name="serialNumber"></param>
    /// <param name="location"></param>
    /// <param name="modelName"></param>
    /// <param name="productName"></param>
    /// <returns>The configuration for the specified instruments.</returns>
    [OperationBehavior(AutoDisposeParameters = false)]
    public IEnumerable<IInstrumentStructure> GetInstruments(Guid? instrumentId = null, Guid? connectionId = null, string serialNumber = null, string location = null, string modelName = null, string productName = null)
    {
      try
      {
        var getInstrumentsMessage = this.dataCollector.GetInstruments(instrumentId, connectionId, serialNumber, location, modelName, productName);

        // A null Data casts to null and is returned as null; a non-list Data throws and falls
        // through to the empty result.
        return (List<InstrumentStructure>)getInstrumentsMessage.Data;
      }
      catch (Exception e)
      {
        this.logger.Log(string.Format("Error: WCFService Get Instruments Error.\r\n{0}", e), LogType.ERROR);
      }

      return Enumerable.Empty<IInstrumentStructure>();
    }

    /// <summary>Retrieves the node name.</summary>
    /// <returns>The node name.</returns>
    [OperationBehavior(AutoDisposeParameters = false)]
    public string GetNodeName()
    {
      try
      {
        var getNodeNameMessage = this.dataCollector.GetNodeName();

        // Throws when Data is null; the error is logged and null is returned.
        return getNodeNameMessage.Data.ToString();
      }
      catch (Exception e)
      {
        this.logger.Log(string.Format("Error: WCFService Get Node Name Error.\r\n{0}", e), LogType.ERROR);
      }

      return null;
    }

    /// <summary>Processes the specified command.</summary>
    /// <param name="command"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void ProcessCommand(ICommand command)
    {
      // The command's result is published, not returned to the caller.
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.ProcessCommand(command)); });
    }

    /// <summary>Process the specified service message.</summary>
    /// <param name="serviceMessage"></param>
    public void ProcessMessage(IServiceMessage serviceMessage)
    {
      // Validation runs on the task, so a rejected message is reported through a published
      // message, not by a fault on the call.
      Task.Factory.StartNew(() =>
      {
        MessageType messageType;

        // Check message type.
        if (!Enum.TryParse(serviceMessage.Type, out messageType))
        {
          // Type names that do not parse as a MessageType, such as a misspelled name, are answered
          // by sending the same message back marked as failed.
          serviceMessage.Success = false;

          serviceMessage.Message = string.Format("Warning: Could not process the \"{0}\" request, message type unknown.", serviceMessage.Type);

          this.logger.Log(serviceMessage.Message, LogType.WARNING);

          // Sent back with the message's own From, so a message that names its sender reaches only
          // that subscriber.
          this.PublishMessage(serviceMessage);

          return;
        }

        // Check message data type.
        switch (messageType)
        {
          // These types are ones this service sends out itself, so a client cannot submit them as
          // requests.
          case MessageType.UNKNOWN:
          case MessageType.DATA:
          case MessageType.SAMPLE:
          case MessageType.SUBSCRIPTION:
          {
            serviceMessage.Success = false;

            serviceMessage.Message = string.Format("Warning: Could not process the \"{0}\" request, message type not supported.", serviceMessage.Type);

            this.logger.Log(serviceMessage.Message, LogType.WARNING);

            this.PublishMessage(serviceMessage);

            return;
          }
        }

        // Any other known type goes to the collector, whose results come back through its events.
        this.dataCollector.ProcessRequest(serviceMessage);
      });
    }

    /// <summary>Publish the specified <see cref="IDeviceRecord"/> to any subscribers.</summary>
    /// <param name="record"></param>
    public void PublishData(IDeviceRecord record)
    {
      // This try only covers starting the task; errors inside the task are handled per subscriber
      // below.
      try
      {
        Task.Factory.StartNew(() =>
        {
          KeyValuePair<string, ServiceClient<IInstrumentServiceCallback>>[] subscribersClone = null;

          // A snapshot is taken under the lock so that callbacks, which may be slow, run without
          // holding it and RemoveSubscriber can take it freely.
          lock (this.subscribers)
          {
            subscribersClone = this.subscribers.ToArray();
          }

          foreach (var subscriber in subscribersClone)
          {
            // Each subscriber gets its own task, so one slow or broken client does not hold up the
            // others.
            Task.Factory.StartNew(() =>
            {
              try
              {
                subscriber.Value.Channel.DataReceived(this.dataCollector.NodeName, record);
              }
              catch (Exception)
              {
                // Any failed callback drops the client; it must call Subscribe again to get data.
                this.RemoveSubscriber(subscriber.Key);
              }
            });
          }
        });
      }
      catch (Exception e)
      {
        this.logger.Log(string.Format("Error: InstrumentService Publish Data Error.\r\n{0}", e), LogType.ERROR);
      }
    }

    /// <summary>Publish the specified <see cref="IServiceMessage"/> to any subscribers.</summary>
    /// <param name="message"></param>
    public void PublishMessage(IServiceMessage message)
    {
      // Messages have the same fan-out as samples but are routed by From, and the header fields
      // are rewritten for each delivery.
      try
      {
        Task.Factory.StartNew(() =>
        {
          KeyValuePair<string, ServiceClient<IInstrumentServiceCallback>>[] subscribersClone = null;

          // A SYNCHRONIZATION message closes and reopens the host before delivery, which also
          // reloads base addresses and metadata from configuration.
          if (MessageType.SYNCHRONIZATION.ToString().Equals(message.Type))
          {
            this.StartService();
          }

          lock (this.subscribers)
          {
            // An empty From broadcasts; otherwise only the subscriber whose key equals From, for
            // example a reply to client "abc" goes just to "abc".
            if (string.IsNullOrEmpty(message.From))
            {
              subscribersClone = this.subscribers.ToArray();
            }
            else
            {
              subscribersClone = this.subscribers.Where(s => s.Key.Equals(message.From)).ToArray();
            }
          }

          // Kept before the loop because the loop overwrites From on the shared message object.
          var originalFrom = message.From;

          foreach (var subscriber in subscribersClone)
          {
            Task.Factory.StartNew(() =>
            {
              try
              {
                // The recipient sees its own id in To and this service's instance id in From.
                message.To = originalFrom;
                message.From = this.instanceId.ToString();

                subscriber.Value.Channel.MessageReceived(this.dataCollector.NodeName, message);
              }
              catch (Exception)
              {
                // A failed delivery removes that subscriber, as in PublishData.
                this.RemoveSubscriber(subscriber.Key);
              }
            });
          }
        });
      }
      catch (Exception e)
      {
        this.logger.Log(string.Format("Error: InstrumentService there was a problem publishing {0} message: \r\n{1}", message.Type, e), LogType.ERROR);
      }
    }

    /// <summary>Removes a instrument from the current configuration.</summary>
    /// <param name="location"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void RemoveInstrument(int location)
    {
      // Location and id variants of each operation call the matching collector overload and
      // publish its result the same way.
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.RemoveInstrument(location)); });
    }

    /// <summary>Removes a instrument from the current configuration.</summary>
    /// <param name="instrumentId"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void RemoveInstrumentById(Guid instrumentId)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.RemoveInstrument(instrumentId)); });
    }

    /// <summary>Removes a connection with the specified identifier from the configuration.</summary>
    /// <param name="connectionId">The connection that should be removed from the configuration.</param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void RemoveConnection(Guid connectionId)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.RemoveConnection(connectionId)); });
    }

    /// <summary>Starts the data stream, connects, downloads calibration and cache data.</summary>
    /// <param name="location"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void StartInstrument(int location)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.StartInstrument(location)); });
    }

    /// <summary>Starts the data stream, connects, downloads calibration and cache data.</summary>
    /// <param name="instrumentId"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void StartInstrumentById(Guid instrumentId)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.StartInstrument(instrumentId)); });
    }

    /// <summary>Starts the data stream, connects, and downloads calibration and cache data.</summary>
    /// <param name="location"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void StartInstrumentCacheDownload(int location)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.StartInstrumentCacheDownload(location)); });
    }

    /// <summary>Stops the device data stream, and disconnects.</summary>
    /// <param name="location"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void StopInstrument(int location)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.StopInstrument(location)); });
    }

    /// <summary>Stops the device data stream, and disconnects.</summary>
    /// <param name="instrumentId"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void StopInstrumentById(Guid instrumentId)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.StopInstrument(instrumentId)); });
    }

    /// <summary>Adds a callback channel to the notification list.</summary>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void Subscribe()
    {
      // Context is read before the task, since the callback channel must be taken from the
      // caller's context.
      var context = OperationContext.Current;

      var instanceHeader = context.IncomingMessageHeaders.Where(h => h.Name == "InstanceId").Select(h => new { MessageHeaderInfo = h, Value = context.IncomingMessageHeaders.GetHeader<string>(h.Name, h.Namespace) }).FirstOrDefault();

      Task.Factory.StartNew(() =>
      {
        string publicationMessage = null;

        var messageType = MessageType.SUBSCRIPTION.ToString();

        bool success = false;

        ServiceClient<IInstrumentServiceCallback> subscriber = null;

        string instanceId = null;

        try
        {
          lock (this.subscribers)
          {
            // A caller without an "InstanceId" header is never added and gets an unsuccessful
            // reply.
            if (instanceHeader != null)
            {
              instanceId = instanceHeader.Value;

              // A repeated Subscribe from the same id reports success without adding a second
              // entry or replacing the stored channel.
              if (this.subscribers.Any(s => s.Key == instanceId))
              {
                success = true;
              }
              else
              {
                // The callback channel also implements ICommunicationObject, which is what allows
                // the event hookup below.
                var callbackChannel = context.GetCallbackChannel<IInstrumentServiceCallback>();

                if (callbackChannel != null)
                {
                  ICommunicationObject communicationObject = (ICommunicationObject)callbackChannel;

                  // These handlers only log; removal of a dead channel happens when a later
                  // callback throws.
                  communicationObject.Faulted += this.SubscriberFaulted;
                  communicationObject.Closed += this.SubscriberClosed;
                  communicationObject.Closing += this.SubscriberClosed;

                  subscriber = new ServiceClient<IInstrumentServiceCallback>(callbackChannel);

                  this.subscribers.Add(new KeyValuePair<string, ServiceClient<IInstrumentServiceCallback>>(instanceId, subscriber));

                  success = true;
                }
              }
            }
          }

          // The wording depends only on success, so "already subscribed" and "newly subscribed"
          // read the same.
          publicationMessage = string.Format("Subscribing to the node \"{0}\" was {1}.", this.dataCollector.NodeName, success ? "Successful." : "Unsuccessful.");
        }
        catch (Exception e)
        {
          publicationMessage = string.Format("Error: There was a problem subscribing to the node \"{0}\":\r\n{1}.", this.dataCollector.NodeName, e);

          this.logger.Log(publicationMessage, LogType.ERROR);
        }

        // This message has no From, so it is broadcast to every subscriber, not just the new one.
        this.PublishMessage(new ServiceMessage { Type = messageType, Success = success, Data = null, Message = publicationMessage });
      });
    }

    /// <summary>Removes a callback channel from the notification list.</summary>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void Unsubscribe()
    {
      // The header is read on the calling thread for the same reason as in Subscribe.
      var context = OperationContext.Current;

      var instanceHeader = context.IncomingMessageHeaders.Where(h => h.Name == "InstanceId").Select(h => new { MessageHeaderInfo = h, Value = context.IncomingMessageHeaders.GetHeader<string>(h.Name, h.Namespace) }).FirstOrDefault();

      Task.Factory.StartNew(() =>
      {
        string publicationMessage = null;

        // Without the header nothing is removed and no reply is sent.
        if (instanceHeader != null)
        {
          var instanceId = instanceHeader.Value;

          try
          {
            // RemoveSubscriber takes this same lock again, which C# lock allows on the same
            // thread.
            lock (this.subscribers)
            {
              if (instanceId != null)
              {
                this.RemoveSubscriber(instanceId.ToString());
              }
            }
          }
          catch (Exception e)
          {
            publicationMessage = string.Format("Error: There was a problem unsubscribing to the node \"{0}\":\r\n{1}.", this.dataCollector.NodeName, e);

            this.logger.Log(publicationMessage, LogType.ERROR);
          }
        }
      });
    }

    /// <summary>Update the service name.</summary>
    /// <param name="serviceAddress"></param>
    /// <param name="name"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void UpdateNodeName(string serviceAddress, string name)
    {
      // The rename result is published like the other one-way operations.
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.UpdateNodeName(serviceAddress, name)); });
    }

    /// <summary>Updates a connection with the specified identifier and settings.</summary>
    /// <param name="connectionId"></param>
    /// <param name="settings"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void UpdateConnectionById(Guid connectionId, IEnumerable<KeyValuePair<string, string>> settings)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.UpdateConnection(connectionId, settings)); });
    }

    /// <summary>Updates the instrument settings.</summary>
    /// <param name="location"></param>
    /// <param name="settings"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void UpdateInstrument(int location, IEnumerable<KeyValuePair<string, string>> settings)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.UpdateInstrument(location, settings)); });
    }

    /// <summary>Updates the instrument settings.</summary>
    /// <param name="instrumentId"></param>
    /// <param name="settings">Key-value pair, expected keys per instrument API.</param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void UpdateInstrumentById(Guid instrumentId, IEnumerable<KeyValuePair<string, string>> settings)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.UpdateInstrument(instrumentId, settings)); });
    }

    /// <summary>Synchronizes the instrument to a the specified time.</summary>
    /// <param name="location"></param>
    /// <param name="time"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void UpdateInstrumentClock(int location, DateTimeOffset? time = null)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.UpdateInstrumentClock(location, time)); });
    }

    /// <summary>Synchronizes the instrument to the specified time.</summary>
    /// <param name="instrumentId"></param>
    /// <param name="time"></param>
    [OperationBehavior(AutoDisposeParameters = false)]
    public void UpdateInstrumentClockById(Guid instrumentId, DateTimeOffset? time = null)
    {
      Task.Factory.StartNew(() => { this.dataCollector.PublishMessage(this.dataCollector.UpdateInstrumentClock(instrumentId, time)); });
    }

    /// <summary>Adds meta data to the endpoint.</summary>
    /// <param name="configurationProvider"></param>
    /// <param name="serviceHost"></param>
    private void AddEndPointMetaData(IConfigurationProvider configurationProvider, ServiceHost serviceHost)
    {
      // The root's local name becomes the address header name that is replaced on each endpoint
      // below.
      var rootNode = new XElement("LORLEDOR.Service.MetaData");

      // Every configuration key with this prefix becomes one child element named after the rest of
      // the key. For example, "LORLEDOR.Service.MetaData.NodeName" becomes the element NodeName.
      foreach (var setting in configurationProvider.Where(kv => kv.Key.StartsWith("LORLEDOR.Service.MetaData.")))
      {
        // The configured value is the element's starting text; the switch below may replace it.
        var localNode = new XElement(setting.Key.Replace("LORLEDOR.Service.MetaData.", string.Empty), setting.Value);

        switch (localNode.Name.LocalName)
        {
          // The node name always comes from the collector, whatever configuration holds.
          case "NodeName":
          {
            localNode.Value = this.dataCollector.NodeName;

            break;
          }
          case "InstanceId":
          {
            // A configured instance id is kept; only an empty value is filled with this object's
            // id.
            if (string.IsNullOrEmpty(localNode.Value))
            {
              localNode.Value = this.instanceId.ToString();
            }

            break;
          }
          case "ServiceVersion":
          {
            if (string.IsNullOrEmpty(localNode.Value))
            {
              // An empty version is filled with the file version of the executing assembly.
              var versionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);

              localNode.Value = versionInfo.FileVersion;
            }

            break;
          }
        }

        rootNode.Add(localNode);
      }

      // Only endpoints for the IInstrumentService contract get the metadata header.
      foreach (var endpointAddress in serviceHost.Description.Endpoints.FindAll(typeof(IInstrumentService)))
      {
        // Address headers cannot be changed in place, so they are copied to a list, edited, and a
        // new address is built.
        var endpointAddressHeaderCollection = endpointAddress.Address.Headers.ToList();

        // Removing an older header of the same name keeps one metadata header per endpoint after
        // restarts.
        var existingHeader = endpointAddressHeaderCollection.FirstOrDefault(h => h.Name == rootNode.Name.LocalName);

        if (existingHeader != null)
        {
          endpointAddressHeaderCollection.Remove(existingHeader);
        }

        // The header holds all descendants of the root, which here are the metadata elements
        // themselves.
        endpointAddressHeaderCollection.Add(AddressHeader.CreateAddressHeader(rootNode.Name.LocalName, string.Empty, rootNode.Descendants().ToArray()));

        var endpointAddressHeaderCollection2 = new AddressHeaderCollection(endpointAddressHeaderCollection);

        // The URI is kept, the identity becomes a UPN identity taken from the endpoint's name, and
        // the edited headers are attached.
        endpointAddress.Address = new EndpointAddress(endpointAddress.Address.Uri, EndpointIdentity.CreateUpnIdentity(endpointAddress.Name), endpointAddressHeaderCollection2);
      }
    }

    /// <summary>Retrieves the base addresses.</summary>
    /// <param name="configurationProvider"></param>
    /// <returns>An array including all the base addresses.</returns>
    private Uri[] GetBaseAddresses(IConfigurationProvider configurationProvider)
    {
      return ((configurationProvider["LORLEDOR.Service.DataCollector.BaseAddresses"] ?? string.Empty).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)).Select(ba => new Uri(ba)).ToArray();
    }

    /// <summary>Removes the specified subscriber, by instance identifier.</summary>
    /// <param name="instanceId"></param>
    private void RemoveSubscriber(string instanceId)
    {
      // The list lock is reentrant, so callers already holding it, such as Unsubscribe, can call
      // this.
      lock (this.subscribers)
      {
        if (instanceId != null)
        {
          // When no entry matches, FirstOrDefault returns a default pair whose Key is null, which
          // the next check skips.
          var subscriberToRemove = this.subscribers.FirstOrDefault(s => s.Key == instanceId);

          if (!string.IsNullOrEmpty(subscriberToRemove.Key))
          {
            this.subscribers.Remove(subscriberToRemove);

            // The client is disposed after leaving the list, so no later snapshot can pick it up.
            subscriberToRemove.Value.Dispose();
          }
        }
      }
    }

    /// <summary>Starts this service.</summary>
    private void StartService()
    {
      // Serializes restarts from the constructor and from SYNCHRONIZATION messages, and keeps them
      // apart from Dispose.
      lock (this.serviceLock)
      {
        if (this.host != null)
        {
          // A host in any other state is just replaced without closing.
          if (this.host.State == CommunicationState.Opened || this.host.State == CommunicationState.Opening)
          {
            this.host.Close();
          }
        }

        var baseAddresses = this.GetBaseAddresses(this.configurationProvider);

        // Passing this object makes every call share one instance, which WCF allows only because
        // the class is marked InstanceContextMode.Single.
        this.host = new ServiceHost(this, baseAddresses);

        // Add meta data to the endpoint.
        this.AddEndPointMetaData(this.configurationProvider, this.host);

        // Behaviors must be swapped before Open, since the serializer is chosen when the host is
        // opened.
        foreach (var operation in this.host.Description.Endpoints.SelectMany(e => e.Contract.Operations))
        {
          operation.Behaviors.Remove<System.ServiceModel.Description.DataContractSerializerOperationBehavior>();
          operation.Behaviors.Add(new KnownTypeSerializerBehavior(operation));
        }

        // An open failure throws to the caller and leaves the new, unopened host in the field.
        this.host.Open();
      }
    }

    /// <summary>Fires when the channel is closed</summary>
    /// <param name="sender"></param>
    /// <param name="args"></param>
    private void SubscriberClosed(object sender, EventArgs args)
    {
      // Hooked to both Closing and Closed, so one closing channel can log twice.
      this.logger.Log(string.Format("The channel for {0} Closed.", sender), LogType.ERROR);
    }

    /// <summary>Fires when the channel faults.</summary>
    /// <param name="sender"></param>
    /// <param name="args"></param>
    private void SubscriberFaulted(object sender, EventArgs args)
    {
      // Logged only; the entry stays in the subscriber list until a callback to it fails.
      this.logger.Log(string.Format("The channel for {0} Faulted.", sender), LogType.ERROR);
    }

    #endregion
  }

  /// <summary>Gives each operation's serializer the contract's known types (Mono 6.8 passes them to asynchronous operations only).</summary>
  internal class KnownTypeSerializerBehavior : System.ServiceModel.Description.DataContractSerializerOperationBehavior
  {
    /// <summary>
    /// Kept so CreateSerializer can read the operation's known types on every call.
    /// </summary>
    private readonly System.ServiceModel.Description.OperationDescription operation;

    public KnownTypeSerializerBehavior(System.ServiceModel.Description.OperationDescription operation) : base(operation)
    {
      this.operation = operation;
    }

    public override System.Runtime.Serialization.XmlObjectSerializer CreateSerializer(Type type, string name, string ns, IList<Type> knownTypes)
    {
      // Union merges the types passed in with the operation's own and drops duplicates, so each
      // type is listed once.
      return base.CreateSerializer(type, name, ns, knownTypes.Union(this.operation.KnownTypes).ToList());
    }
  }
}
