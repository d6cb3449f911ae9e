using System;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{
    /// <summary>
    /// Represents a Modbus data frame.
    /// </summary>
    public abstract class ModbusPacket
    {
        /// <summary>Initializes a new instance of this class.</summary>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="binary"/> is <see langword="null"/>.
        /// </exception>
        protected ModbusPacket(ImmutableByteBuffer binary)
        {
            // A packet always has contents, so ToString and ToBinary never see null.
            if (binary == null) throw new ArgumentNullException("binary");
            m_binary = binary;
        }

        /// <summary>Returns the string representation of this instance.</summary>
        /// <returns>The hexadecimal representation
        /// of this packet's contents.</returns>
        public override string ToString()
        {
            // The bytes are shown right to left; that is the display order for logs, not the order
            // sent on the wire.
            return m_binary.ToHexadecimalString(ByteFlow.RightToLeft);
        }

        /// <summary>Gets the packet's contents.</summary>
        /// <returns>The packet rendered as bytes.</returns>
        public ImmutableByteBuffer ToBinary()
        {
            // The buffer itself is returned, not a copy; being immutable, it cannot be changed
            // through this reference.
            return m_binary;
        }

        private ImmutableByteBuffer m_binary;
    } // class ModbusPacket
} // namespace Bribelio.Instrumentation.Modbus.Packets
