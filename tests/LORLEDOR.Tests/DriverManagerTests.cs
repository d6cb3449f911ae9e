/*
 * Tests how DriverManager picks a driver for a connection and an instrument. It uses a small
 * plug-in assembly compiled, when it is not already present, from source held in a string. The
 * plug-in defines four drivers on a shared abstract base, each returning a fixed compatibility
 * answer or throwing. Find loads a DconConnection for a loopback address and asks the manager for
 * a driver at address 1. The expected picks show that the highest compatibility wins, a throwing
 * driver is passed over, and an instrument's named driver is taken when it is among the
 * connection's drivers.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LORLEDOR.Communication;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Driver;
using Microsoft.CSharp;
using Xunit;

namespace LORLEDOR.Tests
{
    public class DriverManagerTests
    {
        /// <summary>
        /// The asserts compare against these class names, so renaming one here means changing them
        /// too. The abstract base supplies LoadDriver and Dispose, so the concrete classes differ
        /// only in their compatibility answer.
        /// </summary>
        private const string PluginSource = @"
using System;
using LORLEDOR.Communication;
using LORLEDOR.DataStructures;
namespace Plugins
{
    public abstract class TestDriver : LORLEDOR.Instrument.Driver.IDriver
    {
        public void LoadDriver(ICommunicationConnection connection, int slaveAddress) { }
        public abstract CompatibilityMatch GetDriverCompatibility(Type retryExcludedException = null);
        public void Dispose() { }
    }
    public class Dcon7017Driver : TestDriver { public override CompatibilityMatch GetDriverCompatibility(Type t = null) { return CompatibilityMatch.MANUFACTURER; } }
    public class Dcon7045Driver : TestDriver { public override CompatibilityMatch GetDriverCompatibility(Type t = null) { return CompatibilityMatch.YesPreferred; } }
    public class Dcon7052Driver : TestDriver { public override CompatibilityMatch GetDriverCompatibility(Type t = null) { throw new InvalidOperationException(); } }
    public class ModbusDriver : TestDriver { public override CompatibilityMatch GetDriverCompatibility(Type t = null) { return CompatibilityMatch.YesPreferred; } }
}";

        static DriverManagerTests()
        {
            // A plug-in file named as the driver manager looks for them, beside the tests.
            string output = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LORLEDOR.Instrument.Driver.TestPlugins.dll");
            // The assembly is compiled only when the file is missing, so an existing copy in the
            // output folder is reused as is. A change to PluginSource takes effect only after that
            // file is deleted.
            if (!File.Exists(output))
            {
                // The references are System plus the assemblies that define IDriver and
                // ICommunicationConnection, which the plug-in source uses.
                var parameters = new CompilerParameters(new[] { "System.dll", typeof(IDriver).Assembly.Location, typeof(ICommunicationConnection).Assembly.Location }, output);
                CompilerResults results = new CSharpCodeProvider().CompileAssemblyFromSource(parameters, PluginSource);
                // Compiler output is joined into the assertion message so a failed build shows its
                // errors.
                Assert.False(results.Errors.HasErrors, string.Join("\n", results.Output.Cast<string>()));
            }
        }

        private static IDriver Find(IInstrument instrument)
        {
            using (var connection = new DconConnection())
            {
                connection.LoadConnection(ConnectionTypes.IcpDasDcon, new[] { new KeyValuePair<string, string>("IPAddress", "127.0.0.1") });
                return new DriverManager(new ConfigurationProvider()).FindCompatibleDriver(connection, instrument, 1);
            }
        }

        [Fact]
        public void PicksTheBestMatchAmongTheConnectionsDrivers()
        {
            // ModbusDriver matches as well, but is not a driver for DCON connections; the
            // throwing driver is skipped.
            Assert.Equal("Dcon7045Driver", Find(null).GetType().Name);
        }

        [Fact]
        public void TakesTheDriverTheInstrumentNames()
        {
            Assert.Equal("Dcon7017Driver", Find(new Instrument("Dcon7017Driver")).GetType().Name);
            // A name that is not among the connection's drivers falls back to the best match.
            Assert.Equal("Dcon7045Driver", Find(new Instrument("ModbusDriver")).GetType().Name);
        }

        private class Text : IPropertyValue
        {
            public string Value { get; set; }
        }

        /// <summary>
        /// One object plays the instrument, its setting and the single setting entry. Settings
        /// therefore yields the object itself, and the driver name sits in the entry named
        /// "DataCollector Driver".
        /// </summary>
        private class Instrument : IInstrument, IInstrumentSetting, IInstrumentSettingEntry
        {
            public Instrument(string driver)
            {
                Value = new Text { Value = driver };
            }

            public Guid Id { get; } = Guid.NewGuid();
            public IInstrumentSetting InstrumentSetting => this;
            public IEnumerable<IInstrumentSettingEntry> Settings => new[] { this };
            public IPropertyValue Name { get; } = new Text { Value = "DataCollector Driver" };
            public IPropertyValue Value { get; }
        }
    }
}
