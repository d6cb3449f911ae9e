/*
 * Writes an instrument, two serial connections, a websocket connection and a driver with one
 * parameter through the static services. It then re-runs each service's Init so the collections
 * are rebuilt from the database, and checks that the fields and the concrete connection class come
 * back. The rows added here stay in the main database shared by the Database collection, so later
 * tests in that collection see them.
 */
using System;
using System.Net;
using DortaTra.Database.Database;
using DortaTra.Database.Instrumentation;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Instrumentation.IO;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.IO;
using Xunit;

namespace DortaTra.Database.Tests
{
    [Collection("Database")]
    public class InstrumentationTests
    {
        /// <summary>
        /// Takes the fixture only so xunit builds the shared database before the test runs; the
        /// services themselves are static.
        /// </summary>
        public InstrumentationTests(DatabaseFixture db) { }

        [Fact]
        public void InstrumentsConnectionsAndDriversSurviveAReload()
        {
            InstrumentServices.Items.Add(new ConfigInstrument(777, "APC-R", "Line counter", new DateTime(2024, 1, 2, 3, 4, 5), 0.1f, UnitTypes.CubicFeetPerMinute));

            var serialDcon = new ConfigConnSerialDcon { ConnectionID = 3, ComPort = 4 };
            var serialModbus = new ConfigConnSerialModbus { ConnectionID = 5, ComPort = 6 };
            var websocket = new ConfigConnWebsocket(IPAddress.Parse("127.0.0.1"), 8181) { ConnectionID = 7 };
            Assert.True(ConnectionServices.SerialConnections.Add(serialDcon));
            Assert.True(ConnectionServices.SerialConnections.Add(serialModbus));
            Assert.True(ConnectionServices.EthernetConnections.Add(websocket));
            // The connections are persisted here, before the Init calls below rebuild the
            // collections from the tables.
            Assert.True(ConnectionServices.UpdateDatabase());

            var driver = new ConfigDriver { DriverID = DriverServices.NewDriverID, DriverType = new DriverType(DriverTypeID.RtLorledorActiveCountSampler) };
            driver.Parameters.Add(new ConfigDriverParam("sample_time") { Value = "60" });
            // The new ID is kept so that the driver can be looked up by the same ID after the
            // reload.
            int iDriverID = driver.DriverID;
            Assert.True(DriverServices.Drivers.Add(driver));
            Assert.True(DriverServices.UpdateDatabase());

            // Re-initialising rebuilds the static collections from the database, so the assertions
            // that follow test what was stored rather than the objects added above.
            InstrumentServices.Init();
            ConnectionServices.Init();
            DriverServices.Init();

            ConfigInstrument instrument = InstrumentServices.Items[777];
            Assert.Equal("Line counter", instrument.Name);
            Assert.Equal(new DateTime(2024, 1, 2, 3, 4, 5), instrument.LastDownload);
            Assert.Equal(0.1f, instrument.FlowRate);

            // The connection type is stored by name and picks the class on loading.
            Assert.IsType<ConfigConnSerialDcon>(ConnectionServices.SerialConnections[3]);
            Assert.Equal(ConnectionType.DconSerial, ConnectionServices.GetConnection(ConnectionType.DconSerial, 3).ConnectionType);
            Assert.Equal(4, ConnectionServices.SerialConnections[3].ComPort);
            Assert.IsType<ConfigConnSerialModbus>(ConnectionServices.SerialConnections[5]);
            Assert.IsType<ConfigConnWebsocket>(ConnectionServices.EthernetConnections[7]);
            Assert.Equal(IPAddress.Parse("127.0.0.1"), ConnectionServices.EthernetConnections[7].IPAddress);
            // For Websocket, GetConnectionsByType is expected to hand back the very
            // EthernetConnections collection, which Assert.Same checks by reference.
            Assert.Same(ConnectionServices.EthernetConnections, ConnectionServices.GetConnectionsByType(ConnectionType.Websocket));

            ConfigDriver loaded = DriverServices.Drivers[iDriverID];
            Assert.Equal(DriverTypeID.RtLorledorActiveCountSampler, loaded.DriverType.ID);
            // The parameter value must come back as the same text "60" written before the reload.
            Assert.Equal("60", loaded.Parameters.get_Param("sample_time"));
        }
    }
}
