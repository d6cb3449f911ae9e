using System;

namespace Bribelio.Instrumentation.Modbus {
  /// <summary>
  /// Common slave addressing functionality for the MODBUS protocol.
  /// </summary>
  public static class ModbusSlaveAddress {
    /// <summary>
    /// Gets the smallest possible network node address a MODBUS device can have.
    /// </summary>
    public const Byte MinNodeValue = 0x01;
    /// <summary>
    /// Gets the largest possible network node address a MODBUS device can have.
    /// </summary>
    public const Byte MaxNodeValue = 0xF7;
    /// <summary>
    /// Gets the single possible MODBUS broadcast address.
    /// </summary>
    public const Byte Broadcast = 0x00;

    /// <summary>
    /// Determine if the specified integer value is a valid slave address value for requests.
    /// This value can be a valid slave network node address or the broadcast value.
    /// </summary>
    /// <param name="slaveAddress">Address value subject to test for validity.</param>
    /// <returns><b>True</b> if the specified value is a valid address value, <b>false</b> if it is not.</returns>
    public static Boolean IsValidRequestValue(Int32 slaveAddress) {
      // Requests may also go to the broadcast address 0, so they accept the range 0..247.
      return IsValidNodeValue(slaveAddress) || (slaveAddress == Broadcast);
    }

    /// <summary>
    /// Determine if the specified integer value is an invalid slave address value for requests.
    /// This value can be a valid slave network node address or the broadcast value.
    /// </summary>
    /// <param name="slaveAddress">Address value subject to test for validity.</param>
    /// <returns><b>True</b> if the specified value is an invalid address value, <b>false</b> if it is not.</returns>
    public static Boolean IsInvalidRequestValue(Int32 slaveAddress) {
      return ! IsValidRequestValue(slaveAddress);
    }

    /// <summary>
    /// Determine if the specified integer value is a valid slave address value for responses.
    /// This value can only be a valid slave network node address, and the broadcast value is not valid.
    /// </summary>
    /// <param name="slaveAddress">Address value subject to test for validity.</param>
    /// <returns><b>True</b> if the specified value is a valid address value, <b>false</b> if it is not.</returns>
    public static Boolean IsValidResponseValue(Int32 slaveAddress) {
      // A response must carry a real node address from 1 to 247; 0 is rejected because a broadcast
      // gets no reply.
      return IsValidNodeValue(slaveAddress);
    }

    /// <summary>
    /// Determine if the specified integer value is an invalid slave address value for responses.
    /// This value can only be a valid slave network node address, and the broadcast value is not valid.
    /// </summary>
    /// <param name="slaveAddress">Address value subject to test for validity.</param>
    /// <returns><b>True</b> if the specified value is an invalid address value, <b>false</b> if it is not.</returns>
    public static Boolean IsInvalidResponseValue(Int32 slaveAddress) {
      return ! IsValidResponseValue(slaveAddress);
    }

    /// <summary>
    /// Determine if the specified integer value is a valid slave address node value.
    /// </summary>
    /// <param name="slaveAddress">Address value subject to test for validity.</param>
    /// <returns><b>True</b> if the specified value is a valid address value, <b>false</b> if it is not.</returns>
    public static Boolean IsValidNodeValue(Int32 slaveAddress) {
      // The argument is Int32, so negative values and values over 255 are simply reported as
      // invalid.
      return (slaveAddress >= MinNodeValue) && (slaveAddress <= MaxNodeValue);
    }

    /// <summary>
    /// Determine if the specified integer value is an invalid slave address node value.
    /// </summary>
    /// <param name="slaveAddress">Address value subject to test for validity.</param>
    /// <returns><b>True</b> if the specified value is an invalid address value, <b>false</b> if it is not.</returns>
    public static Boolean IsInvalidNodeValue(Int32 slaveAddress) {
      return ! IsValidNodeValue(slaveAddress);
    }
  }
}
