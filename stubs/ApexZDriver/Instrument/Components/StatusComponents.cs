// Stands in for the ApexZ driver library: the parts of an instrument status report, shared by
// every firmware generation (member names as the callers read them).
using System;

namespace ApexZDriver.Instrument.Components
{
    public abstract class StatusBase
    {
        public DateTimeOffset time { get; set; }
        public string runningState { get; set; }
        public FlowStatus flowStatus { get; set; }
        public LaserStatus laserStatus { get; set; }
        public PhotoampStatus photoampStatus { get; set; }
        public PowerStatus powerStatus { get; set; }
        public CommStatus commStatus { get; set; }
        public LinuxStatus linuxStatus { get; set; }
        public InstrumentStatus instrumentStatus { get; set; }
    }

    public class FlowStatus
    {
        public double flowRate { get; set; }
    }

    public class LaserStatus
    {
        public double laserPower { get; set; }
        public double laserCurrent { get; set; }
        public double laserSupply { get; set; }
    }

    public class PhotoampStatus
    {
        public double photoampSupply { get; set; }
        public double photoampBackground { get; set; }
        public double photoampHealth { get; set; }
    }

    public class PowerStatus
    {
        public bool acPresent { get; set; }
        public int batteryCount { get; set; }
        public int batteryFuel { get; set; }
        public int batteryTimeToCharge { get; set; }
        public int batteryTimeToDischarge { get; set; }
        public int batteryChargeCycles { get; set; }
        public double batteryTemperature { get; set; }
    }

    public class CommStatus
    {
        public ConnectedStatus serial { get; set; }
        public NetworkStatus ethernet { get; set; }
        public WifiStatus wifi { get; set; }
        public UsbStatus usb { get; set; }
        public ConnectedStatus bluetooth { get; set; }
    }

    public class ConnectedStatus
    {
        public bool connected { get; set; }
    }

    public class NetworkStatus : ConnectedStatus
    {
        public string ip { get; set; }
        public string subnet { get; set; }
        public string gateway { get; set; }
    }

    public class WifiStatus : NetworkStatus
    {
        public string ssid { get; set; }
        public int signalStrength { get; set; }
    }

    public class UsbStatus : ConnectedStatus
    {
        public string type { get; set; }
    }

    public class LinuxStatus
    {
        public double cpuLoad { get; set; }
        public double mem { get; set; }
        public double diskRemaining { get; set; }
        public FirmwareStatus firmware { get; set; }
    }

    public class FirmwareStatus
    {
        public string main { get; set; }
        public string sib { get; set; }
        public string power { get; set; }
    }

    public class InstrumentStatus
    {
        public FlowError flowError { get; set; }
        public LaserError laserError { get; set; }
        public PhotoampError photoampError { get; set; }
        public ServiceError serviceError { get; set; }
        public InstrumentError instrumentError { get; set; }
    }

    public class FlowError
    {
        public bool all { get; set; }
        public bool badFlow { get; set; }
        public bool noFlow { get; set; }
    }

    public class LaserError
    {
        public bool all { get; set; }
        public bool laserCurrent { get; set; }
        public bool laserPower { get; set; }
        public bool laserSupply { get; set; }
        public bool laserLife { get; set; }
    }

    public class PhotoampError
    {
        public bool all { get; set; }
        public bool photoampBackground { get; set; }
        public bool photoampSupply { get; set; }
    }

    public class ServiceError
    {
        public bool calDue { get; set; }
    }

    public class InstrumentError
    {
        public bool flowTempSensor { get; set; }
    }

    /// <summary>
    /// The five record flags stored with every sample.
    /// </summary>
    public class RecordStatus
    {
        public bool flow { get; set; }
        public bool laser { get; set; }
        public bool service { get; set; }
        public bool alarm { get; set; }
        public bool warning { get; set; }
    }
}
