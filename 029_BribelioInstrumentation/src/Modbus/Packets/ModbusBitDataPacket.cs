using System;
using System.Collections.Generic;

using Bribelio.Core;
using Bribelio.Core.Collections;

namespace Bribelio.Instrumentation.Modbus.Packets {
  /// <summary>
  /// Represents a series of bit values encapsulated in a MODBUS RTU or ASCII data packet.
  /// </summary>
  public sealed class ModbusBitDataPacket : ModbusPacket {
    /// <summary>
    /// Gets the maximum number of bits that can be contained in one MODBUS packet.
    /// </summary>
    public const Int32 MaxBits = 2000;

    private ImmutableCollection<Boolean> m_bits;
    
    private ModbusBitDataPacket(ImmutableCollection<Boolean> bits, ImmutableByteBuffer binary) : base(binary) {
      m_bits = bits;
    }

    /// <summary>
    /// Gets an immutable collection of the <see cref="Boolean"/> values held by this packet.
    /// </summary>
    public ImmutableCollection<Boolean> Bits {
      get { return m_bits; }
    }

    /// <summary>
    /// Gets the MODBUS packet binary data in string form.
    /// </summary>
    /// <returns>MODBUS packet binary data in string form.</returns>
    public override String ToString() {
      return this.ToBinary().ToBinaryString(ByteFlow.RightToLeft);
    }
    
    /// <summary>
    /// Determine the number binary data bytes that will be constructed from the given number of bits.
    /// </summary>
    /// <param name="bitCount">The number of bits to convert to the byte size of the packet.</param>
    /// <returns>The number of bytes in the packet binary data that contains the given number of bits.</returns>
    /// <exception cref="ArgumentOutOfRangeException">
    /// <para><paramref name="bitCount"/> is less than one.</para>
    /// <para>- or -</para>
    /// <para><paramref name="bitCount"/> is more than <see cref="MaxBits"/>.</para></exception>
    public static Int32 ExpectedByteLengthFor(Int32 bitCount) {
      if ((bitCount < 1) || (bitCount > ModbusBitDataPacket.MaxBits)) {
        throw new ArgumentOutOfRangeException("bitCount");
      }

      // The count is rounded up to whole bytes, for example 10 bits gives 1 + 1 = 2 bytes and 2000
      // bits gives 250 bytes.
      Int32 expectedByteLength = bitCount / 8;
      if ((bitCount % 8) != 0) {
        expectedByteLength++;
      }
      return expectedByteLength;
    }

    /// <summary>
    /// Create a new MODBUS packet containing the given <paramref name="bits"/>.
    /// </summary>
    /// <param name="bits">Collection of bits that will become the contents of the packet.</param>
    /// <returns>Packet containing the given <paramref name="bits"/>.</returns>
    public static ModbusBitDataPacket From(IEnumerable<Boolean> bits) {
      return ModbusBitDataPacket.From(new ImmutableCollection<Boolean>(bits));
    }

    /// <summary>
    /// Create a new MODBUS packet containing the given <paramref name="bits"/>.
    /// </summary>
    /// <param name="bits">Collection of bits that will become the contents of the packet.</param>
    /// <returns>Packet containing the given <paramref name="bits"/>.</returns>
    /// <exception cref="ArgumentNullException"><paramref name="bits"/> is null.</exception>
    /// <exception cref="ArgumentException">
    /// <para><paramref name="bits"/>.<see cref="ImmutableCollection{T}.Count"/> is less than one.</para>
    /// <para>- or -</para>
    /// <para><paramref name="bits"/>.<see cref="ImmutableCollection{T}.Count"/> is more than <see cref="MaxBits"/>.</para>
    /// </exception>
    public static ModbusBitDataPacket From(ImmutableCollection<Boolean> bits) {
      if (bits == null) {
        throw new ArgumentNullException("bits");
      }
      if (bits.Count < 1) {
        String message = "The MODBUS packet must contain at least 1 bit value.";
        throw new ArgumentException(message, "bits");
      }
      if (bits.Count > ModbusBitDataPacket.MaxBits) {
        String message = "The MODBUS packet cannot contain more than "
          + ModbusBitDataPacket.MaxBits.ToString((IFormatProvider) ResourceServices.InvariantCulture) + " bits.";
        throw new ArgumentException(message, "bits");
      }

      ByteBuffer buffer = new ByteBuffer();
      Byte data = 0;

      Int32 i;
      for (i = 0; i < bits.Count; i++) {
        // The first bit in a byte goes in the lowest bit position, as the parser below reads it.
        if (bits[i]) {
          data |= (Byte) (1 << (i % 8));
        }

        // A full byte is flushed after every 8th bit, for example after indexes 7, 15 and so on.
        if ((i % 8) == 7) {
          buffer.Append(data);
          data = 0;
        }
      }
      // A partial last byte is appended with its unused high bits zero; with 3 bits true, false,
      // true the byte is 0b101.
      if ((i % 8) != 0) {
        buffer.Append(data);
      }

      return new ModbusBitDataPacket(bits, new ImmutableByteBuffer(buffer));
    }

    /// <summary>
    /// Receive a MODBUS packet containing bit data.
    /// </summary>
    /// <param name="binary">Received binary data from which the packet is to be parsed.</param>
    /// <returns>Wrapper around the received packet, which may be empty or incomplete if the result indicates so.</returns>
    public static ReceiveModbusPacketResult<ModbusBitDataPacket> From(ImmutableByteBuffer binary) {
      if (binary == null) {
        throw new ArgumentNullException("binary");
      }
      // An empty buffer is reported as incomplete, because there are no bits to read.
      if (binary.IsEmpty) {
        return new ReceiveModbusPacketResult<ModbusBitDataPacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
      }

      List<Boolean> bits = new List<Boolean>();

      foreach (Byte data in binary) {

        Int32 i;
        // Here the bits are read from least significant upward, the same order as packing above.
        for (i = 0; i < 8; i++) { // Little endian.
          Boolean bit = ((data & (1 << i)) == 0) ? false : true;
          // Every byte gives 8 bits, so the count is always a multiple of 8, for example 2 bytes
          // give 16 bits, including padding bits that were never sent.
          bits.Add(bit);
        }
      }

      ModbusBitDataPacket packet = new ModbusBitDataPacket(new ImmutableCollection<Boolean>(bits), binary);

      return new ReceiveModbusPacketResult<ModbusBitDataPacket>(packet);
    }
  }
}
