using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

namespace Bribelio.Instrumentation
{
  /// <summary>
  /// Provides services related to BaudRate settings for a <see cref="ComPortConnection"/>.
  /// </summary>
  public static class BaudRate
  {
    /// <summary>
    /// Gets the standard COM Port baud rates.
    /// </summary>
    public static StandardBaudRates StandardValues
    {
      get { return StandardBaudRates.Instance; }
    }

    /// <summary>
    /// Indicates whether the specified baud rate is at least the minimum allowed value.
    /// </summary>
    /// <param name="baudRate">An amount of baud rate.</param>
    /// <returns><see langword="true"/> if <paramref name="baudRate"/> is at least the <see cref="MinValue"/>; otherwise <see langword="false"/>.</returns>
    /// <remarks>
    /// It is important to note that this method does not check for standard baud rate values, as custom values are 
    /// permitted (and sometimes required).
    /// </remarks>
    public static bool IsValidValue(int baudRate)
    {
      // Any rate of at least MinValue passes, including non-standard ones.
      return baudRate >= MinValue;
    }

    /// <summary>
    /// Indicates whether the specified baud rate is below the minimum allowed value.
    /// </summary>
    /// <param name="baudRate">An amount of baud rate.</param>
    /// <returns><see langword="true"/> if <paramref name="baudRate"/> is less than the <see cref="MinValue"/>; otherwise <see langword="false"/>.</returns>
    /// <remarks>
    /// It is important to note that this method does not check for standard baud rate values, as custom values are 
    /// permitted (and sometimes required).
    /// </remarks>
    public static bool IsInvalidValue(int baudRate)
    {
      return !IsValidValue(baudRate);
    }

    /// <summary>
    /// Indicates whether the specified baud rate is one of the <see cref="StandardValues"/> values.
    /// </summary>
    /// <param name="baudRate">An amount of baud rate.</param>
    /// <returns><see langword="true"/> if <paramref name="baudRate"/> is one of the <see cref="StandardValues"/>; otherwise <see langword="false"/>.</returns>
    public static bool IsStandardValue(int baudRate)
    {
      // Unlike IsValidValue, this only matches the entries in StandardValues.
      return StandardValues.Collection.Contains(baudRate);
    }

    /// <summary>
    /// Gets the minimum allowable baud rate.
    /// </summary>
    /// <value>Fifty</value>
    public const int MinValue = 50;
  }
}
