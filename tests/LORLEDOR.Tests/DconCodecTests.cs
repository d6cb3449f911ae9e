/*
 * Checks the text codec for the module protocol using fixed strings and expected values.
 * DataUtility maps a two-hex-digit type code and a DataFormat to a range description, and it
 * parses and splits raw reading strings. AsciiConverter turns strings into readings, bitmaps and
 * module configurations and back again, with the conversion chosen by the DconSetting's name and
 * target type. No connection is opened; the last test calls only the static checksum and framing
 * helpers on DconConnection.
 */
using System.Collections.Generic;
using System.Globalization;
using LORLEDOR.Communication;
using LORLEDOR.Communication.IcpDas.Dcon;
using LORLEDOR.DataStructures;
using Xunit;

namespace LORLEDOR.Tests
{
    public class DconCodecTests
    {
        private readonly DataUtility utility = new DataUtility();
        private readonly AsciiConverter converter = new AsciiConverter();

        [Fact]
        public void TypeCodesGiveTheRangeOfTheRequestedFormat()
        {
            // The code is accepted in lower case, and TypeCode holds its numeric value 0x0D. The
            // engineering lookup gives the range in input units, while the hex lookup gives the
            // raw code range.
            var engineering = utility.GetDataConfigurationType("0d", DataFormat.Engineering);
            var hex = utility.GetDataConfigurationType("07", DataFormat.Hex2sComplement);

            Assert.Equal(0x0D, engineering.TypeCode);
            Assert.Equal("mA", engineering.InputType);
            Assert.Equal(-20, engineering.RangeMinimum);
            Assert.Equal(20, engineering.RangeMaximum);
            // In hex format, type 07 spans the whole 0..65535 raw range, while InputMinimum keeps
            // the 4 in input units.
            Assert.Equal(0, hex.RangeMinimum);
            Assert.Equal(65535, hex.RangeMaximum);
            Assert.Equal(4, hex.InputMinimum);
            // An unrecognised code yields null rather than throwing.
            Assert.Null(utility.GetDataConfigurationType("2F", DataFormat.Engineering));
        }

        [Fact]
        public void TwosComplementIsSignedOnlyWhenTheRangeGoesBelowZero()
        {
            var signed = utility.GetDataConfigurationType("0D", DataFormat.Hex2sComplement);
            var unsigned = utility.GetDataConfigurationType("07", DataFormat.Hex2sComplement);

            // "FFFF" reads as -1 when the type's range is signed (0D, whose range is -20..20 mA)
            // and as 65535 when it is not (07). Text that is not hex yields null.
            Assert.Equal(-1, utility.ParseAnalogData(signed, "FFFF"));
            Assert.Equal(65535, utility.ParseAnalogData(unsigned, "FFFF"));
            Assert.Null(utility.ParseAnalogData(signed, "XYZW"));
            // Back to input units: half of 0..65535 on type 07 is the middle of 4..20 mA.
            Assert.Equal(12, utility.CalculateInputValue(32767.5, unsigned), 6);
        }

        [Fact]
        public void AnalogDataSplitsByTheWidthOfItsFormat()
        {
            var engineering = utility.GetDataConfigurationType("0D", DataFormat.Engineering);
            var hex = utility.GetDataConfigurationType("0D", DataFormat.Hex2sComplement);

            // Each engineering reading here is seven characters (sign, two digits, point, three
            // decimals), so the 21-character string gives three readings.
            var readings = (IList<KeyValuePair<int, double>>)converter.ConvertAscii(engineering,
                new DconSetting("Analog Data", typeof(IList<KeyValuePair<int, double>>)), "+04.000-12.500+19.999");

            Assert.Equal(new[] { 4.0, -12.5, 19.999 }, new[] { readings[0].Value, readings[1].Value, readings[2].Value });
            // Hex readings are four characters each, so "7FFF8000" splits into two.
            Assert.Equal(new[] { "7FFF", "8000" }, utility.SplitAnalogData(hex, "7FFF8000"));
            // A length that is not a whole number of readings is refused.
            Assert.Null(utility.SplitAnalogData(engineering, "+04.000+1"));
        }

