/*
 * Input-register numbers in the Modbus 3xxxx convention, where the address is the value minus
 * 30001. Most entries are two registers apart, so each occupies a register pair.
 */
namespace Instrumentation.Protocols.Lorledor
{
	public enum LorledorStarModbusInputRegister
	{
		Timestamp             = 30001,
		SampleTime            = 30003,
		Location              = 30005,
		/// <summary>
		/// Status carries the bits listed in LorledorStarModbusDataStatus.
		/// </summary>
		Status                = 30007,
		/// <summary>
		/// Sixteen particle channels run from 30009 to 30040 and sixteen analog channels from 30041
		/// to 30072. ParticleChan16 at 30039, for example, uses 30039–30040.
		/// </summary>
		ParticleChan01        = 30009,
		ParticleChan02        = 30011,
		ParticleChan03        = 30013,
		ParticleChan04        = 30015,
		ParticleChan05        = 30017,
		ParticleChan06        = 30019,
		ParticleChan07        = 30021,
		ParticleChan08        = 30023,
		ParticleChan09        = 30025,
		ParticleChan10        = 30027,
		ParticleChan11        = 30029,
		ParticleChan12        = 30031,
		ParticleChan13        = 30033,
		ParticleChan14        = 30035,
		ParticleChan15        = 30037,
		ParticleChan16        = 30039,
		AnalogChan01          = 30041,
		AnalogChan02          = 30043,
		AnalogChan03          = 30045,
		AnalogChan04          = 30047,
		AnalogChan05          = 30049,
		AnalogChan06          = 30051,
		AnalogChan07          = 30053,
		AnalogChan08          = 30055,
		AnalogChan09          = 30057,
		AnalogChan10          = 30059,
		AnalogChan11          = 30061,
		AnalogChan12          = 30063,
		AnalogChan13          = 30065,
		AnalogChan14          = 30067,
		AnalogChan15          = 30069,
		AnalogChan16          = 30071,
		/// <summary>
		/// The two Valid… counts are single registers, followed by tables starting at 31001, 32001
		/// and 33001.
		/// </summary>
		ValidAnalogChannels   = 30073,
		ValidParticleChannels = 30074,
		DataEnables           = 31001,
		DataTypes             = 32001,
		DataUnits             = 33001
	}
}
