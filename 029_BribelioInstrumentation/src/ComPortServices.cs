/*
 * Lists, inspects and probes serial ports by name. The name lists come from the private PortNames
 * helper and are ordered by ComPortNameComparer. The available list keeps only names that
 * IsPortAvailable could open, which means opening and closing every port. Port numbers and names
 * convert both ways through GetPortNumberFrom and GetPortNameFrom.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.IO.Ports;

namespace Bribelio.Instrumentation
{
  [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ComPort")]
  public static class ComPortServices
  {
    public static ICollection<ComPortInfo> FetchAllPorts()
    {
      var info = new List<ComPortInfo>();

      foreach (string name in FetchAllPortNames())
      {
        info.Add(ComPortInfo.From(name));
      }

      return info;
    }

    public static ICollection<string> FetchAllPortNames()
    {
      var names = new List<string>();
      names.AddRange(PortNames());
      names.Sort(new ComPortNameComparer());
      return names;
    }

    public static ICollection<string> FetchAvailablePortNames()
    {
      var names = new List<string>();

      foreach (string name in PortNames())
      {
        if (IsPortAvailable(name)) names.Add(name);
      }

      names.Sort(new ComPortNameComparer());
      return names;
    }

    /// <summary>
    /// Mono opens a port name as a path, so "COM3" (GetPortNameFrom) is the file ./COM3, e.g. a
    /// socat pty link; GetPortNames lists only /dev/tty* there.
    /// </summary>
    private static string[] PortNames()
    {
      // The system list comes first, then on Unix the COM* files in the current directory are
      // appended by bare file name.
      var names = new List<string>(SerialPort.GetPortNames());
      if (Environment.OSVersion.Platform == PlatformID.Unix)
      {
        foreach (string path in Directory.GetFiles(".", "COM*")) names.Add(Path.GetFileName(path));
      }
      return names.ToArray();
    }

    public static ComPortInfo FetchPortInfoFrom(int portNumber)
    {
      return ComPortInfo.From(portNumber);
    }

    public static ComPortInfo FetchPortInfoFrom(string portName)
    {
      return ComPortInfo.From(portName);
    }

    public static bool DoesPortExist(string portName)
    {
      // This is an exact, case-sensitive match against the full list, so 'com3' does not match
      // 'COM3'.
      return FetchAllPortNames().Contains(portName);
    }

    public static bool IsPortAvailable(int portNumber)
    {
      return IsPortAvailable(GetPortNameFrom(portNumber));
    }

    [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
    public static bool IsPortAvailable(string portName)
    {
      SerialPort port = null;
      bool isAvailable = false;

      // Available means this process could open the port at this moment. Any exception while
      // constructing or opening leaves false, and the finally block closes and disposes the port
      // so the probe does not keep it open.
      try
      {
        port = new SerialPort(portName);
        port.Open();
        isAvailable = port.IsOpen;
      }
      catch
      {
        // Don't care why, but we can assume it isn't available if there was an exception.
      }
      finally
      {
        if (port != null)
        {
          if (port.IsOpen) port.Close();
          port.Dispose();
        }
      }

      return isAvailable;
    }

    public static int GetPortNumberFrom(string portName)
    {
      if (string.IsNullOrEmpty(portName)) return -1;

      // Find the digits in the port name.
      int firstDigitPosition = 0;
      // Everything from the first digit to the end must parse as an integer. 'COM12' gives 12,
      // while 'COM1a', a name with no digit, or a value past int range gives -1.
      for (; firstDigitPosition < portName.Length; ++firstDigitPosition)
      {
        if (char.IsDigit(portName[firstDigitPosition])) break;
      }

      if (firstDigitPosition >= portName.Length) return -1;

      int number;
      if (!int.TryParse(portName.Substring(firstDigitPosition), NumberStyles.Integer, ResourceServices.InvariantCulture, out number))
      {
        return -1;
      }

      return number;
    }

    public static string GetPortNameFrom(int portNumber)
    {
      // Numbers below 1 are rejected; 3 becomes 'COM3', formatted with the invariant culture.
      if (portNumber < 1) throw new ArgumentOutOfRangeException("portNumber");
      return "COM" + portNumber.ToString(ResourceServices.InvariantCulture);
    }
  }
}
