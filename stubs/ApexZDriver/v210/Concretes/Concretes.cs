// Stands in for the ApexZ driver library: records that changed with 2.1 firmware.
namespace ApexZDriver.v210.Concretes
{
    /// <summary>
    /// From 2.1 on, the current settings also name the logged-in user's group.
    /// </summary>
    public class CurrentSettings : ApexZDriver.v200.Concretes.CurrentSettings
    {
        public int? CurrentUserGroup { get; set; }
    }
}
