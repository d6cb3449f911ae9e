using System;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{
    /// <summary>
    /// Represents a Modbus message data frame.
    /// </summary>
    /// <seealso cref="ModbusFunctionCode"/>
    public abstract class ModbusMessagePacket : ModbusPacket
    {
        /// <summary>Initializes a new instance of this class.</summary>
        /// <param name="functionCode">The
        /// <see cref="ModbusFunctionCode"/>
        /// to use.</param>
        /// <param name="binary">The packet's contents.</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="binary"/>
        /// is <see langword="null"/>.</para>
        /// </exception>
        protected ModbusMessagePacket(ModbusFunctionCode functionCode, ImmutableByteBuffer binary)
            : base(binary)
        {
            // The function code is held apart from the bytes and is not checked against them;
            // callers must keep the two consistent.
            m_functionCode = functionCode;
        }

        /// <summary>
        /// Determines if this represents a
        /// response message.
        /// </summary>
        /// <returns><see langword="true"/>
        /// if this packet represents a response packet;
        /// otherwise, <see langword="false"/> if
        /// this packet represents a request packet.</returns>
        public abstract Boolean IsResponse { get; }

        /// <summary>
        /// Determines if this represents a
        /// request message.
        /// </summary>
        /// <returns><see langword="true"/>
        /// if this packet represents a request packet;
        /// otherwise, <see langword="false"/> if
        /// this packet represents a response packet.</returns>
        public Boolean IsRequest { get { return !IsResponse; } }

        /// <summary>Gets the function code.</summary>
        /// <returns>The packet's
        /// <see cref="ModbusFunctionCode"/>.</returns>
        public ModbusFunctionCode FunctionCode { get { return m_functionCode; } }

        /// <summary>
        /// IsRequest is derived as the opposite of IsResponse, so every packet is exactly one of
        /// the two.
        /// </summary>
        private ModbusFunctionCode m_functionCode;
    } // class ModbusMessagePacket
} // namespace Bribelio.Instrumentation.Modbus.Packets
