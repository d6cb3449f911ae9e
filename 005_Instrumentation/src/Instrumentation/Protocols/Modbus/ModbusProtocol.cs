/*
 * Modbus serial framing choice: ASCII is 0, RTU is 1.
 */
namespace Instrumentation.Protocols.Modbus
{
	public enum ModbusProtocol
	{
		ASCII = 0,
		RTU = 1
	}
}
