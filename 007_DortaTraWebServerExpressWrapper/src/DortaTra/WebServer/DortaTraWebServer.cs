/*
 * Hosts an embedded Kestrel web server and holds the shared service instances it uses. Init builds
 * each service once into static fields, wraps them in the express wrapper and starts the server.
 * StartServer reads the host settings again on every call, so RestartServer picks up a changed
 * port, address or enabled flag. The host uses this class as its startup type, so Configure runs
 * on a new instance but reads the static fields that Init set. Requests pass through static files,
 * WebSockets and MVC, and end at an index.html fallback.
 */
using DortaTra.WebServer.ExpressWrapper;
using System;
using System.Windows.Forms;
using DortaTra.WebServer.ExpressWrapper.Services.Configuration;
using System.IO;
using DortaTra.WebServer.ExpressWrapper.Services.Log;
using DortaTra.WebServer.ExpressWrapper.Services.Data;
using DortaTra.WebServer.ExpressWrapper.Services.Status;
using DortaTra.WebServer.ExpressWrapper.Services.User;
using Microsoft.AspNetCore.Hosting;
using System.Text;
using DortaTra.WebServer.WebSockets;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;
using DortaTra.Database.Database;
using DortaTra.Database.Properties;
using static DortaTra.WebServer.ExpressWrapper.Services.Configuration.ConfigurationService;
using DortaTra.Reports.DataTransforms;
using DortaTra.WebServer.ExpressWrapper.Services.Authentication;
using Deployment;

namespace DortaTra.WebServer
{
    public class DortaTraWebServer
    {
        /// <summary>
        /// Process-wide service instances, assigned only in Init and read by Configure, the
        /// WebSocket middleware and the reports controller.
        /// </summary>
        public static IAcknowledgementService acknowledgementService;
        public static IAlarmLogService alarmLogService;
        public static IAlarmTransform alarmTransformService;

        public static IConfigurationService configService;

        public static IDataPointService dataService;
        public static IDataTypeService dataTypeService;

        public static IEventLogService eventLogService;

        public static ICipherService cipherService;

        public static ExpressWrapper.ExpressWrapper express;

        public static Form mainForm;

        public static ISystemStatusService statusService;

        public static IUserService userService;

        // Web Server //
        private static IWebHost host;
        /// <summary>
        /// Refreshed on each StartServer call; Configure reads it per request to locate index.html.
        /// </summary>
        private static DortaTraWebServerOptions options;

        public static DortaTraWebServerOptions GetServerOptions()
        {
            return new DortaTraWebServerOptions
            {
                WebRootPath = DeploymentServices.GetWebRoot(),
                enabled     = DortaTra.Database.Properties.PropertyManager.Get("web_server_enabled"  , true),
                port        = DortaTra.Database.Properties.PropertyManager.Get("web_server_port"     , 5000),
                address     = DortaTra.Database.Properties.PropertyManager.Get("web_server_address"  , "0.0.0.0")
            };
        }

        public class DortaTraWebServerOptions
        {
            public bool enabled { get; set; }
            public int  port    { get; set; }
            public string address { get; set; }

            public string WebRootPath { get; set; }
        }
        public static void Init(Form form)
        {
            var logServiceWrapper = new ExpressLogServicesWrapper();
            var configServiceWrapper = new ExpressPropertyManagerWrapper();
            var statusServiceWrapper = new ExpressStatusServicesWrapper();
            var userServiceWrapper = new ExpressUserServicesWrapper();
            var ackServiceWrapper = new AlarmAckWriterWrapper();

            // The cipher service is built before the user service and the WebSocket handler,
            // because both receive it.
            cipherService = new CipherService("CIPHER_SECRET_PLACEHOLDER", 1, null, null);

            dataTypeService = new DataTypeService();

            // Construction order follows the dependencies: configService comes before dataService
            // and userService, and userService and alarmLogService come before
            // acknowledgementService.
            configService = new ConfigurationService(configServiceWrapper, logServiceWrapper);

            alarmLogService = new AlarmLogService(DatabaseServices.DB.Main, dataTypeService);

            eventLogService = new EventLogService(DatabaseServices.DB.Main);

            dataService = new DataPointService(configService, DatabaseServices.DB.Main);

            statusService = new SystemStatusService(statusServiceWrapper);

            userService = new UserService(userServiceWrapper, logServiceWrapper, configService, cipherService);

            alarmTransformService = new AlarmTransform(DatabaseServices.DB.Main);

            acknowledgementService = new AcknowledgementService(userService, ackServiceWrapper, userServiceWrapper, alarmLogService, configService, DatabaseServices.DB.Main);

            options = GetServerOptions();

            // Built last because it takes eight of the services above; ReportsController reads
            // this field in its constructor.
            express = new ExpressWrapper.ExpressWrapper(alarmLogService, dataService, userService, acknowledgementService, eventLogService, configService, statusService, alarmTransformService);

            mainForm = form;
            
            StartServer();
        }

