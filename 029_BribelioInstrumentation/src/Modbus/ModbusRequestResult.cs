/*
 * Turns a Modbus request/response exchange into a pass or fail OperationResult while keeping the
 * raw communications result for callers. The static check runs in the constructor and stops at the
 * first problem, and ExceptionCode reads the device's exception reply, if there is one.
 */
#region Using Directives

using System;

using Bribelio.Core.Operations;
using Bribelio.Instrumentation.Modbus.Packets;

#endregion

namespace Bribelio.Instrumentation.Modbus
{
	public class ModbusRequestResult : OperationResult
	{
		private ModbusCommunicationsResult m_communicationsResult;

		public ModbusRequestResult()
			: base(false)
		{
			m_communicationsResult = new ModbusCommunicationsResult();
		}

		/// <summary>
		/// Throws ArgumentNullException for a null result, because GetCoreResultFrom runs before
		/// this body.
		/// </summary>
		public ModbusRequestResult(ModbusCommunicationsResult communicationsResult)
			: base(GetCoreResultFrom(communicationsResult))
		{ m_communicationsResult = communicationsResult; }

		public ModbusCommunicationsResult Communications
		{
			get { return m_communicationsResult; }
		}

		public ModbusExceptionCode ExceptionCode
		{
			get
			{
				// Gives ModbusExceptionCode.None both when nothing was received and when the reply
				// was a normal response.
				ExceptionResponsePacket exceptionPacket = null;

				// NOTE: Null checks are explicit since this association may be used by callers to determine
				//  whether or not the request was for a Slave (as opposed to a Server) device.
				if (m_communicationsResult.Received != null
					&& m_communicationsResult.Received.Packet != null)
				{ exceptionPacket = m_communicationsResult.Received.Packet.Message as ExceptionResponsePacket; }

				if (exceptionPacket == null)
				{ return ModbusExceptionCode.None; }

				return exceptionPacket.ExceptionCode;
			}
		}

		/// <summary>
		/// Checks in order: transport failure, receive failure, no reply (reported as a timeout),
		/// an exception reply, a function code mismatch, and a read reply shorter than requested.
		/// Otherwise the result succeeds with the communications message.
		/// </summary>
		private static OperationResult GetCoreResultFrom(ModbusCommunicationsResult communicationsResult)
		{
			if (communicationsResult == null)
			{ throw new ArgumentNullException("communicationsResult"); }

			if (communicationsResult.HasFailed)
			{ return OperationResults.FailedWith(communicationsResult.Message); }

			// Slave address 0 is the Modbus broadcast address, which gets no reply, so every reply
			// check is skipped and the request succeeds once sent.
			if (communicationsResult.SentPacket.SlaveAddress != 0)
			{
				if (communicationsResult.Received.HasFailed)
				{ return OperationResults.FailedWith(communicationsResult.Received.Message); }

				if (communicationsResult.Received.Packet == null)
				{ return OperationResults.FailedWith(Strings.CommunicationsTimeout); }

				var exceptionResponse = communicationsResult.Received.Packet.Message as ExceptionResponsePacket;
				if (exceptionResponse != null)
				{
					var message = string.Format(ResourceServices.LocalCulture, Strings.ReceivedModbusException,
						exceptionResponse.ExceptionCode.ToHexString(), exceptionResponse.ExceptionCode.Name);
					return OperationResults.FailedWith(message);
				}

				// A reply to a different function counts as a failure even when it is well formed;
				// the message names both functions.
				if (communicationsResult.SentPacket.FunctionCode != communicationsResult.Received.Packet.FunctionCode)
				{
					var message = string.Format(ResourceServices.LocalCulture, Strings.ReceivedModbusResponseUnexpected,
						communicationsResult.SentPacket.FunctionCode.Name, communicationsResult.Received.Packet.FunctionCode.Name);

					return OperationResults.FailedWith(message);
				}

				if (communicationsResult.SentPacket.Message is ReadRegistersRequestPacket)
				{
					var request = communicationsResult.SentPacket.Message as ReadRegistersRequestPacket;
					var response = communicationsResult.Received.Packet.Message as ReadRegistersResponsePacket;

					// Extra values are accepted but too few are not: asking for 10 registers and
					// getting 8 fails, and so does a reply of the wrong packet type.
					if (response == null || response.Registers.Count < request.RegisterCount)
					{
						var message = Strings.ReceivedModbusResponseMissingRequestedInfo;

						return OperationResults.FailedWith(message);
					}
				}

				if (communicationsResult.SentPacket.Message is ReadBitsRequestPacket)
				{
					var request = communicationsResult.SentPacket.Message as ReadBitsRequestPacket;
					var response = communicationsResult.Received.Packet.Message as ReadBitsResponsePacket;

					if (response == null || response.Bits.Count < request.BitCount)
					{
						var message = Strings.ReceivedModbusResponseMissingRequestedInfo;

						return OperationResults.FailedWith(message);
					}
				}
			}

			return OperationResults.SucceededWith(communicationsResult.Message);
		}
	}
}
