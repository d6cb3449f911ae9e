/*
 * Builds a buffer from a copy of some or all of a byte sequence. Each constructor passes a new
 * ByteBuffer to the base and adds the chosen bytes to its list through Collection, so later
 * changes to the source sequence don't reach this buffer.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core
{
  ///<summary>
  /// Provides a <c>ByteBuffer</c> type that cannot be directly modified once you've created it.
  ///</summary>
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public class ImmutableByteBuffer : ReadOnlyByteBuffer
  {
    [SuppressMessage("Microsoft.Security", "CA2104:DoNotDeclareReadOnlyMutableReferenceTypes")]
    public static readonly ImmutableByteBuffer Empty = new ImmutableByteBuffer(new Byte[] {});

    public ImmutableByteBuffer(IEnumerable<byte> values)
      : this(values, 0)
    {
    }

    public ImmutableByteBuffer(IEnumerable<byte> values, int startIndex)
      : base(new ByteBuffer())
    {
      if (values == null)
      {
        throw new ArgumentNullException("values");
      }
      if (startIndex < 0)
      {
        throw new ArgumentOutOfRangeException("startIndex");
      }
      Int32 v = 0;
      // Skips the first startIndex items: values a,b,c with startIndex 1 keep b,c. A startIndex
      // past the end yields an empty buffer.
      foreach (byte b in values)
      {
        if (v >= startIndex)
        {
          Collection.Add(b);
        }
        ++v;
      }
    }

    public ImmutableByteBuffer(IEnumerable<byte> values, int startIndex, int count)
      : base(new ByteBuffer())
    {
      if (values == null)
      {
        throw new ArgumentNullException("values");
      }
      if (startIndex < 0)
      {
        throw new ArgumentOutOfRangeException("startIndex");
      }
      // A count of zero or less yields an empty buffer without enumerating values.
      if (count > 0)
      {
        Int32 count2 = 0;
        // Inclusive last position: startIndex 2 and count 3 give stopIndex 4, so positions 2 to 4
        // are kept, and the loop stops early instead of reading the rest. A shorter source just
        // yields fewer bytes.
        int stopIndex = (startIndex + (count - 1));
        foreach (byte b in values)
        {
          if (count2 > stopIndex)
          {
            break;
          }
          if (count2 >= startIndex)
          {
            Collection.Add(b);
          }
          ++count2;
        }
      }
    }
  }
}
