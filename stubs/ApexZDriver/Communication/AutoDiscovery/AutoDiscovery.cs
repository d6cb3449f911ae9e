// Stands in for the ApexZ driver library: finding instruments. Each instrument answers the datagram
// "APEXZ_DISCOVER" on its websocket port number (UDP) with its AutoDiscoverResponse as JSON. The
// stand-in asks 127.0.0.1 only, on the ports given or in the setting "ApexZDriver.DiscoveryPorts"
// (comma separated; default 8181).
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using ApexZDriver.Communication.Concretes;
using Newtonsoft.Json;

namespace ApexZDriver.Communication.AutoDiscovery
{
    /// <summary>
    /// An instrument found on the network.
    /// </summary>
    public interface ILorledorInstrument
    {
        string DeviceIp { get; }
        string Port { get; }
        string Name { get; }
        string ModelName { get; }
        string SerialNumber { get; }
    }

    public static class ApexAutoDiscovery
    {
        public static IList<int> DefaultPorts
        {
            get
            {
                var setting = ConfigurationManager.AppSettings["ApexZDriver.DiscoveryPorts"] ?? "8181";
                return setting.Split(',').Select(p => int.TryParse(p.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out var port) ? port : 0)
                    .Where(p => p > 0).ToList();
            }
        }

        /// <summary>
        /// Asks every port and gathers the answers that arrive within timeout milliseconds, one per
        /// instrument (by serial number).
        /// </summary>
        public static async Task<IList<AutoDiscoverResponse>> Discover(int timeout = 2000, IEnumerable<int> ports = null)
        {
            var found = new Dictionary<string, AutoDiscoverResponse>();
            using (var udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0)))
            {
                var request = Encoding.UTF8.GetBytes(ApexZAPI_v101.DiscoveryRequest);
                foreach (var port in ports ?? DefaultPorts)
                {
                    try
                    {
                        await udp.SendAsync(request, request.Length, new IPEndPoint(IPAddress.Loopback, port)).ConfigureAwait(false);
                    }
                    catch (SocketException)
                    {
                        // Nothing listens there.
                    }
                }

                var until = DateTime.UtcNow.AddMilliseconds(timeout);
                while (DateTime.UtcNow < until)
                {
                    var receive = udp.ReceiveAsync();
                    var finished = await Task.WhenAny(receive, Task.Delay(until - DateTime.UtcNow)).ConfigureAwait(false);
                    if (finished != receive) break;
                    UdpReceiveResult answer;
                    try
                    {
                        answer = receive.Result;
                    }
                    catch (AggregateException)
                    {
                        // A port with no listener answers with an ICMP error on some systems.
                        continue;
                    }
                    try
                    {
                        var response = JsonConvert.DeserializeObject<AutoDiscoverResponse>(Encoding.UTF8.GetString(answer.Buffer));
                        if (response == null) continue;
                        response.DeviceIp = response.DeviceIp ?? answer.RemoteEndPoint.Address.ToString();
                        response.Port = response.Port ?? answer.RemoteEndPoint.Port.ToString(CultureInfo.InvariantCulture);
                        found[response.SerialNumber ?? response.DeviceIp + ":" + response.Port] = response;
                    }
                    catch (JsonException)
                    {
                        // Not an instrument's answer.
                    }
                }
            }
            return found.Values.ToList();
        }
    }
}