        public static void RestartServer()
        {
            StopServer();
            StartServer();
        }
        public static void StartServer()
        {
            options = GetServerOptions();
            // If the web root folder is missing or the server is disabled, no host is built and
            // the process runs without a web server.
            if(Directory.Exists(options.WebRootPath))
            {
                if(options.enabled)
                {  

                    host = new WebHostBuilder()
                    .UseKestrel(kestrelOptions =>
                    {
                        // Configure
                        kestrelOptions.ConfigureEndpointDefaults(listenOptions =>
                        {
                            // Disables Nagle's algorithm, so small WebSocket frames go out without
                            // waiting to coalesce.
                            listenOptions.NoDelay = true;
                            // Adds Kestrel connection-level logging.
                            listenOptions.UseConnectionLogging();
                        });
                    })
                    .UseUrls($"http://{options.address}:{options.port}")
                    .UseContentRoot(options.WebRootPath)
                    .UseWebRoot(options.WebRootPath)
                    .UseStartup<DortaTraWebServer>()
                    .Build();

                    // Start returns once the server is listening, rather than blocking like Run,
                    // so the calling form thread can continue.
                    host.Start();
                }
            }
        }

        public static void StopServer()
        {
            // Does nothing when no host was ever started.
            host?.Dispose();
        }
        
        // This method gets called by the runtime. Use this method to configure the HTTP request pipeline.
        public void Configure(IApplicationBuilder app, ILoggerFactory loggerFactory)
        {
            app.UseStaticFiles();

            // Must come before UseWebSocketHandler so upgrade requests are recognised before the
            // handler sees them.
            app.UseWebSockets();
            app.UseWebSocketHandler(express, userService, configService, cipherService);
            app.UseMvc();

            // Terminal handler for any request no earlier middleware answered, including unknown
            // paths.
            app.Run(async (context) =>
            {
                try
                {
                    var content = File.ReadAllText(options.WebRootPath + "\\index.html", Encoding.UTF8);
                    // Uses the UTF-8 byte count, not the character count: "é" is one char but two
                    // bytes, so using Length would truncate the body.
                    context.Response.ContentLength = Encoding.UTF8.GetByteCount(content);
                    context.Response.ContentType = "text/html";
                    await context.Response.WriteAsync(content).ConfigureAwait(false);
                }
                catch(Exception)
                {
                    // Any failure while reading or writing lands here, not only a missing file.
                    var content = "file not found";
                    context.Response.ContentLength = content.Length;
                    context.Response.ContentType = "text/plain";
                    await context.Response.WriteAsync(content).ConfigureAwait(false);
                }
            });
        }

        public void ConfigureServices(IServiceCollection services)
        {
            services.AddMvc();
        }
    }

    public static class RequestLoggerExtensions
    {
        /// <summary>
        /// Passes the four services as extra constructor arguments to WebSocketMiddleware; the
        /// pipeline supplies the next-delegate parameter.
        /// </summary>
        public static IApplicationBuilder UseWebSocketHandler( this IApplicationBuilder builder, ExpressWrapper.ExpressWrapper express, IUserService userService, IConfigurationService configService, ICipherService cipherService)
        {
            return builder.UseMiddleware<WebSocketMiddleware>(express, userService, configService, cipherService);
        }
    }
}
