/*
 * Turns a finished Modbus 'Read Bits' exchange into a read-only bit collection that starts at the
 * request's address.
 */
using System;
using Bribelio.Instrumentation.Modbus.Packets;

namespace Bribelio.Instrumentation.Modbus
{
  public class ModbusBitRequestResult : ModbusRequestResult
  {
    public ModbusBitRequestResult()
    {
    }

    public ModbusBitRequestResult(ModbusCommunicationsResult communicationsResult)
      : base(communicationsResult)
    {
      // A failed exchange leaves m_bits null, which is why the Bits getter throws rather than
      // returning it.
      if (HasFailed) return;

      var sent = communicationsResult.SentPacket.Message as ReadBitsRequestPacket;
      var received = communicationsResult.Received.Packet.Message as ReadBitsResponsePacket;

      if (sent == null || received == null)
      {
        throw new InvalidOperationException("The ModbusBitRequestResult constructor only accepts 'Read Bits' packets.");
      }

      var bits = new ModbusBitCollection(sent.StartingAddress);

      // Copies exactly the requested count by index. With 10 bits requested, only response entries
      // 0 to 9 are kept and any further entries in the response are ignored.
      for (int i = 0; i < sent.BitCount; ++i)
      {
        bits.Add(received.Bits[i]);
      }

      m_bits = new ReadOnlyModbusBitCollection(bits);
    }

    public ReadOnlyModbusBitCollection Bits
    {
      get
      {
        if (HasFailed) throw new InvalidOperationException("You cannot read the Bits property if the request operation failed.");
        return m_bits;
      }
    }

    private ReadOnlyModbusBitCollection m_bits;
  }
}
