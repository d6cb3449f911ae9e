using System;
using System.Collections.ObjectModel;

namespace Bribelio.Instrumentation {
  /// <summary>
  /// Provides for the standardized definition of data bits.
  /// </summary>
  public static class DataBits {
    /// <summary>
    /// Gets the smallest allowable number of data bits.
    /// </summary>
    public const Int32 MinValue = Five;
    /// <summary>
    /// Gets the largest allowable number of data bits.
    /// </summary>
    public const Int32 MaxValue = Eight;
    /// <summary>
    /// Gets the number of data bits of a 5-bit data packet.
    /// </summary>
    public const Int32 Five = 5;
    /// <summary>
    /// Gets the number of data bits of a 6-bit data packet.
    /// </summary>
    public const Int32 Six = 6;
    /// <summary>
    /// Gets the number of data bits of a 7-bit data packet.
    /// </summary>
    public const Int32 Seven = 7;
    /// <summary>
    /// Gets the number of data bits of an 8-bit data packet.
    /// </summary>
    public const Int32 Eight = 8;

    private static ReadOnlyCollection<Int32> s_collection;

    /// <summary>
    /// Gets the collection of all available values for data bits,
    /// ordered from smallest to largest.
    /// </summary>
    public static ReadOnlyCollection<Int32> Collection {
      get {
        // The collection is built lazily without a lock; two threads may each build one, but both
        // hold the same values.
        if (s_collection == null) {
          Int32[] values = new Int32[] {
            DataBits.Five,
            DataBits.Six,
            DataBits.Seven,
            DataBits.Eight,
          };
          s_collection = new ReadOnlyCollection<Int32>(values);
        }
        return s_collection;
      }
    }

    /// <summary>
    /// Determine if the specified integer value 
    /// is a valid data bits value.
    /// </summary>
    /// <param name="dataBits">Number value subject to test for validity.</param>
    /// <returns><b>True</b> if the specified value is value, <b>false</b> if it is not.</returns>
    public static Boolean IsValidValue(Int32 dataBits) {
      // A range check is equivalent to checking membership in Collection, because the valid values
      // 5 to 8 form one unbroken run.
      return ((dataBits >= MinValue) && (dataBits <= MaxValue));
    }

    /// <summary>
    /// Determine if the specified integer value 
    /// is an invalid data bits value.
    /// </summary>
    /// <param name="dataBits">Number value subject to test for invalidity.</param>
    /// <returns><b>True</b> if the specified value is invalid, <b>false</b> if it is not.</returns>
    public static Boolean IsInvalidValue(Int32 dataBits) {
      return ! IsValidValue(dataBits);
    }
  }
}
