/*
 * Shared test setup: one fixture builds a private database and a running server for the WebServer
 * collection, static helpers write rows into that database, and SocketClient talks to the server
 * over a real websocket. The constructor sets the application version by reflection, copies the
 * empty main database into a fresh temporary folder and picks a free port. It then opens the
 * database, stores the address and port properties, and starts each service before the web server.
 * Dispose stops the server, closes the database and deletes the folder. The helpers all go through
 * DatabaseServices.DB.Main, so they only work between construction and Dispose, and the assembly's
 * tests run one at a time.
 */
using System;
using System.Data;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Net.WebSockets;
using System.Reflection;
using System.Text;
using System.Threading;
using DortaTra.Database.Alarming;
using DortaTra.Database.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using DortaTra.Database.Properties;
using DortaTra.Database.Statuses;
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;
using DortaTra.WebServer;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Security;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DortaTra.WebServer.Tests
{
    /// <summary>
    /// A temporary copy of the new main database with the client's services started in its order,
    /// and the web server started on it as the client starts it (DortaTraWebServer.Init), bound to
    /// 127.0.0.1 on a free port. The services are static, so all test classes share it.
    /// </summary>
    public class WebServerFixture : IDisposable
    {
        /// <summary>
        /// Named with a fresh GUID, so separate runs do not share a folder.
        /// </summary>
        public string Folder { get; } = Path.Combine(Path.GetTempPath(), "dortatra-web-tests-" + Guid.NewGuid().ToString("N"));
        public int Port { get; }

        public WebServerFixture()
        {
            // Sets the private static s_appVersion field; if the field is renamed, GetField
            // returns null and setup throws.
            typeof(Deployment.DeploymentServices).GetField("s_appVersion", BindingFlags.NonPublic | BindingFlags.Static)
                .SetValue(null, new Version(8, 5, 0));
            Directory.CreateDirectory(Folder);
            string mainPath = Path.Combine(Folder, "main.db3");
            // Copies empty_main.db3 from the build output, so each run starts from the same empty
            // database and the source file is not written to.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "empty_main.db3"), mainPath);
            // The web root is looked for in the working folder, where the build puts wwwroot.
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;

            // Binding to port 0 lets the OS choose a free port; the listener is stopped right away
            // so the server can bind that port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();

            // Every property and service after this reads the main database, so opening it must
            // succeed first.
            if (!DatabaseServices.OpenMain(mainPath))
                throw new InvalidOperationException("OpenMain failed on " + mainPath);
            // The address is written as a raw property row before PropertyManager.Init so the
            // manager loads it; the port is set afterwards through the manager.
            Sql("INSERT INTO property (name, val) VALUES ('web_server_address', '127.0.0.1')");
            PropertyManager.Init();
            PropertyManager.Set("web_server_port", Port);
            UserServices.Init();
            InstrumentServices.Init();
            LocationServices.Init();
            DataSetServices.Init();
            DataSetListServices.Init();
            StatusServices.Init();
            AlarmServices.Init();
            // Started last, after every service it uses.
            DortaTraWebServer.Init(null);
        }

        public void Dispose()
        {
            // The server is stopped before the database is closed; clearing the SQLite pools
            // releases pooled connections that could keep main.db3 open and stop the delete.
            DortaTraWebServer.StopServer();
            DatabaseServices.CloseMain();
            System.Data.SQLite.SQLiteConnection.ClearAllPools();
            // If a file is still in use, Delete throws IOException, which is ignored and leaves
            // the folder in the temp path.
            try { Directory.Delete(Folder, true); } catch (IOException) { }
        }

        public static void Sql(string sql)
        {
            // Runs the text as given; callers build it with interpolation.
            DatabaseServices.DB.Main.SqlExecute(sql);
        }

        public static int LastId()
        {
            // last_insert_rowid is kept per SQLite connection, so it gives the id from the INSERT
            // that AddAlarmLog just ran through the same DB.Main.
            using (IDataReader r = DatabaseServices.DB.Main.SqlSelect("SELECT last_insert_rowid()"))
            {
                r.Read();
                return r.GetInt32(0);
            }
        }

        /// <summary>
        /// Formats a time the way the database stores it, for putting into SQL text.
        /// </summary>
        public static string Time(DateTime time) => DatabaseServices.DB.Main.Convert.DateTimeToSql(time);

        /// <summary>
        /// A data set known to the data set services, in the default units of its type, so that
        /// records are read unconverted.
        /// </summary>
        public static int AddDataSet(int location, DataType type)
        {
            // InstrumentID and LocationID both take the location number, on channel 1.
            var writer = new DataSetWriter
            {
                InstrumentID = location, LocationID = location, InstrumentChannel = 1, DataType = type,
                Units = UnitServices.GetDefault(type), DataCollectionType = DataCollectionTypes.Continuous
            };
            writer.WriteStatus(DataCollectionState.Stopped);
            // The data set's id comes from the writer's current data object, created if needed;
            // points and alarm logs refer to it.
            return writer.GetOrCreateCurrentDataObject().Config.DataSetID;
        }

        public static void AddPoint(int dataSet, double value, DateTime time)
        {
            // The value is written with the invariant culture, so a comma decimal separator in the
            // current culture cannot end up in the SQL; every point gets status 0.
            Sql($"INSERT INTO data_point (data_set_id, val, date_time, status) VALUES ({dataSet}, {value.ToString(System.Globalization.CultureInfo.InvariantCulture)}, {Time(time)}, 0)");
        }

        public static int AddAlarmLog(int dataSet, DateTime time, AlarmStatusID status, AlarmStatusID last, string message = "m")
        {
            // status is the new alarm status and last the previous one, both stored as their enum
            // numbers; the new row's id is returned so acknowledgements can refer to it.
            Sql($"INSERT INTO alarm_log (date_time, alarm_status, alarm_status_last, data_set_id, message) VALUES ({Time(time)}, {(int)status}, {(int)last}, {dataSet}, '{message}')");
            return LastId();
        }

        public static ConfigUser AddUser(string login, UserAuthority authority, string password, bool enabled = true, bool changeOnLogin = false, int expiresDays = 0, DateTime? modified = null)
        {
            // The password goes through UserServices.EncryptPassword, the modify date defaults to
            // now, and an expiry of 0 is what every caller uses for a password that does not
            // expire.
            var user = new ConfigUser
            {
                Enabled = enabled, Authority = authority, NameLogin = login, NameFull = login + " full",
                PasswordEnabled = true, PasswordLogin = UserServices.EncryptPassword(password),
                PasswordChangeOnLogin = changeOnLogin, PasswordExpires = expiresDays,
                PasswordModifyDate = modified ?? DateTime.Now
            };
            // Add must report success, or the test fails here.
            Assert.True(UserServices.Items.Add(user));
            return user;
        }
    }

    /// <summary>
    /// Ties the collection name to the fixture: xUnit creates one WebServerFixture for all classes
    /// marked with this collection and disposes it after the last one finishes.
    /// </summary>
    [CollectionDefinition("WebServer")]
    public class WebServerCollection : ICollectionFixture<WebServerFixture> { }

    /// <summary>
    /// A websocket client of the server: each command is one text message, its reply the next
    /// message with the same id (broadcasts in between are skipped).
    /// </summary>
    public sealed class SocketClient : IDisposable
    {
        /// <summary>
        /// One connection per client; id numbers its requests, starting from 1.
        /// </summary>
        private readonly ClientWebSocket socket = new ClientWebSocket();
        private int id;

        public SocketClient(int port)
        {
            socket.ConnectAsync(new Uri($"ws://127.0.0.1:{port}/"), CancellationToken.None).Wait();
        }

        public JObject Receive(int timeoutMs = 10000)
        {
            // A 1 MiB buffer; each frame of one message is appended at count until EndOfMessage.
            var buffer = new byte[1 << 20];
            int count = 0;
            WebSocketReceiveResult result;
            // When the timeout passes, the pending receive is cancelled and the failure comes out
            // of .Result as an AggregateException; returning null lets a test check that no
            // message arrived.
            using (var cancel = new CancellationTokenSource(timeoutMs))
            {
                try
                {
                    do
                    {
                        result = socket.ReceiveAsync(new ArraySegment<byte>(buffer, count, buffer.Length - count), cancel.Token).Result;
                        count += result.Count;
                    } while (!result.EndOfMessage);
                }
                catch (AggregateException)
                {
                    return null;
                }
            }
            return JObject.Parse(Encoding.UTF8.GetString(buffer, 0, count));
        }

        public JObject Send(string type, object data)
        {
            // Ids increase per client and are sent as text, so a reply is matched by comparing id
            // strings.
            string messageId = (++id).ToString();
            string text = JsonConvert.SerializeObject(new { type, data, id = messageId });
            socket.SendAsync(new ArraySegment<byte>(Encoding.UTF8.GetBytes(text)), WebSocketMessageType.Text, true, CancellationToken.None).Wait();
            // Reads until the reply with this id, dropping broadcasts; if Receive times out and
            // returns null, indexing the reply throws, which ends the wait with an exception.
            while (true)
            {
                JObject reply = Receive();
                if ((string)reply["id"] == messageId)
                    return reply;
            }
        }

        public void Dispose()
        {
            // Abort closes without a closing handshake, then the socket is released.
            socket.Abort();
            socket.Dispose();
        }
    }
}
