using System;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core
{
  /// <summary>
  /// Reads typed values one after another from a byte buffer, starting at Position and moving it
  /// past each value read. Multi-byte values are read in machine order (little-endian) unless
  /// SwapReadBytes (swap the bytes of each 16-bit word) or ReverseReadBytes (reverse all the
  /// value's bytes) is set.
  /// </summary>
  public class ByteBufferReader
  {
    public ByteBufferReader(BaseByteBuffer buffer)
    {
      if (buffer == null)
      {
        throw new ArgumentNullException("buffer");
      }
      m_buffer = buffer;
      m_position = 0;
      m_swapReadBytes = false;
      m_reverseReadBytes = false;
    }

    public BaseByteBuffer Buffer
    {
      get { return m_buffer; }
    }

    /// <summary>
    /// Index of the next byte to read; it may equal ByteCount, where nothing is left.
    /// </summary>
    public int Position
    {
      get { return m_position; }
      set
      {
        if (value < 0 || value > m_buffer.ByteCount)
        {
          throw new ArgumentOutOfRangeException("value");
        }
        m_position = value;
      }
    }

    public int BytesRemaining
    {
      get { return m_buffer.ByteCount - m_position; }
    }

    public bool SwapReadBytes
    {
      get { return m_swapReadBytes; }
      set { m_swapReadBytes = value; }
    }

    public bool ReverseReadBytes
    {
      get { return m_reverseReadBytes; }
      set { m_reverseReadBytes = value; }
    }

    public byte ReadByte()
    {
      byte value = m_buffer.GetByte(m_position);
      ++m_position;
      return value;
    }

    /// <summary>
    /// Reads <paramref name="count"/> bytes as they stand; swapping and reversing do not apply.
    /// </summary>
    public byte[] ReadByteRange(int count)
    {
      byte[] values = m_buffer.GetByteRange(m_position, count);
      m_position += count;
      return values;
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int")]
    public Int16 ReadInt16()
    {
      return BitConverter.ToInt16(ReadValueBytes(sizeof(Int16)), 0);
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int")]
    public Int16[] ReadInt16Range(int resultCount)
    {
      if (resultCount < 1 || resultCount * sizeof(Int16) > BytesRemaining)
      {
        throw new ArgumentOutOfRangeException("resultCount");
      }
      Int16[] values = new Int16[resultCount];
      for (int i = 0; i < resultCount; ++i)
      {
        values[i] = ReadInt16();
      }
      return values;
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int")]
    public Int32 ReadInt32()
    {
      return BitConverter.ToInt32(ReadValueBytes(sizeof(Int32)), 0);
    }

    [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "float")]
    public Single ReadSingle()
    {
      return BitConverter.ToSingle(ReadValueBytes(sizeof(Single)), 0);
    }

    /// <summary>
    /// Reads <paramref name="byteCount"/> bytes as ASCII text, which ends at the first zero byte.
    /// </summary>
    public string ReadAsciiString(int byteCount)
    {
      return new ImmutableByteBuffer(ReadByteRange(byteCount)).ToAsciiString();
    }

    private byte[] ReadValueBytes(int count)
    {
      ByteBuffer value = ByteBuffer.From(m_buffer.GetByteRange(m_position, count));
      if (m_swapReadBytes)
      {
        value.SwapBytes();
      }
      if (m_reverseReadBytes)
      {
        value.ReverseBytes();
      }
      m_position += count;
      return value.ToByteArray();
    }

    private BaseByteBuffer m_buffer;
    private int m_position;
    private bool m_swapReadBytes;
    private bool m_reverseReadBytes;
  }
}
