// Stand-in for a Star particle counter on Modbus TCP (and Modbus ASCII on a serial line with
// --ascii), for trying the real-time collection, detection, buffer download and location upload
// without an instrument.
//   StarCounter.exe [--port 5020] [--ascii PATH] [--address 1] [--product APC] [--model "Solair 3100"]
//                   [--map 148] [--firmware 470] [--serial 123456] [--flow 100]
//                   [--sample-time 60] [--hold-time 0] [--records 0] [--buffer 500]
//                   [--sizes 0.3,0.5,1.0,5.0] [--analog TEMP:C:21.5,RH:%:45]
//                   [--positions 0] [--halved] [--stopped] [--quiet]
// Products the drivers accept: APC, PARTICLE, LPC (APC driver), VIABLE (active count sampler;
// on map 149 it waits for the start command), CONTROLLER with a model holding MINI or 6PT
// (6-position manifold) or AMC (counts as floats), CONTROLLER or UMC
// (32-position manifold), TOC, MUX (mini multiplexer: give --analog values in mA). --map picks
// the register map version (1.3.8 = 138) and with it the record and block layouts; --positions N
// gives a manifold sequence 1..N; --records N prefills the buffer with N past records; --ascii
// PATH also answers Modbus ASCII on PATH (e.g. the device side of a socat pty pair).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;

namespace StarCounter
{
    public class Program
    {
        public static int Main(string[] args)
        {
            var device = new StarDevice();
            int port = 5020, records = 0;
            string ascii = null;
            bool running = true, quiet = false;
            try
            {
                for (int i = 0; i < args.Length; i++)
                {
                    string arg = args[i];
                    Func<string> next = () => args[++i];
                    switch (arg)
                    {
                        case "--port": port = int.Parse(next()); break;
                        case "--ascii": ascii = next(); break;
                        case "--address": device.Address = int.Parse(next()); break;
                        case "--product": device.ProductName = next(); break;
                        case "--model": device.ModelName = next(); break;
                        case "--map": device.MapVersion = int.Parse(next()); break;
                        case "--firmware": device.Firmware = int.Parse(next()); break;
                        case "--serial": device.SerialNumber = int.Parse(next()); break;
                        case "--flow": device.FlowRate = int.Parse(next()); break;
                        case "--sample-time": device.SampleTime = int.Parse(next()); break;
                        case "--hold-time": device.HoldTime = int.Parse(next()); break;
                        case "--records": records = int.Parse(next()); break;
                        case "--buffer": device.BufferCapacity = int.Parse(next()); break;
                        case "--sizes": device.ParticleSizes = next().Split(','); break;
                        case "--analog": device.Analogs = ParseAnalogs(next()); break;
                        case "--positions": device.SetSequence(Enumerable.Range(1, int.Parse(next())).ToList()); break;
                        case "--halved": device.LocationNamesHalved = true; break;
                        case "--stopped": running = false; break;
                        case "--quiet": quiet = true; break;
                        default:
                            Console.Error.WriteLine("Unknown option {0}", arg);
                            return 2;
                    }
                }
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("Bad arguments: {0}", ex.Message);
                return 2;
            }

            device.Begin(running, records);
            var server = new ModbusTcpServer(device, port);
            if (!quiet)
                server.Log = Console.Out;
            server.Start();
            Console.WriteLine("Star counter stand-in: {0} \"{1}\" serial {2}, map {3}, unit {4} on 127.0.0.1:{5}",
                device.ProductName, device.ModelName, device.SerialNumber, device.MapVersion, device.Address, server.Port);
            ModbusAsciiServer asciiServer = null;
            if (ascii != null)
            {
                asciiServer = new ModbusAsciiServer(device, ascii, server.Process);
                asciiServer.Start();
                Console.WriteLine("Modbus ASCII on {0}", ascii);
            }
            Console.Out.Flush();

            var exit = new ManualResetEvent(false);
            Console.CancelKeyPress += (sender, e) => { e.Cancel = true; exit.Set(); };
            exit.WaitOne();
            server.Stop();
            if (asciiServer != null)
                asciiServer.Stop();
            device.End();
            return 0;
        }

        private static AnalogChannel[] ParseAnalogs(string text)
        {
            var list = new List<AnalogChannel>();
            foreach (string item in text.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] parts = item.Split(':');
                list.Add(new AnalogChannel(parts[0], parts.Length > 1 ? parts[1] : string.Empty,
                    parts.Length > 2 ? double.Parse(parts[2], CultureInfo.InvariantCulture) : 0.0));
            }
            return list.ToArray();
        }
    }
}
