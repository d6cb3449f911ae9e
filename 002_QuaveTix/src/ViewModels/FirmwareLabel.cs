namespace QuaveTix.ViewModels
{
	public enum FirmwareLabel
	{
		// these correspond to support for the 10, 20 and 21 net type IDs
		// (each Firmwarelabel includes support for all laower level net ids
		Fw00,
		Fw10,
		Fw20,
		Fw21
	}
}
