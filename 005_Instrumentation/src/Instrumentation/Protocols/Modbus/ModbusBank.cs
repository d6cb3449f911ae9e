/*
 * Selects one of the four Modbus data tables, or None.
 */
namespace Instrumentation.Protocols.Modbus
{
	public enum ModbusBank
	{
		None           = 0,
		BitCoil        = 1,
		BitInput       = 2,
		RegisterHolding = 3,
		RegisterInput  = 4,
	}
}