        [Fact]
        public void BitmapsAndConfigurationsRoundTripAsDconText()
        {
            // The bitmap's width follows the length of its label array: sixteen labels print
            // 0x8001 as four hex digits.
            var outputs = new Bitmap(new string[16]) { Data = 0x8001 };
            // The six-character configuration string yields a ModuleConfiguration whose format,
            // checksum flag and range are asserted below. Writing it back must reproduce the same
            // text, and a four-character string is refused with null.
            var configuration = (ModuleConfiguration)converter.ConvertAscii(null, new DconSetting("Module Configuration", typeof(IModuleConfiguration)), "0D0642");

            Assert.Equal("8001", converter.ConvertToAscii(null, new DconSetting("Digital Output", typeof(IBitmap)), outputs));
            // With eight labels the same setting writes two digits and keeps only the low byte of
            // 0x101, giving "01".
            Assert.Equal("01", converter.ConvertToAscii(null, new DconSetting("Digital Output", typeof(IBitmap)), new Bitmap(new string[8]) { Data = 0x101 }));
            // Reading "8001" back through the bitmap setting gives a signed 16-bit value, so
            // 0x8001 comes out as -32767 rather than 32769.
            Assert.Equal(-32767, converter.ConvertAscii(null, new DconSetting("Digital Output", typeof(IBitmap)), "8001"));
            Assert.Equal(DataFormat.Hex2sComplement, configuration.Format);
            Assert.True(configuration.ChecksumEnabled);
            Assert.Equal(-32768, configuration.DataConfiguration.RangeMinimum);
            Assert.Equal("0D0642", converter.ConvertToAscii(null, new DconSetting("Module Configuration", typeof(IModuleConfiguration)), configuration));
            Assert.Null(converter.ConvertAscii(null, new DconSetting("Module Configuration", typeof(IModuleConfiguration)), "0D06"));
        }

        [Fact]
        public void WideBitmapsAndPlainUintSettingsReadBackWhatIsWritten()
        {
            var wide = new DconSetting("Digital Output", typeof(IBitmap));
            // Thirty-two labels widen the bitmap to eight hex digits. The value's top bit is
            // clear, so the read-back is the same positive number.
            Assert.Equal("12345678", converter.ConvertToAscii(null, wide, new Bitmap(new string[32]) { Data = 0x12345678 }));
            Assert.Equal(0x12345678, converter.ConvertAscii(null, wide, "12345678"));

            var plain = new DconSetting("Channel Enable", typeof(uint));
            // A setting typed as uint reads the text and writes it back unchanged, leading zeros
            // included.
            Assert.Equal("00FF", converter.ConvertToAscii(null, plain, converter.ConvertAscii(null, plain, "00FF")));
        }

        [Fact]
        public void EngineeringReadingsParseTheSameUnderADecimalCommaLocale()
        {
            var engineering = utility.GetDataConfigurationType("0D", DataFormat.Engineering);
            // The current culture is saved and restored in finally, so the decimal-comma culture
            // cannot leak into later tests on this thread. The parse must still treat "." as the
            // decimal point.
            CultureInfo culture = CultureInfo.CurrentCulture;
            try
            {
                CultureInfo.CurrentCulture = new CultureInfo("de-DE");
                Assert.Equal(1.234, utility.ParseAnalogData(engineering, "+01.234"));
            }
            finally
            {
                CultureInfo.CurrentCulture = culture;
            }
        }

        [Fact]
        public void ChecksumIsTheByteSumAsTwoHexDigits()
        {
            // '$' + '0' + '1' + 'M' = 0x24 + 0x30 + 0x31 + 0x4D = 0xD2
            Assert.Equal("D2", DconConnection.Checksum("$01M"));
            // Frame appends the checksum only when its flag is true. With false the command is
            // returned as given.
            Assert.Equal("$01MD2", DconConnection.Frame("$01M", true));
            Assert.Equal("$01M", DconConnection.Frame("$01M", false));
        }
    }
}
