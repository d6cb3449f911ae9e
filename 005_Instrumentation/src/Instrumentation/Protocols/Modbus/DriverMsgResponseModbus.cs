using System;
using DortaTra.DataStructures.Instrumentation.Drivers;


namespace Instrumentation.Protocols.Modbus
{
	/// <summary>
	/// This class specifies messages for reading registers from a Modbus slave.
	/// </summary>
	public class DriverMsgResponseModbusReadRegs : DriverMsgResponse
	{
		/// <summary>
		/// Stored by reference, without a copy.
		/// </summary>
		protected short[] m_arrReadRegs;

		//
		// Constructor
		//
		public DriverMsgResponseModbusReadRegs(int iDriverID, Object objTag, DriverMsgCommand msgCommand, short[] arrReadRegs)
			: base(iDriverID, objTag, msgCommand)
		{
			// May be null when the caller supplies none; no check is made.
			this.m_arrReadRegs = arrReadRegs;
		}

		public short[] ReadRegisters
		{
			get { return this.m_arrReadRegs; }
		}
	}




	/// <summary>
	///  This class specifies messages for reading bits from a Modbus slave.
	/// </summary>
	public class DriverMsgResponseModbusReadBits : DriverMsgResponse
	{
		protected Boolean[] m_arrReadBits;


		//
		// Constructor
		//
		public DriverMsgResponseModbusReadBits(int iDriverID, Object objTag, DriverMsgCommand msgCommand, Boolean[] arrReadBits)
			: base(iDriverID, objTag, msgCommand)
		{
			// Stored by reference, without a copy; may be null.
			this.m_arrReadBits = arrReadBits;
		}

		public Boolean[] ReadBits
		{
			get { return this.m_arrReadBits; }
		}
	}




	/// <summary>
	///  This class specifies messages for Modbus exceptions.
	/// </summary>
	public class DriverMsgResponseModbusException : DriverMsgResponse
	{
		/// <summary>
		/// Modbus exception code returned by the slave in place of normal data.
		/// </summary>
		protected int m_iExceptionCode;


		//
		// Constructor
		//
		public DriverMsgResponseModbusException(int iDriverID, Object objTag, DriverMsgCommand msgCommand, int iExceptionCode)
			: base(iDriverID, objTag, msgCommand)
		{
			this.m_iExceptionCode = iExceptionCode;
		}

		public int ExceptionCode
		{
			get { return this.m_iExceptionCode; }
		}
	}
}
