/*
 * Accepts WebSocket connections in the ASP.NET Core pipeline and pushes server-side changes to
 * every connected client. The constructor subscribes to user, configuration and ExpressWrapper
 * events. Each handler wraps the event payload in a LorledorBroadcastMessage tagged with the
 * matching LorledorBroadcasts type. Invoke keeps each accepted socket, as a WebSocketClient, in a
 * shared list while its Run call is going. Broadcast walks that list under a lock and starts a
 * send for each authorized client. Requests that are not WebSocket requests go on to the next
 * middleware untouched.
 */
using DortaTra.WebServer.ExpressWrapper;
using Microsoft.AspNetCore.Http;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Net.WebSockets;
using System.Threading.Tasks;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.WebServer.ExpressWrapper.Services.Authentication;
using DortaTra.WebServer.ExpressWrapper.Services.Configuration;
using DortaTra.WebServer.ExpressWrapper.Services.User;

namespace DortaTra.WebServer.WebSockets
{
    public class WebSocketMiddleware
    {
        private readonly RequestDelegate next;
        private readonly ExpressWrapper.ExpressWrapper expressWrapper;
        private readonly ILogger logger;
        /// <summary>
        /// One list is shared by every request this middleware handles. All reads and writes go
        /// through lock(openSockets) because Invoke and the event handlers can run on different
        /// threads.
        /// </summary>
        private readonly List<WebSocketClient> openSockets = new List<WebSocketClient>();
        protected readonly IUserService userService;
        protected readonly IConfigurationService configService;
        protected readonly ICipherService cipherService;

        public WebSocketMiddleware(RequestDelegate next, ILoggerFactory loggerFactory, ExpressWrapper.ExpressWrapper express, IUserService userService, IConfigurationService configService, ICipherService cipherService)
        {
            this.userService = userService;
            // These subscriptions last for the life of this instance. ASP.NET Core builds
            // convention-based middleware once, so one set of handlers feeds every connection.
            this.userService.UserAdded += (sender, userArgs) => Broadcast(new LorledorBroadcastMessage { Data = userArgs.User, Type = LorledorBroadcasts.UserAdded });
            this.userService.UserModified += (sender, userArgs) => Broadcast(new LorledorBroadcastMessage { Data = userArgs.User, Type = LorledorBroadcasts.UserModified });
            this.userService.UserRemoved += (sender, userArgs) => Broadcast(new LorledorBroadcastMessage { Data = userArgs.User, Type = LorledorBroadcasts.UserRemoved });

            this.configService = configService;
            this.configService.UpdatedConfigProperty += (sender, configArgs) => Broadcast(new LorledorBroadcastMessage { Data = configArgs.UpdatedProperty, Type = LorledorBroadcasts.ConfigPropertyModified });

            this.cipherService = cipherService;

            this.next = next;
            logger = loggerFactory.CreateLogger<WebSocketMiddleware>();
            expressWrapper = express;
            expressWrapper.ReceivedCurrentData += (newData) => Broadcast(new LorledorBroadcastMessage { Data = newData, Type = LorledorBroadcasts.NewData });
            expressWrapper.UnAckedAlarmRemoved += (ackAlarm) => Broadcast(new LorledorBroadcastMessage { Data = ackAlarm, Type = LorledorBroadcasts.UnAckedAlarmRemoved });
            expressWrapper.AlarmAcked += (ackAlarm) => Broadcast(new LorledorBroadcastMessage { Data = ackAlarm, Type = LorledorBroadcasts.AlarmAcked });
            expressWrapper.NewUnAckAlarm += (newAlarm) => Broadcast(new LorledorBroadcastMessage { Data = newAlarm, Type = LorledorBroadcasts.NewUnAckAlarm });
            expressWrapper.NewAlarm += (newAlarm) => Broadcast(new LorledorBroadcastMessage { Data = newAlarm, Type = LorledorBroadcasts.NewAlarm });
            expressWrapper.NewEvent += (newEvent) => Broadcast(new LorledorBroadcastMessage { Data = newEvent, Type = LorledorBroadcasts.NewEvent });
            expressWrapper.SystemStatusUpdate += (newEvent) => Broadcast(new LorledorBroadcastMessage { Data = newEvent, Type = LorledorBroadcasts.SystemStatusUpdate });
        }

        public async Task Invoke(HttpContext httpContext)
        {
            logger.LogInformation("Handling request: " + httpContext.Request.Path);
            if (httpContext.WebSockets.IsWebSocketRequest)
            {
                WebSocket webSocket = await httpContext.WebSockets.AcceptWebSocketAsync();
                WebSocketClient webSocketClient = new WebSocketClient(webSocket, expressWrapper, userService, configService, cipherService);
                // The client is added to the list before Run starts and removed once Run's task
                // completes, so it only receives broadcasts during that span. Invoke does not
                // return until then.
                lock (openSockets) openSockets.Add(webSocketClient);
                await webSocketClient.Run();
                lock (openSockets) openSockets.Remove(webSocketClient);
            }
            else
            {
                // Anything that is not a WebSocket request is passed down the pipeline unchanged.
                await next.Invoke(httpContext);
            }
            logger.LogInformation("Finished handling request.");
        }

        private void Broadcast(LorledorBroadcastMessage message)
        {
            try
            {
                // The lock keeps Invoke, on other threads, from adding or removing clients while
                // this loop runs.
                lock (openSockets)
                    for (int i = 0; i < openSockets.Count; i++)
                    {
                        // Copying to a local makes the lambda capture this client rather than the
                        // loop variable i, which will have moved on by the time the task runs.
                        WebSocketClient socket = openSockets[i];
                        // The send is started but not awaited, so the lock is held only while
                        // tasks are queued and one slow client does not hold up the others.
                        // IsAuthorized is checked when the task runs, so clients that are not
                        // authorized at that moment are skipped.
                        Task.Factory.StartNew(async () =>
                        {
                            if (socket.IsAuthorized())
                            {
                                await socket.SendMessage(message);
                            }
                        });
                    }
            }
            catch (Exception)
            {
            }
        }
    }
}
