// Stand-in for the Modbus ASCII side of a Star particle counter on a serial line: ':' + upper-case
// hex of (unit id, request PDU, LRC) + CR LF, answered with the same request handling as the TCP
// side. Frames with a wrong LRC or for another unit id go unanswered, as on a shared bus. The line
// is a path opened as a plain file (on Unix the device side of a socat pty pair).
using System;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;

namespace StarCounter
{
    public class ModbusAsciiServer
    {
        private readonly StarDevice m_device;
        private readonly Func<byte[], byte[]> m_process;
        private readonly string m_path;
        private FileStream m_stream;
        private volatile bool m_stopping;

        public ModbusAsciiServer(StarDevice device, string path, Func<byte[], byte[]> process)
        {
            m_device = device;
            m_path = path;
            m_process = process;
        }

        public void Start()
        {
            m_stream = new FileStream(m_path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
            var thread = new Thread(Serve) { IsBackground = true, Name = "StarCounter ascii" };
            thread.Start();
        }

        public void Stop()
        {
            m_stopping = true;
            m_stream.Dispose();
        }

        private void Serve()
        {
            var line = new StringBuilder();
            var buffer = new byte[256];
            try
            {
                while (!m_stopping)
                {
                    int n = m_stream.Read(buffer, 0, buffer.Length);
                    if (n <= 0)
                    {
                        Thread.Sleep(10);
                        continue;
                    }
                    for (int i = 0; i < n; i++)
                    {
                        char c = (char)buffer[i];
                        if (c == ':')
                            line.Length = 0;
                        else if (c == '\n')
                        {
                            Answer(line.ToString().TrimEnd('\r'));
                            line.Length = 0;
                        }
                        else
                            line.Append(c);
                    }
                }
            }
            catch (IOException)
            {
            }
            catch (ObjectDisposedException)
            {
            }
        }

        private void Answer(string hex)
        {
            if (hex.Length < 6 || hex.Length % 2 != 0)
                return;
            var frame = new byte[hex.Length / 2];
            for (int i = 0; i < frame.Length; i++)
                if (!byte.TryParse(hex.Substring(2 * i, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out frame[i]))
                    return;
            if (Lrc(frame, frame.Length - 1) != frame[frame.Length - 1] || frame[0] != m_device.Address)
                return;

            var pdu = new byte[frame.Length - 2];
            Buffer.BlockCopy(frame, 1, pdu, 0, pdu.Length);
            byte[] reply = m_process(pdu);
            var answer = new byte[reply.Length + 2];
            answer[0] = frame[0];
            Buffer.BlockCopy(reply, 0, answer, 1, reply.Length);
            answer[answer.Length - 1] = Lrc(answer, answer.Length - 1);

            var text = new StringBuilder(":");
            foreach (byte b in answer)
                text.Append(b.ToString("X2", CultureInfo.InvariantCulture));
            byte[] bytes = Encoding.ASCII.GetBytes(text.Append("\r\n").ToString());
            m_stream.Write(bytes, 0, bytes.Length);
            m_stream.Flush();
        }

        /// <summary>Two's complement of the 8-bit sum of the first count bytes.</summary>
        private static byte Lrc(byte[] bytes, int count)
        {
            int sum = 0;
            for (int i = 0; i < count; i++)
                sum += bytes[i];
            return (byte)(-sum);
        }
    }
}
