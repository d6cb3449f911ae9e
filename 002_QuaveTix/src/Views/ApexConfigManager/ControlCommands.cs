/*
 * Lists three commands: ConnectToApexZ, opening a config file and saving config files.
 */
namespace QuaveTix.Views.ApexConfigManager
{
	public enum ControlCommands
	{
		ConnectToApexZ,
		OpenConfigFile,
		SaveConfigFiles
	}
}
