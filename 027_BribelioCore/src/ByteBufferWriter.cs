using System;
using System.Collections.Generic;

namespace Bribelio.Core
{
  /// <summary>
  /// Appends typed values to a byte buffer. Multi-byte values are written in machine order
  /// (little-endian) unless SwapWrittenBytes (swap the bytes of each 16-bit word) or
  /// ReverseWrittenBytes (reverse all the value's bytes) is set; both settings also apply to a
  /// byte sequence written as one value.
  /// </summary>
  public class ByteBufferWriter
  {
    public ByteBufferWriter(ByteBuffer buffer)
    {
      if (buffer == null)
      {
        throw new ArgumentNullException("buffer");
      }
      m_buffer = buffer;
      m_swapWrittenBytes = false;
      m_reverseWrittenBytes = false;
    }

    public ByteBuffer Buffer
    {
      get { return m_buffer; }
    }

    public bool SwapWrittenBytes
    {
      get { return m_swapWrittenBytes; }
      set { m_swapWrittenBytes = value; }
    }

    public bool ReverseWrittenBytes
    {
      get { return m_reverseWrittenBytes; }
      set { m_reverseWrittenBytes = value; }
    }

    public void Write(byte value)
    {
      m_buffer.Append(value);
    }

    public void Write(Int16 value)
    {
      Write(BitConverter.GetBytes(value));
    }

    public void Write(IEnumerable<byte> values)
    {
      if (values == null)
      {
        throw new ArgumentNullException("values");
      }
      ByteBuffer value = ByteBuffer.From(values);
      if (m_swapWrittenBytes)
      {
        value.SwapBytes();
      }
      if (m_reverseWrittenBytes)
      {
        value.ReverseBytes();
      }
      m_buffer.Append(value);
    }

    private ByteBuffer m_buffer;
    private bool m_swapWrittenBytes;
    private bool m_reverseWrittenBytes;
  }
}
