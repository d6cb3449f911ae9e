/*
 * Holds an ordered list of bytes and gives read-only access to it: indexing, searches for one
 * byte, for any of a set or for a back-to-back series, typed reads of integers and floating-point
 * values, and ASCII, binary and hexadecimal text. Every typed read goes through GetByteRange, so
 * its bounds checks apply to all of them, and BitConverter decodes the copied bytes. Derived
 * classes fill the list through the protected Collection property. The protected copy constructor
 * shares the source's list, while Clone makes an independent copy. Equality and hashing go by byte
 * content alone.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;

namespace Bribelio.Core
{
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public abstract class BaseByteBuffer : IEnumerable<byte>, ICloneable
  {
    protected BaseByteBuffer()
    {
      m_bytes = new List<byte>();
    }

    /// <summary>
    /// Shares the source buffer's list instead of copying it, so both buffers see the same bytes;
    /// use Clone for an independent copy.
    /// </summary>
    protected BaseByteBuffer(BaseByteBuffer buffer)
    {
      m_bytes = buffer.m_bytes;
    }

    [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
    protected List<byte> Collection
    {
      get { return m_bytes; }
    }

    public byte this[int index]
    {
      get { return m_bytes[index]; }
    }

    public int IndexOf(byte value)
    {
      return m_bytes.IndexOf(value);
    }

    /// <summary>
    /// Searches this buffer for each of the <paramref name="values"/> in turn.
    /// </summary>
    /// <param name="values">The collection of values to search for.</param>
    /// <returns>
    /// The index in this buffer of the first of <paramref name="values"/> that's present,
    /// or <c>-1</c> if there is no match.
    /// </returns>
    public int IndexOfAny(IEnumerable<byte> values)
    {
      // Values are tried in their own order, not the buffer's: for buffer 5,7 and values 7,5 the
      // result is 1, not 0.
      foreach (byte value in values)
      {
        Int32 index = IndexOf(value);
        if (index >= 0)
        {
          return index;
        }
      }
      return -1;
    }

    /// <summary>
    /// Finds the first instance when the specified series of <paramref name="values"/> occur
    /// in order and back to back in this <c>ByteBuffer</c>.  The entire series must be present
    /// in order to count as a match.  This method does not do pattern matches; you must specify
    /// a literal value.
    /// </summary>
    /// <param name="values">The ordered list of <c>byte</c> values that identifies the pattern you're looking for.</param>
    /// <returns>
    /// The index of the first value in this buffer that marks the start of the series of values
    /// that you specified.
    /// </returns>
    public int IndexOfSeries(IEnumerable<byte> values)
    {
      if (values == null)
      {
        return -1;
      }

      // Copying into a list enumerates the caller's sequence only once and yields an enumerator
      // that supports Reset.
      values = new List<byte>(values);
      using (IEnumerator<byte> series = values.GetEnumerator())
      {
        if (!series.MoveNext())
        {
          // There were no values in the enumeration that we got, so return no match.
          return -1;
        }

        Boolean anyMatch = false;
        // Each start index is tried in turn, and after a partial match fails, scanning resumes at
        // i + 1, so overlapping starts are found. For buffer 1,2,1,2,3 and series 1,2,3, the
        // attempt at 0 fails on the third byte and the attempt at 2 succeeds, returning 2.
        for (Int32 i = 0; i < m_bytes.Count; ++i)
        {
          if (m_bytes[i] == series.Current)
          {
            anyMatch = true;
            Int32 nextByteIndex = i + 1;
            while (series.MoveNext())
            {
              // Running past the end of the buffer counts as a mismatch, so a series that would be
              // cut short at the end never matches.
              if (nextByteIndex >= m_bytes.Count || m_bytes[nextByteIndex] != series.Current)
              {
                anyMatch = false;
                break;
              }
              ++nextByteIndex;
            }
            // A one-byte series never enters the while loop, so it matches at the first equal
            // byte.
            if (anyMatch)
            {
              // Found a match to the series.
              return i;
            }

            // Try to find another match.
            series.Reset();
            // Reset restarts the series at its first byte for the next i; the series is a
            // list copy, so Reset is supported.
            series.MoveNext();
          }
        }
      }
      return -1;
    }

    public bool Contains(byte value)
    {
      return m_bytes.Contains(value);
    }

    public bool ContainsAny(IEnumerable<byte> values)
    {
      return (IndexOfAny(values) >= 0);
    }

    public bool ContainsSeries(IEnumerable<byte> values)
    {
      return (IndexOfSeries(values) >= 0);
    }

    public bool IsEmpty
    {
      get { return (m_bytes.Count <= 0); }
    }

    public Int32 ByteCount
    {
      get { return m_bytes.Count; }
    }

    public byte GetByte(int index)
    {
      return m_bytes[index];
    }

    public byte[] GetByteRange(int index, int count)
    {
      // These checks reject every call on an empty buffer and any count of zero. A valid call
      // returns a fresh copy of the bytes from index through index + count - 1.
      if (index < 0 || index >= m_bytes.Count)
      {
        throw new ArgumentOutOfRangeException("index");
      }
      if (count < 1 || (index + count) > m_bytes.Count)
      {
        throw new ArgumentOutOfRangeException("count");
      }
      byte[] values = new byte[count];
      m_bytes.CopyTo(index, values, 0, count);
      return values;
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public char GetAsciiChar(int byteIndex)
    {
      // Decodes a single byte with the ASCII encoding; bytes above 127 come back as that
      // encoding's replacement character.
      return Encoding.ASCII.GetChars(GetByteRange(byteIndex, 1))[0];
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Int16 GetInt16(int byteIndex)
    {
      // BitConverter reads in the machine's byte order, so on a little-endian machine the byte at
      // byteIndex is the low-order byte.
      return BitConverter.ToInt16(GetByteRange(byteIndex, sizeof(Int16)), 0);
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Int16[] GetInt16Range(int byteIndex, int resultCount)
    {
      // For byteIndex 4 and resultCount 3, six bytes are copied from index 4 and the values are
      // read at offsets 0, 2 and 4 of that copy. A resultCount of zero fails the count check in
      // GetByteRange.
      byte[] bytes = GetByteRange(byteIndex, resultCount*sizeof(Int16));
      Int16[] values = new Int16[resultCount];
      for (int i = 0; i < resultCount; ++i)
      {
        values[i] = BitConverter.ToInt16(bytes, i*sizeof(Int16));
      }
      return values;
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Int32 GetInt32(Int32 byteIndex)
    {
      return BitConverter.ToInt32(GetByteRange(byteIndex, sizeof(Int32)), 0);
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Int32[] GetInt32Range(int byteIndex, int resultCount)
    {
      // Same layout as GetInt16Range, with 4-byte steps; the Int64, Single and Double range
      // methods below use 8-, 4- and 8-byte steps.
      byte[] bytes = GetByteRange(byteIndex, resultCount*sizeof(Int32));
      Int32[] values = new Int32[resultCount];
      for (int i = 0; i < resultCount; ++i)
      {
        values[i] = BitConverter.ToInt32(bytes, i*sizeof(Int32));
      }
      return values;
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Int64 GetInt64(int byteIndex)
    {
      return BitConverter.ToInt64(GetByteRange(byteIndex, sizeof(Int64)), 0);
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Int64[] GetInt64Range(int byteIndex, int resultCount)
    {
      byte[] bytes = GetByteRange(byteIndex, resultCount*sizeof(Int64));
      Int64[] values = new Int64[resultCount];
      for (int i = 0; i < resultCount; ++i)
      {
        values[i] = BitConverter.ToInt64(bytes, i*sizeof(Int64));
      }
      return values;
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Single GetSingle(int byteIndex)
    {
      return BitConverter.ToSingle(GetByteRange(byteIndex, sizeof(Single)), 0);
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Single[] GetSingleRange(int byteIndex, int resultCount)
    {
      byte[] bytes = GetByteRange(byteIndex, resultCount*sizeof(Single));
      Single[] values = new Single[resultCount];
      for (int i = 0; i < resultCount; ++i)
      {
        values[i] = BitConverter.ToSingle(bytes, i*sizeof(Single));
      }
      return values;
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Double GetDouble(int byteIndex)
    {
      return BitConverter.ToDouble(GetByteRange(byteIndex, sizeof(Double)), 0);
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
    public Double[] GetDoubleRange(int byteIndex, int resultCount)
    {
      byte[] bytes = GetByteRange(byteIndex, resultCount*sizeof(Double));
      Double[] values = new Double[resultCount];
      for (int i = 0; i < resultCount; ++i)
      {
        values[i] = BitConverter.ToDouble(bytes, i*sizeof(Double));
      }
      return values;
    }

    public IEnumerator<byte> GetEnumerator()
    {
      // Enumerates the live list, so adding bytes through Collection during enumeration makes the
      // List enumerator throw.
      return (m_bytes.GetEnumerator());
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
      return GetEnumerator();
    }

    public override string ToString()
    {
      // The default text is hexadecimal, left to right.
      return ToHexadecimalString();
    }

    public string ToAsciiString()
    {
      // The text ends at the first zero byte: for five bytes with a zero at index 3, the length is
      // 3 and only the first three bytes are decoded. With no zero the whole buffer is used, and
      // an empty buffer or a leading zero gives an empty string.
      Int32 length = IndexOf(0);
      if (length < 0)
      {
        length = ByteCount;
      }
      if (length < 1)
      {
        return string.Empty;
      }
      return Encoding.ASCII.GetString(m_bytes.ToArray(), 0, length);
    }

    public string ToBinaryString()
    {
      return ToBinaryString(ByteFlow.LeftToRight);
    }

    public string ToBinaryString(ByteFlow flow)
    {
      StringBuilder sb = new StringBuilder();
      // Any flow other than LeftToRight emits the bytes last to first, while the bits inside each
      // byte keep their order. PadLeft keeps eight digits per byte, so bytes 1,2 give
      // 0000000100000010, or 0000001000000001 in reverse.
      if (flow == ByteFlow.LeftToRight)
      {
        for (int i = 0; i < m_bytes.Count; ++i)
        {
          sb.Append(Convert.ToString(m_bytes[i], 2).PadLeft(8, '0'));
        }
      }
      else
      {
        for (int i = (m_bytes.Count - 1); i >= 0; --i)
        {
          sb.Append(Convert.ToString(m_bytes[i], 2).PadLeft(8, '0'));
        }
      }
      return sb.ToString();
    }

    public string ToHexadecimalString()
    {
      return ToHexadecimalString(ByteFlow.LeftToRight);
    }

    public string ToHexadecimalString(ByteFlow flow)
    {
      CultureInfo invariantCulture = CultureInfo.InvariantCulture;
      StringBuilder sb = new StringBuilder();
      // Each byte becomes two uppercase digits under the invariant culture: bytes 10,255 give
      // 0AFF, or FF0A in reverse flow.
      if (flow == ByteFlow.LeftToRight)
      {
        for (Int32 i = 0; i < m_bytes.Count; ++i)
        {
          sb.Append(m_bytes[i].ToString("X2", invariantCulture));
        }
      }
      else
      {
        for (Int32 i = (m_bytes.Count - 1); i >= 0; --i)
        {
          sb.Append(m_bytes[i].ToString("X2", invariantCulture));
        }
      }
      return sb.ToString();
    }

    public byte[] ToByteArray()
    {
      return m_bytes.ToArray();
    }

    public object Clone()
    {
      // MemberwiseClone copies derived fields too, but only the reference to the list, so the list
      // is replaced with a new copy to keep the clone independent.
      BaseByteBuffer clone = (BaseByteBuffer)MemberwiseClone();
      clone.m_bytes = new List<byte>();
      foreach (byte b in m_bytes)
      {
        clone.m_bytes.Add(b);
      }
      return clone;
    }

    public override int GetHashCode()
    {
      // Hash is of the contents, so buffers equal by content hash the same.
      int hash = 17;
      // Folds the bytes with multiplier 31 from seed 17 and wraps on overflow: bytes 1,2 give
      // (17*31+1)*31+2 = 16370.
      foreach (byte b in m_bytes)
      {
        hash = unchecked(hash * 31 + b);
      }
      return hash;
    }

    public bool Equals(BaseByteBuffer buffer)
    {
      if (buffer == null)
      {
        return false;
      }
      // Only the length and byte values count. The runtime type is not compared, so any two
      // derived buffers holding the same bytes are equal.
      if (m_bytes.Count != buffer.m_bytes.Count)
      {
        return false;
      }
      for (int i = 0; i < m_bytes.Count; ++i)
      {
        if (m_bytes[i] != buffer.m_bytes[i])
        {
          return false;
        }
      }
      return true;
    }

    public bool Equals(IEnumerable<byte> bytes)
    {
      if (bytes == null)
      {
        return false;
      }
      // Another buffer is compared directly. Any other sequence is copied into a MemberwiseClone
      // of this buffer with a fresh list, because the abstract type can't be created directly, and
      // is then compared byte by byte.
      BaseByteBuffer buffer = bytes as BaseByteBuffer;
      if (buffer == null)
      {
        buffer = MemberwiseClone() as BaseByteBuffer;
        buffer.m_bytes = new List<byte>();
        buffer.m_bytes.AddRange(bytes);
      }
      return Equals(buffer);
    }

    public override bool Equals(object obj)
    {
      // Null and objects that aren't byte sequences become null here and so compare unequal.
      return Equals(obj as IEnumerable<byte>);
    }

    public bool NotEquals(IEnumerable<byte> bytes)
    {
      return !Equals(bytes);
    }

    /// <summary>
    /// May be shared with other buffers built through the protected copy constructor.
    /// </summary>
    private List<byte> m_bytes;
  }
}
