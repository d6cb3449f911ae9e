using System;
using System.Linq;
using Bribelio.Core;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Bribelio.Core.Tests
{
  public class ByteBufferTests
  {
    [Fact]
    public void ReaderReadsTypedValuesInOrderWithSwapAndReverse()
    {
      // 0x0102 big-endian, 0x0304 big-endian, 1 as Int32 little-endian, 1.5f, "AB\0\0".
      var buffer = ByteBuffer.FromHexadecimal("0102" + "0304" + "01000000" + "0000C03F" + "41420000" + "FF");
      var reader = new ByteBufferReader(buffer);

      reader.SwapReadBytes = true;
      Assert.Equal(0x0102, reader.ReadInt16());
      reader.SwapReadBytes = false;
      reader.ReverseReadBytes = true;
      Assert.Equal(0x0304, reader.ReadInt16());
      reader.ReverseReadBytes = false;
      Assert.Equal(1, reader.ReadInt32());
      Assert.Equal(1.5f, reader.ReadSingle());
      Assert.Equal("AB", reader.ReadAsciiString(4));
      Assert.Equal(1, reader.BytesRemaining);
      Assert.Equal(0xFF, reader.ReadByte());

      // Reading past the end throws and leaves the position where it was.
      Assert.Throws<ArgumentOutOfRangeException>(() => reader.ReadInt16());
      Assert.Equal(buffer.ByteCount, reader.Position);
    }

    [Fact]
    public void SwapActsWithinEachWordAndReverseOnTheWholeValue()
    {
      // Swapping the bytes of each word of 22 11 44 33 gives 11 22 33 44, read little-endian.
      var reader = new ByteBufferReader(ByteBuffer.FromHexadecimal("2211443322114433"));
      reader.SwapReadBytes = true;
      Assert.Equal(0x44332211, reader.ReadInt32());
      reader.SwapReadBytes = false;
      reader.ReverseReadBytes = true;
      Assert.Equal(0x22114433, reader.ReadInt32());

      var writer = new ByteBufferWriter(new ByteBuffer());
      writer.SwapWrittenBytes = true;
      writer.Write((byte)0x03);
      writer.Write((short)0x0102);
      writer.ReverseWrittenBytes = true;
      writer.SwapWrittenBytes = false;
      writer.Write((short)-2);
      Assert.Equal("03" + "0102" + "FFFE", writer.Buffer.ToHexadecimalString());
    }

    [Fact]
    public void SwapAndReverseRangesKeepOddTrailingBytes()
    {
      var buffer = ByteBuffer.FromHexadecimal("0102030405");
      buffer.SwapBytes();
      Assert.Equal("0201040305", buffer.ToHexadecimalString());

      buffer = ByteBuffer.FromHexadecimal("AABBCCDDEEFF");
      buffer.SwapWords();
      Assert.Equal("CCDDAABBEEFF", buffer.ToHexadecimalString());

      buffer = ByteBuffer.FromHexadecimal("AABBCCDDEEFF");
      buffer.ReverseWordRange(0, 3);
      Assert.Equal("EEFFCCDDAABB", buffer.ToHexadecimalString());

      Assert.Throws<ArgumentOutOfRangeException>(() => buffer.SwapByteRange(4, 3));
    }

    [Fact]
    public void HexadecimalParsingStopsAtTheFirstBadPair()
    {
      Assert.Equal("AB0C", ByteBuffer.FromHexadecimal("ab0cZZ12").ToHexadecimalString());
      Assert.Equal("BC0A", ByteBuffer.FromHexadecimal("ABC", ByteFlow.RightToLeft).ToHexadecimalString());
      Assert.Equal(2, ByteBuffer.FromHexadecimal("00FF10FF").IndexOfSeries(new byte[] { 0x10, 0xFF }));
    }

    [Fact]
    public void SeriesSearchTakesALinqSequenceAndGoesOnAfterAPartMatch()
    {
      // The first two 0x10 are not followed by 0xFF, so the series starts again twice.
      Assert.Equal(3, ByteBuffer.FromHexadecimal("10001010FF").IndexOfSeries(new byte[] { 0x10, 0xFF }.Select(b => b)));
    }
  }
}
