/*
 * Checks Modbus framing and message encoding without any device or connection. Each test builds
 * packets and compares their bytes or text with fixed frames, then parses fixed frames back. Parse
 * failures come back as PacketError values in the result rather than as exceptions. The ASCII, RTU
 * and TCP frames all wrap the same kind of message packet, so the request from
 * ReadOneHoldingRegister recurs across them. The address-mapping and argument checks at the end do
 * throw. The assembly attribute turns off parallel runs for every test class in this assembly.
 */
using System;
using Bribelio.Core;
using Bribelio.Instrumentation;
using Bribelio.Instrumentation.Modbus;
using Bribelio.Instrumentation.Modbus.Packets;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Bribelio.Instrumentation.Tests
{
  public class ModbusFramingTests
  {
    /// <summary>
    /// Modicon 40001 is zero-based holding register 0, so this request encodes as the PDU 03 0000
    /// 0001, which is shared by the ASCII, RTU and TCP tests below.
    /// </summary>
    private static ReadRegistersRequestPacket ReadOneHoldingRegister()
    {
      return ReadRegistersRequestPacket.From(ModbusDataAddress.FromModiconAddress(40001), 1);
    }

    [Fact]
    public void AsciiFrameCarriesTheLrcAndReadsBack()
    {
      var packet = ModbusAsciiPacket.From(1, ReadOneHoldingRegister());
      // The LRC is the two's complement of the byte sum: 01+03+00+00+00+01 = 0x05, and 0x100 -
      // 0x05 = 0xFB, written as two hex characters before CR LF.
      Assert.Equal(":010300000001FB\r\n", packet.ToString());
      Assert.Equal(0xFB, packet.Lrc);

      // Bytes before ':' and after the frame are dropped.
      var result = ModbusAsciiPacket.FromRequest("\0x:010300000001FB\r\n:01");
      Assert.Equal(PacketError.None, result.Error);
      // The trailing ":01" begins a second frame and is left out of the parsed packet.
      Assert.Equal(":010300000001FB\r\n", result.Packet.ToString());
      // The message is parsed back into a typed request, so the Modicon address is rebuilt from
      // zero-based offset 0.
      var request = (ReadRegistersRequestPacket)result.Packet.Message;
      Assert.Equal(40001, request.StartingAddress.ToModiconAddress());
      Assert.Equal(1, request.RegisterCount);
    }

    [Fact]
    public void AsciiFrameErrorsAreReportedNotThrown()
    {
      // FC differs from the computed LRC FB, so the frame is Corrupted. Without the final LF it is
      // Incomplete. Without the leading ':' it is Invalid.
      Assert.Equal(PacketError.Corrupted, ModbusAsciiPacket.FromRequest(":010300000001FC\r\n").Error);
      Assert.Equal(PacketError.Incomplete, ModbusAsciiPacket.FromRequest(":010300000001FB\r").Error);
      Assert.Equal(PacketError.Invalid, ModbusAsciiPacket.FromRequest("010300000001FB\r\n").Error);
      // The reply to a one-register read: value 0x1234.
      var reply = ModbusAsciiPacket.FromResponse(":0103021234B4\r\n");
      // LRC: 01+03+02+12+34 = 0x4C, and its two's complement is 0xB4. The two data bytes are read
      // high byte first as 0x1234.
      Assert.Equal(PacketError.None, reply.Error);
      Assert.Equal(0x1234, ((ReadRegistersResponsePacket)reply.Packet.Message).Registers[0]);
    }

    [Fact]
    public void AsciiFrameAfterAStaleLineEndIsParsed()
    {
      // The "\r\n" left over from an earlier frame lies before the ':' and is dropped.
      var reply = ModbusAsciiPacket.FromResponse("\r\n:0103021234B4\r\n");
      Assert.Equal(PacketError.None, reply.Error);
      Assert.Equal(":0103021234B4\r\n", reply.Packet.ToString());
    }

    [Fact]
    public void TcpHeaderCountsUnitAndMessageAndWaitsForTheWholeFrame()
    {
      var packet = ModbusTcpPacket.From(0x0102, 0, 17, ReadOneHoldingRegister());
      // The arguments are transaction id, protocol id and unit id. The header is transaction 0102,
      // protocol 0000, then length 0006, which counts the unit byte 0x11 (17) and the five PDU
      // bytes.
      Assert.Equal("0102" + "0000" + "0006" + "11" + "0300000001", packet.ToBinary().ToHexadecimalString());

      // A header alone is Incomplete. So is a header whose length 0005 promises unit plus four PDU
      // bytes when only four bytes follow, because the frame needs 6 + 5 = 11 bytes.
      Assert.Equal(PacketError.Incomplete, ModbusTcpPacket.FromResponse(ByteBuffer.FromHexadecimal("000100000005")).Error);
      Assert.Equal(PacketError.Incomplete, ModbusTcpPacket.FromResponse(ByteBuffer.FromHexadecimal("00010000000501030200")).Error);

      // A complete reply followed by the start of another is cut to the first.
      var result = ModbusTcpPacket.FromResponse(ByteBuffer.FromHexadecimal("0009000000050103020064" + "000A"));
      Assert.Equal(PacketError.None, result.Error);
      Assert.Equal(9, result.Packet.TransactionId);
      // Length 0005 makes the frame 11 bytes long, so the trailing 000A is not part of it. The
      // register 0x0064 reads as 100.
      Assert.Equal(11, result.Packet.ToBinary().ByteCount);
      Assert.Equal(100, ((ReadRegistersResponsePacket)result.Packet.Message).Registers[0]);
    }

    [Fact]
    public void RtuFrameEndsWithTheCrcLowByteFirst()
    {
      var packet = ModbusRtuPacket.From(1, ReadOneHoldingRegister());
      // RTU appends the CRC-16 of the address and PDU, 0x0A84, written as 84 then 0A.
      Assert.Equal("010300000001840A", packet.ToBinary().ToHexadecimalString());

      var result = ModbusRtuPacket.FromRequest(ByteBuffer.FromHexadecimal("010300000001840A"));
      Assert.Equal(PacketError.None, result.Error);
      Assert.Equal(1, result.Packet.SlaveAddress);
      // Changing the count to 0002 while keeping the old CRC makes the check fail. Just an address
      // and a function code are Incomplete.
      Assert.Equal(PacketError.Corrupted, ModbusRtuPacket.FromRequest(ByteBuffer.FromHexadecimal("010300000002840A")).Error);
      Assert.Equal(PacketError.Incomplete, ModbusRtuPacket.FromResponse(ByteBuffer.FromHexadecimal("0103")).Error);
    }

    [Fact]
    public void MessagesEncodeAndDecodeByFunctionCode()
    {
      // Modicon 30001 selects input registers, hence function 04. Coil 3 is zero-based 2, and true
      // goes out as FF00. Register 40002 is offset 1, and -2 goes out as its 16-bit two's
      // complement FFFE.
      Assert.Equal("0400000002", ReadRegistersRequestPacket.From(ModbusDataAddress.FromModiconAddress(30001), 2).ToBinary().ToHexadecimalString());
      Assert.Equal("050002FF00", WriteBitRequestPacket.From(ModbusDataAddress.FromModiconAddress(3), true).ToBinary().ToHexadecimalString());
      Assert.Equal("060001FFFE", WriteRegisterRequestPacket.From(ModbusDataAddress.FromModiconAddress(40002), -2).ToBinary().ToHexadecimalString());

      // Function 04, byte count 4, then 000A and FFFF, read as the signed shorts 10 and -1. The
      // reply keeps its function code.
      var registers = ReadRegistersResponsePacket.From(new ImmutableByteBuffer(ByteBuffer.FromHexadecimal("0404000AFFFF")));
      Assert.Equal(new short[] { 10, -1 }, registers.Packet.Registers);
      Assert.Equal(ModbusFunctionCode.ReadInputRegisters, registers.Packet.FunctionCode);
      // A byte count of 3 is odd and is reported Invalid. A byte count of 4 with only two data
      // bytes present is Incomplete.
      Assert.Equal(PacketError.Invalid, ReadRegistersResponsePacket.From(new ImmutableByteBuffer(ByteBuffer.FromHexadecimal("0303000A00"))).Error);
      Assert.Equal(PacketError.Incomplete, ReadRegistersResponsePacket.From(new ImmutableByteBuffer(ByteBuffer.FromHexadecimal("0304000A"))).Error);

      // Coils: the first bit is the lowest bit of the first byte, both ways.
      var bits = ReadBitsResponsePacket.From(ModbusDataAddress.FromModiconAddress(1), new[] { true, false, true, true, false, false, false, false, true });
      // Nine bits take two bytes. Bits 0, 2 and 3 of the first byte give 0x0D, and bit 8 is the
      // lowest bit of the second byte, giving 0x01.
      Assert.Equal("01020D01", bits.ToBinary().ToHexadecimalString());
      var parsedBits = ReadBitsResponsePacket.From(bits.ToBinary()).Packet.Bits;
      Assert.True(parsedBits[0] && !parsedBits[1] && parsedBits[2] && parsedBits[3] && parsedBits[8]);

      // An exception reply, framed for TCP, keeps its code and names it.
      var exception = ModbusTcpPacket.FromResponse(ByteBuffer.FromHexadecimal("00010000000301" + "8302"));
      // Length 0003 covers unit 01 and the PDU 83 02. 0x83 is function 03 with the 0x80 exception
      // flag set, and 02 is the exception code.
      var exceptionPacket = (ExceptionResponsePacket)exception.Packet.Message;
      Assert.Equal(ModbusExceptionCode.IllegalDataAddress, exceptionPacket.ExceptionCode);
      Assert.True(exceptionPacket.FunctionCode.HasExceptionFlag);
      Assert.Equal("Illegal Data Address", exceptionPacket.ExceptionCode.Name);
      Assert.Equal("Read Holding Registers", ModbusFunctionCode.ReadHoldingRegisters.Name);
    }

    [Fact]
    public void CoilAddressesAbove32767ReadBackUnsigned()
    {
      // Zero-based coil 40000 goes on the wire as 9C 40, with the high bit set.
      var coil = ModbusDataAddress.FromZeroBasedAddress(ModbusDataTableType.Coils, 40000);
      // Each check round-trips through ToBinary and From, so reading 9C 40 as a signed 16-bit
      // value would give a negative address instead of 40000.
      Assert.Equal(40000, WriteBitRequestPacket.From(WriteBitRequestPacket.From(coil, true).ToBinary()).Packet.BitAddress.ZeroBasedAddress);
      Assert.Equal(40000, WriteBitResponsePacket.From(WriteBitResponsePacket.From(coil, true).ToBinary()).Packet.BitAddress.ZeroBasedAddress);
    }

    [Fact]
    public void ModiconAddressesMapToTablesAndZeroBasedOffsets()
    {
      var holding = ModbusDataAddress.FromModiconAddress(40010);
      // The leading digit of a Modicon number picks the table, and the rest is a one-based offset:
      // 40010 is holding register 9, and 1 is coil 0.
      Assert.Equal(ModbusDataTableType.HoldingRegisters, holding.Table);
      Assert.Equal(9, holding.ZeroBasedAddress);
      Assert.Equal(ModbusDataTableType.InputRegisters, ModbusDataAddress.FromModiconAddress(30001).Table);
      Assert.Equal(ModbusDataTableType.DiscreteInputs, ModbusDataAddress.FromModiconAddress(10001).Table);
      Assert.Equal(0, ModbusDataAddress.FromModiconAddress(1).ZeroBasedAddress);
      // 9998 maps to 49999. 9999 would need 50000, which is past the holding range, so the
      // conversion overflows.
      Assert.Equal(49999, ModbusDataAddress.FromZeroBasedAddress(ModbusDataTableType.HoldingRegisters, 9998).ToModiconAddress());

      // 0 lies below every table, 20001 falls in no table, and 50000 lies beyond the holding
      // registers.
      Assert.Throws<ArgumentOutOfRangeException>(() => ModbusDataAddress.FromModiconAddress(0));
      Assert.Throws<ArgumentOutOfRangeException>(() => ModbusDataAddress.FromModiconAddress(20001));
      Assert.Throws<ArgumentOutOfRangeException>(() => ModbusDataAddress.FromModiconAddress(50000));
      Assert.Throws<OverflowException>(() => ModbusDataAddress.FromZeroBasedAddress(ModbusDataTableType.HoldingRegisters, 9999).ToModiconAddress());
    }

    [Fact]
    public void RequestsOutsideTheRulesAreRefused()
    {
      var holding = ModbusDataAddress.FromModiconAddress(40001);
      // Counts of 0 and 126 are both outside the allowed range for a register read.
      Assert.Throws<ArgumentOutOfRangeException>(() => ReadRegistersRequestPacket.From(holding, 0));
      Assert.Throws<ArgumentOutOfRangeException>(() => ReadRegistersRequestPacket.From(holding, 126));
      // The address table must suit the function. Writing to an input register or reading
      // registers from a coil address throws ArgumentException.
      Assert.Throws<ArgumentException>(() => WriteRegisterRequestPacket.From(ModbusDataAddress.FromModiconAddress(30001), 1));
      Assert.Throws<ArgumentException>(() => ReadRegistersRequestPacket.From(ModbusDataAddress.FromModiconAddress(1), 1));

      // Requests may go to 1..247 or broadcast 0; a reply never comes from 0.
      Assert.Throws<ArgumentOutOfRangeException>(() => ModbusAsciiPacket.From(248, ReadOneHoldingRegister()));
      Assert.Equal(0, ModbusAsciiPacket.From(0, ReadOneHoldingRegister()).SlaveAddress);
      var reply = ReadRegistersResponsePacket.From(holding, new short[] { 1 });
      // For TCP the unit id is the last argument, and a reply built with unit 0 throws.
      Assert.Throws<ArgumentOutOfRangeException>(() => ModbusTcpPacket.From(1, 0, 0, reply));

      // The connection is never opened, yet the slave-address check still throws.
      var controller = new ModbusSlaveController();
      controller.ChangeConnection(new TcpPortConnection(), ModbusProtocol.Tcp);
      Assert.Throws<ArgumentOutOfRangeException>(() => controller.ReadRegisters(248, holding, 1));
      // A zero timeout is raised to MinResponseTimeout rather than refused.
      controller.ResponseTimeout = TimeSpan.Zero;
      Assert.Equal(ModbusSlaveController.MinResponseTimeout, controller.ResponseTimeout);
    }
  }
}
