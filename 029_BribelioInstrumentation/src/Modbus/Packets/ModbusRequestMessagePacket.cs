using Bribelio.Core;
using System;

namespace Bribelio.Instrumentation.Modbus.Packets {
    /// <summary>
    /// Children of this class represent MODBUS request packets of
    /// various types.
    /// <para>
    /// Since subclasses of this class are created by our MODBUS
	/// parsing logic in the parent <see cref="ModbusMessagePacket" />
	/// class, all subclasses must implement a consctructor that
	/// matches the constructor of this class that is used by the
	/// <see cref="ModbusMessagePacket.ReadFrom"/> method.
	/// Currently all children use the default parent constructor.
	/// </para>
    /// </summary>
    public abstract class ModbusRequestMessagePacket : ModbusMessagePacket {
        /// <summary>
        /// Constructor. This will usually not be called by client code.
        /// </summary>
        protected ModbusRequestMessagePacket(ModbusFunctionCode functionCode,
			ImmutableByteBuffer binary) : base(functionCode, binary) {}

        /// <see cref="ModbusMessagePacket.IsResponse"/>
        public override bool IsResponse { get { return false; } }

        /// <summary>
        /// Builds the exception response that answers this request with the given code. Throws
        /// ArgumentException when the code is None.
        /// </summary>
        public ExceptionResponsePacket ToExceptionResponse(ModbusExceptionCode exceptionCode) {
            // None means no error, so a reply carrying it could not signal a failure.
            if (exceptionCode.Equals(ModbusExceptionCode.None)) {
                throw new ArgumentException("You cannot create a MODBUS exception response with an exception" +
					" code of None/Zero.", "exceptionCode");
			}
			// The reply reuses this request's function code so it pairs with it.
			return ExceptionResponsePacket.From(FunctionCode, exceptionCode);
		}
	}
}
