// Stand-in for the Modbus TCP side of a Star particle counter: MBAP framing (transaction id,
// protocol 0, length, unit id) around the function codes the drivers use: 01 read coils,
// 03 read holding registers, 04 read input registers, 05 write a coil, 06 write a register,
// 16 write registers. Requests for another unit id go unanswered, as on a shared bus.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace StarCounter
{
    public class ModbusTcpServer
    {
        private const byte IllegalFunction = 1;
        private const byte IllegalDataAddress = 2;
        private const byte IllegalDataValue = 3;

        private readonly StarDevice m_device;
        private readonly TcpListener m_listener;
        private readonly List<TcpClient> m_clients = new List<TcpClient>();
        private volatile bool m_stopping;

        public ModbusTcpServer(StarDevice device, int port)
        {
            m_device = device;
            m_listener = new TcpListener(IPAddress.Loopback, port);
        }

        public int Port { get { return ((IPEndPoint)m_listener.LocalEndpoint).Port; } }

        /// <summary>Writes one line for each request when set.</summary>
        public TextWriter Log { get; set; }

        public void Start()
        {
            m_listener.Start();
            var thread = new Thread(AcceptLoop) { IsBackground = true, Name = "StarCounter accept" };
            thread.Start();
        }

        public void Stop()
        {
            m_stopping = true;
            m_listener.Stop();
            lock (m_clients)
            {
                foreach (TcpClient client in m_clients)
                    client.Close();
                m_clients.Clear();
            }
        }

        private void AcceptLoop()
        {
            while (!m_stopping)
            {
                TcpClient client;
                try
                {
                    client = m_listener.AcceptTcpClient();
                }
                catch (SocketException)
                {
                    return;
                }
                catch (ObjectDisposedException)
                {
                    return;
                }
                lock (m_clients)
                    m_clients.Add(client);
                var thread = new Thread(() => Serve(client)) { IsBackground = true, Name = "StarCounter client" };
                thread.Start();
            }
        }

        private void Serve(TcpClient client)
        {
            try
            {
                using (client)
                {
                    NetworkStream stream = client.GetStream();
                    var header = new byte[7];
                    while (!m_stopping)
                    {
                        if (!ReadFully(stream, header, 7))
                            return;
                        int transaction = (header[0] << 8) | header[1];
                        int protocol = (header[2] << 8) | header[3];
                        int length = (header[4] << 8) | header[5];
                        byte unit = header[6];
                        if (length < 2 || length > 254)
                            return;
                        var pdu = new byte[length - 1];
                        if (!ReadFully(stream, pdu, pdu.Length))
                            return;
                        if (protocol != 0 || unit != m_device.Address)
                            continue;

                        byte[] reply = Process(pdu);
                        var frame = new byte[7 + reply.Length];
                        frame[0] = (byte)(transaction >> 8);
                        frame[1] = (byte)transaction;
                        frame[4] = (byte)((reply.Length + 1) >> 8);
                        frame[5] = (byte)(reply.Length + 1);
                        frame[6] = unit;
                        Buffer.BlockCopy(reply, 0, frame, 7, reply.Length);
                        stream.Write(frame, 0, frame.Length);
                    }
                }
            }
            catch (IOException)
            {
            }
            catch (ObjectDisposedException)
            {
            }
            finally
            {
                lock (m_clients)
                    m_clients.Remove(client);
            }
        }

        /// <summary>Answers one request PDU with a reply PDU (or an exception reply).</summary>
        public byte[] Process(byte[] pdu)
        {
            byte function = pdu[0];
            // In this stub, a request shorter than five bytes gets exception 03 (illegal data
            // value) whatever its function code. The Modbus application protocol checks the
            // function code first, so an unsupported code there gets exception 01 (illegal
            // function) even when the request is short.
            if (pdu.Length < 5)
                return Exception(function, IllegalDataValue);
            int address = (pdu[1] << 8) | pdu[2];
            int value = (pdu[3] << 8) | pdu[4];

            switch (function)
            {
                case 1:
                {
                    if (value < 1 || value > 2000)
                        return Exception(function, IllegalDataValue);
                    var reply = new byte[2 + (value + 7) / 8];
                    reply[0] = function;
                    reply[1] = (byte)(reply.Length - 2);
                    for (int i = 0; i < value; i++)
                        if (m_device.ReadCoil(address + i + 1))
                            reply[2 + i / 8] |= (byte)(1 << (i % 8));
                    Trace("read coils {0} x{1}", address + 1, value);
                    return reply;
                }
                case 3:
                case 4:
                {
                    if (value < 1 || value > 125)
                        return Exception(function, IllegalDataValue);
                    int first = address + (function == 3 ? 40001 : 30001);
                    var reply = new byte[2 + 2 * value];
                    reply[0] = function;
                    reply[1] = (byte)(2 * value);
                    for (int i = 0; i < value; i++)
                    {
                        ushort reg = function == 3 ? m_device.ReadHolding(first + i) : m_device.ReadInput(first + i);
                        reply[2 + 2 * i] = (byte)(reg >> 8);
                        reply[3 + 2 * i] = (byte)reg;
                    }
                    if (function == 4 && first <= 30001 && first + value > 30001)
                        m_device.RecordRead();
                    Trace("read {0} x{1}", first, value);
                    return reply;
                }
                case 5:
                {
                    if (value != 0xFF00 && value != 0x0000)
                        return Exception(function, IllegalDataValue);
                    if (!m_device.WriteCoil(address + 1, value == 0xFF00))
                        return Exception(function, IllegalDataAddress);
                    Trace("coil {0} = {1}", address + 1, value == 0xFF00 ? "on" : "off");
                    return Echo(pdu, 5);
                }
                case 6:
                {
                    if (!m_device.WriteHolding(address + 40001, (ushort)value))
                        return Exception(function, address == 1 ? IllegalDataValue : IllegalDataAddress);
                    Trace("write {0} = {1}", address + 40001, (short)value);
                    return Echo(pdu, 5);
                }
                case 16:
                {
                    // In this stub, the byte count in pdu[5] is never compared with 2 × quantity,
                    // so a write whose byte count disagrees is accepted as long as enough data
                    // follows. The Modbus application protocol requires the byte count to equal
                    // twice the quantity and answers exception 03 otherwise.
                    if (value < 1 || value > 123 || pdu.Length < 6 + 2 * value)
                        return Exception(function, IllegalDataValue);
                    for (int i = 0; i < value; i++)
                    {
                        var reg = (ushort)((pdu[6 + 2 * i] << 8) | pdu[7 + 2 * i]);
                        if (!m_device.WriteHolding(address + 40001 + i, reg))
                            return Exception(function, IllegalDataAddress);
                    }
                    Trace("write {0} x{1}", address + 40001, value);
                    return Echo(pdu, 5);
                }
                default:
                    return Exception(function, IllegalFunction);
            }
        }

        private void Trace(string format, params object[] args)
        {
            TextWriter log = Log;
            if (log != null)
                log.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff ") + string.Format(format, args));
        }

        private static byte[] Echo(byte[] pdu, int count)
        {
            var reply = new byte[count];
            Buffer.BlockCopy(pdu, 0, reply, 0, count);
            return reply;
        }

        private static byte[] Exception(byte function, byte code)
        {
            return new[] { (byte)(function | 0x80), code };
        }

        private static bool ReadFully(Stream stream, byte[] buffer, int count)
        {
            int read = 0;
            while (read < count)
            {
                int n = stream.Read(buffer, read, count - read);
                if (n <= 0)
                    return false;
                read += n;
            }
            return true;
        }
    }
}
