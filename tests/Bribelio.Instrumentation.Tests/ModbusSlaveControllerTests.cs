/*
 * Runs ModbusSlaveController against real sockets on the loopback interface. The first test starts
 * a scripted device on a background thread and opens a MultitaskedTcpPortConnection. It then
 * drives every step through WaitFor, which polls until the returned status ends. Afterwards it
 * checks the requests the device logged, the operations the controller reported, and that closing
 * disposes the socket. The second test uses a blocking TcpPortConnection against a listener that
 * never answers, so the read has already timed out when it returns.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using Bribelio.Core;
using Bribelio.Core.Multitasking;
using Bribelio.Core.Operations;
using Bribelio.Instrumentation;
using Bribelio.Instrumentation.Modbus;
using Xunit;

namespace Bribelio.Instrumentation.Tests
{
  public class ModbusSlaveControllerTests
  {
    /// <summary>
    /// A one-connection Modbus/TCP device on 127.0.0.1: holding register 40001+i holds 100+i. The
    /// first reply is sent twice, once under a wrong transaction id; reads past 40010 get an
    /// Illegal Data Address exception.
    /// </summary>
    private static void ServeDevice(TcpListener listener, List<string> requests)
    {
      using (TcpClient client = listener.AcceptTcpClient())
      {
        NetworkStream stream = client.GetStream();
        var frame = new byte[12];
        // Serves exactly two requests on the single accepted client. Each request sent here is a
        // 12-byte read frame, so each one is read in full before it is parsed.
        for (int n = 0; n < 2; ++n)
        {
          int read = 0;
          // Read may return fewer bytes than asked for, so this loops until 12 bytes are in. A
          // return of 0 means the peer closed.
          while (read < frame.Length)
          {
            int count = stream.Read(frame, read, frame.Length - read);
            if (count <= 0) return;
            read += count;
          }
          requests.Add(BitConverter.ToString(frame).Replace("-", ""));

          int start = (frame[8] << 8) | frame[9];
          int quantity = (frame[10] << 8) | frame[11];
          var reply = new List<byte>();
          // Bytes 8-9 hold the zero-based start and bytes 10-11 the quantity. For 40010 with count
          // 5 this is 9 + 5 = 14 > 10, so the exception reply is sent.
          if (start + quantity > 10)
          {
            // Echoes the transaction id and unit, with length 3 for the unit, 0x83 and exception
            // code 02.
            reply.AddRange(new byte[] { frame[0], frame[1], 0, 0, 0, 3, frame[6], 0x83, 0x02 });
          }
          else
          {
            // The PDU list begins with the unit byte, so pdu.Count equals the MBAP length field.
            // For start 2 and quantity 2 it holds 01 03 04 00 66 00 67, which are the values 102
            // and 103.
            var pdu = new List<byte> { frame[6], 0x03, (byte)(quantity * 2) };
            for (int i = 0; i < quantity; ++i) { pdu.Add(0); pdu.Add((byte)(100 + start + i)); }
            // For the first request only, a copy whose transaction id has its high byte raised by
            // one (0001 becomes 0101) is sent ahead of the real reply.
            if (n == 0)
            {
              reply.AddRange(new byte[] { (byte)(frame[0] + 1), frame[1], 0, 0, 0, (byte)pdu.Count });
              reply.AddRange(pdu);
            }
            reply.AddRange(new byte[] { frame[0], frame[1], 0, 0, 0, (byte)pdu.Count });
            reply.AddRange(pdu);
          }
          stream.Write(reply.ToArray(), 0, reply.Count);
        }
        // Wait for the master to close.
        stream.Read(frame, 0, frame.Length);
      }
    }

    private static void WaitFor(MultitaskedTcpPortConnection connection, IExecutionStatus status)
    {
      // Polls on the calling thread every 10 ms for up to ten seconds, giving the connection and
      // TaskManager a turn on each pass. A status still executing at the deadline fails the
      // HasEnded check instead of hanging the test.
      DateTime deadline = DateTime.Now.AddSeconds(10);
      while (status.IsExecuting && DateTime.Now < deadline)
      {
        Thread.Sleep(10);
        connection.PollExecution();
        TaskManager.ProcessAllTasks();
      }
      Assert.True(status.HasEnded);
    }

    [Fact]
    public void ReadsRegistersOverTcpAndSkipsAReplyToAnotherTransaction()
    {
      var listener = new TcpListener(IPAddress.Loopback, 0);
      listener.Start();
      var requests = new List<string>();
      // A background thread lets a stuck device not keep the test process alive. Any exception is
      // added to requests, so the later comparison shows it.
      var device = new Thread(() => { try { ServeDevice(listener, requests); } catch (Exception x) { requests.Add(x.Message); } }) { IsBackground = true };
      device.Start();

      var connection = new MultitaskedTcpPortConnection();
      var controller = new ModbusSlaveController();
      try
      {
        // Port 0 let the OS choose a free port, and that port is read back here from the listener.
        connection.ChangeSettings(new IPEndPoint(IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port));
        controller.ChangeConnection(connection, ModbusProtocol.Tcp);
        var ended = new List<IExecutionStatus>();
        // Collects the status of each ended operation, in order, for the check below.
        controller.EndedOperation += (s, e) => ended.Add(e.Status);

        var open = connection.Open();
        WaitFor(connection, open);
        Assert.True(open.Result.HasSucceeded, open.Result.Message);
        Assert.True(controller.IsConnectionOpen);

        var read = controller.ReadRegisters(1, ModbusDataAddress.FromModiconAddress(40003), 2);
        WaitFor(connection, read);
        Assert.True(read.Result.HasSucceeded, read.Result.Message);
        Assert.Equal(new short[] { 102, 103 }, read.Result.Registers.ToArray());
        Assert.Equal(40003, read.Result.Registers.StartingAddress.ToModiconAddress());

        var refused = controller.ReadRegisters(1, ModbusDataAddress.FromModiconAddress(40010), 5);
        WaitFor(connection, refused);
        Assert.True(refused.Result.HasFailed);
        Assert.Equal(ModbusExceptionCode.IllegalDataAddress, refused.Result.ExceptionCode);

        // Transaction ids count up from 1, and each request reached the device once.
        Assert.Equal(new[] { "000100000006010300020002", "000200000006010300090005" }, requests);
        // Only the two reads appear, in order; the connection's Open status is not among them.
        Assert.Equal(new IExecutionStatus[] { read, refused }, ended);

        // The private socket is fetched before closing so that it can still be examined after
        // Close.
        var socket = (Socket)typeof(TcpPortConnection).GetField("m_socket", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(connection);
        var close = connection.Close();
        WaitFor(connection, close);
        Assert.True(controller.IsConnectionClosed || controller.IsConnectionBroken);
        // Closing releases the socket.
        Assert.Throws<ObjectDisposedException>(() => socket.Available);
      }
      finally
      {
        // Runs whether or not an assertion failed. Stopping the listener releases the port.
        controller.Dispose();
        connection.Dispose();
        listener.Stop();
      }
    }

    [Fact]
    public void SilentDeviceTimesOut()
    {
      var listener = new TcpListener(IPAddress.Loopback, 0);
      listener.Start();
      var connection = new TcpPortConnection();
      var controller = new ModbusSlaveController();
      try
      {
        connection.ChangeSettings(new IPEndPoint(IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port));
        controller.ChangeConnection(connection, ModbusProtocol.Tcp);
        controller.ResponseTimeout = TimeSpan.FromMilliseconds(200);
        // The listener never accepts and never replies, but the OS still completes the TCP
        // connection, so Open succeeds at once.
        Assert.True(connection.Open().Result.HasSucceeded);

        // The blocking connection returns only when the exchange has ended.
        var read = controller.ReadRegisters(1, ModbusDataAddress.FromModiconAddress(40001), 1);
        Assert.True(read.HasEnded);
        Assert.True(read.Result.HasFailed);
        // 200 ms pass with no reply, so the failure is a communications timeout and the controller
        // is idle again.
        Assert.Equal(CommunicationsError.TimedOut, read.Result.Communications.Error);
        Assert.True(controller.IsNotExecutingOperation);
      }
      finally
      {
        controller.Dispose();
        connection.Dispose();
        listener.Stop();
      }
    }
  }
}
