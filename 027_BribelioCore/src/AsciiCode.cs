using System;
using System.Text;

namespace Bribelio.Core
{
    /// <summary>
    /// Represents a helper class for working with ASCII characters.
    /// </summary>
    public static class AsciiCode
    {
        #region Constants

        // Common constants...
        /// <summary>
        /// The minimum value for a valid ASCII character.
        /// </summary>
        public const byte MinValue = 0;

        /// <summary>
        /// The maximum value for a valid ASCII character.
        /// </summary>
        public const byte MaxValue = 127;

        // Control characters...
        /// <summary>
        /// The ASCII code for Null Terminator.
        /// </summary>
        public const byte Null = 0;

        /// <summary>
        /// The ASCII code for Horizontal Tab.
        /// </summary>
        public const byte Tab = 9;

        /// <summary>
        /// The ASCII code for Line Feed.
        /// </summary>
        public const byte NewLine = 10;

        /// <summary>
        /// The ASCII code for Carriage Return.
        /// </summary>
        public const byte CarriageReturn = 13;

        // Special mathematical operators...
        /// <summary>
        /// The ASCII code for Space.
        /// </summary>
        public const byte Space = 32;

        /// <summary>
        /// The ASCII code for the Asterisk.
        /// </summary>
        public const byte Asterisk = 0x2A;

        /// <summary>
        /// The ASCII code for Plus.
        /// </summary>
        public const byte Plus = 0x2B;

        /// <summary>
        /// The ASCII code for Comma.
        /// </summary>
        public const byte Comma = 0x2C;

        /// <summary>
        /// The ASCII code for Minus.
        /// </summary>
        public const byte Minus = 0x2D;

        /// <summary>
        /// The ASCII code for Dash.
        /// </summary>
        public const byte Dash = 0x2D;

        /// <summary>
        /// The ASCII code for Period.
        /// </summary>
        public const byte Period = 0x2E;

        /// <summary>
        /// The ASCII code for Forward Slash.
        /// </summary>
        public const byte ForwardSlash = 0x2F;

        /// <summary>
        /// The ASCII code for Colon.
        /// </summary>
        public const byte Colon = 0x3A;

        /// <summary>
        /// The ASCII code for Semicolon.
        /// </summary>
        public const byte Semicolon = 0x3B;

        /// <summary>
        /// The ASCII code for Backslash.
        /// </summary>
        public const byte Backslash = 0x5C;

        /// <summary>
        /// The ASCII code for Underscore.
        /// </summary>
        public const byte Underscore = 0x5F;

        /// <summary>
        /// The character code for the first printable character.
        /// </summary>
        public const byte FirstPrintableCharacter = 32;

        /// <summary>
        /// The character code for the last printable character.
        /// </summary>
        public const byte LastPrintableCharacter = 126;

        // Digital characters...
        /// <summary>
        /// The ASCII code for the first digit, 0.
        /// </summary>
        public const byte FirstDigit = 48;

        /// <summary>
        /// The ASCII code for the last digit, 9.
        /// </summary>
        public const byte LastDigit = 57;

        // Alphabetical characters...
        /// <summary>
        /// The ASCII code for the first uppercase letter, A.
        /// </summary>
        public const byte FirstUppercaseLetter = 65;

        /// <summary>
        /// The ASCII code for the last uppercase letter, Z.
        /// </summary>
        public const byte LastUppercaseLetter = 90;

        /// <summary>
        /// The ASCII code for the first lowercase letter, a.
        /// </summary>
        public const byte FirstLowercaseLetter = 97;

        /// <summary>
        /// The ASCII code for the last lowercase letter, z.
        /// </summary>
        public const byte LastLowercaseLetter = 122;

        #endregion

        #region Methods

        /// <summary>
        /// Converts the specified byte <paramref name="value"/> to a Unicode character using the
        /// ASCII encoding.
        /// </summary>
        /// <param name="value">The value to convert.  This must represent a valid ASCII character.</param>
        /// <returns>The Unicode character encoding for the ASCII character.</returns>
        /// <exception cref="ArgumentOutOfRangeException">
        /// <paramref name="value"/> does not represent a valid ASCII character.
        /// </exception>
        public static char CharacterFrom(byte value)
        {
            // Checked first because Encoding.ASCII would not throw for bytes above 127; it would
            // return a replacement character instead.
            if (IsNotValid(value))
            {
                throw new ArgumentOutOfRangeException("value");
            }

            // This goes through the array overload so that single and bulk conversions share one
            // decoding path.
            return CharactersFrom(new byte[] { value })[0];
        }

        /// <summary>
        /// Converts the specified byte <paramref name="values"/> to Unicode characters using the
        /// ASCII encoding.
        /// </summary>
        /// <param name="values">The bytes to convert.  These must represent valid ASCII characters.</param>
        /// <returns>The Unicode character encodings for the ASCII characters.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static char[] CharactersFrom(byte[] values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            // The full array is used; an empty array gives an empty result.
            return CharactersFrom(values, 0, values.Length);
        }

        /// <summary>
        /// Converts the specified byte <paramref name="values"/> to Unicode characters using the
        /// ASCII encoding starting at the specified <paramref name="index"/>.
        /// </summary>
        /// <param name="values">The bytes to convert.  These must represent valid ASCII characters.</param>
        /// <param name="index">The starting index of where to convert the bytes.</param>
        /// <returns>The Unicode character encodings for the ASCII characters.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static char[] CharactersFrom(byte[] values, int index)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            // The count is the rest of the array. For a length of 10 and index 3, 7 bytes are
            // decoded; a bad index is rejected by the encoder.
            return CharactersFrom(values, index, values.Length - index);
        }

        /// <summary>
        /// Converts the specified byte <paramref name="values"/> to Unicode characters using the
        /// ASCII encoding starting at the specified <paramref name="index"/>.
        /// </summary>
        /// <param name="values">The bytes to convert.  These must represent valid ASCII characters.</param>
        /// <param name="index">The starting index of where to convert the bytes.</param>
        /// <param name="count">The number of characters to convert.</param>
        /// <returns>The Unicode character encodings for the ASCII characters.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static char[] CharactersFrom(byte[] values, int index, int count)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            // Bytes are not checked here. Values above 127 decode to the replacement character,
            // '?', rather than throwing.
            return Encoding.ASCII.GetChars(values, index, count);
        }

        /// <summary>
        /// Converts the specified byte <paramref name="values"/> to a Unicode string using the
        /// ASCII encoding.
        /// </summary>
        /// <param name="values">The bytes to convert.  These must represent valid ASCII characters.</param>
        /// <returns>The Unicode character encodings for the ASCII characters.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static string StringFrom(byte[] values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            // The full array is used; an empty array gives String.Empty.
            return StringFrom(values, 0, values.Length);
        }

        /// <summary>
        /// Converts the specified byte <paramref name="values"/> to a Unicode string using the ASCII encoding
        /// starting at the specified <paramref name="index"/>.
        /// </summary>
        /// <param name="values">The bytes to convert.  These must represent valid ASCII characters.</param>
        /// <param name="index">The starting index of where to convert the bytes.</param>
        /// <returns>The Unicode character encodings for the ASCII characters.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static string StringFrom(byte[] values, int index)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            // Everything from index to the end is decoded; index equal to the length gives
            // String.Empty.
            return StringFrom(values, index, values.Length - index);
        }

        /// <summary>
        /// Converts the specified byte <paramref name="values"/> to a Unicode string using the ASCII encoding
        /// starting at the specified <paramref name="index"/>.
        /// </summary>
        /// <param name="values">The bytes to convert.  These must represent valid ASCII characters.</param>
        /// <param name="index">The starting index of where to convert the bytes.</param>
        /// <param name="count">The number of characters to convert.</param>
        /// <returns>The Unicode character encodings for the ASCII characters.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static string StringFrom(byte[] values, int index, int count)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            // Values above 127 become '?', with no exception, so the "must be ASCII" rule in the
            // doc comment is not enforced here.
            return Encoding.ASCII.GetString(values, index, count);
        }

        /// <summary>
        /// Converts the specified Unicode <paramref name="character"/> to a byte using the ASCII encoding.
        /// </summary>
        /// <param name="character">The character to convert.</param>
        /// <returns>The ASCII encoding as a byte for the Unicode character.</returns>
        public static byte ValueFrom(char character)
        {
            // This wraps the char so it can reuse the array overload at index 0.
            return ValueFrom(new char[] { character }, 0);
        }

        /// <summary>
        /// Converts the specified Unicode <paramref name="characters"/> to a byte using the ASCII encoding
        /// starting at the specified <paramref name="index"/>.
        /// </summary>
        /// <param name="characters">The characters to convert.</param>
        /// <param name="index">The starting index of where to convert the characters.</param>
        /// <returns>The ASCII encoding as a byte for the Unicode character.</returns>
        public static byte ValueFrom(char[] characters, int index)
        {
            // Exactly one char is encoded, so the result always has one byte. A char above 127
            // gives the replacement byte 0x3F rather than an error.
            byte[] result = Encoding.ASCII.GetBytes(characters, index, 1);
            return result[0];
        }

        /// <summary>
        /// Converts the specified Unicode <paramref name="text"/> to a byte using the ASCII
        /// encoding starting at the specified <paramref name="index"/>.
        /// </summary>
        /// <param name="text">The text including the character to convert.</param>
        /// <param name="index">The starting index of where to convert the characters.</param>
        /// <returns>The ASCII encoding as a byte for the Unicode character.</returns>
        public static byte ValueFrom(string text, int index)
        {
            // The string indexer throws IndexOutOfRangeException for a bad index before any
            // encoding happens.
            return ValueFrom(text[index]);
        }

        /// <summary>
        /// Converts the specified Unicode <paramref name="characters"/> to bytes using the ASCII encoding.
        /// </summary>
        /// <param name="characters">The characters to convert.</param>
        /// <returns>The ASCII encodings for the Unicode characters.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="characters"/> is null.</exception>
        public static byte[] ValuesFrom(char[] characters)
        {
            if (characters == null)
            {
                throw new ArgumentNullException("characters");
            }

            // One byte per char, so the output length equals the input length.
            return Encoding.ASCII.GetBytes(characters);
        }

        /// <summary>
        /// Converts the specified Unicode <paramref name="text"/> to bytes using the ASCII encoding.
        /// </summary>
        /// <param name="text">The text to convert.</param>
        /// <returns>The ASCII encodings for the Unicode string.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="text"/> is null.</exception>
        public static byte[] ValuesFrom(string text)
        {
            if (text == null)
            {
                throw new ArgumentNullException("text");
            }

            // Same length as the text; non-ASCII chars become '?'.
            return Encoding.ASCII.GetBytes(text);
        }

        /// <summary>
        /// Determines if a byte <paramref name="value"/> can be converted to a Unicode character in
        /// the Western Latin character set (ASCII encoding).
        /// </summary>
        /// <param name="value">The value to test.</param>
        /// <returns>True if the <paramref name="value"/> is a valid ASCII character; false otherwise.</returns>
        public static bool IsValid(byte value)
        {
            // The lower bound is 0 for a byte, so only the upper limit of 127 can fail.
            return value >= MinValue && value <= MaxValue;
        }

        /// <summary>
        /// Determines if a byte <paramref name="value"/> cannot be converted to a Unicode character in
        /// the Western Latin character set (ASCII encoding).
        /// </summary>
        /// <param name="value">The value to test.</param>
        /// <returns>True if the <paramref name="value"/> is not a valid ASCII character; false otherwise.</returns>
        public static bool IsNotValid(byte value)
        {
            // True exactly for the values 128 to 255.
            return !IsValid(value);
        }

        /// <summary>
        /// Determines if a Unicode <paramref name="character"/> can be converted to an ASCII
        /// character (ASCII encoding).
        /// </summary>
        /// <param name="character">The character to test.</param>
        /// <returns>True if the <paramref name="character"/> can be converted to an ASCII character.</returns>
        public static bool CanConvertFrom(char character)
        {
            return character >= MinValue && character <= MaxValue;
        }

        /// <summary>
        /// Determines if a Unicode <paramref name="character"/> cannot be converted to an ASCII
        /// character (ASCII encoding).
        /// </summary>
        /// <param name="character">The character to test.</param>
        /// <returns>True if the <paramref name="character"/> cannot be converted to an ASCII character.</returns>
        public static bool CannotConvertFrom(char character)
        {
            return !CanConvertFrom(character);
        }

        /// <summary>
        /// Determines if a byte <paramref name="value"/> represents an ASCII control character (not
        /// printable).
        /// </summary>
        /// <param name="value">The value to test as an ASCII character.</param>
        /// <returns>True if the <paramref name="value"/> is an ASCII control character.</returns>
        public static bool IsControlCharacter(byte value)
        {
            // Values 0 to 31 and 127 count as control characters. The MaxValue check keeps 128 to
            // 255 from counting as control characters.
            return !IsPrintableCharacter(value) && value <= MaxValue;
        }

        /// <summary>
        /// Determines if a byte <paramref name="value"/> represents a printable ASCII character.
        /// </summary>
        /// <param name="value">The value to test as an ASCII character.</param>
        /// <returns>True if the <paramref name="value"/> is a printable ASCII character.</returns>
        public static bool IsPrintableCharacter(byte value)
        {
            // 32 (space) through 126 are included; space counts as printable.
            return value >= FirstPrintableCharacter && value <= LastPrintableCharacter;
        }

        /// <summary>
        /// Determines if a byte <paramref name="value"/> represents an ASCII-encoded number between
        /// zero and nine.
        /// </summary>
        /// <param name="value">The value to test as an ASCII number.</param>
        /// <returns>True if the <paramref name="value"/> is an ASCII number; false otherwise.</returns>
        public static bool IsDigit(byte value)
        {
            // Covers '0' (48) through '9' (57) only; other Unicode digits are outside byte range.
            return value >= FirstDigit && value <= LastDigit;
        }

        /// <summary>
        /// Determines if a byte <paramref name="value"/> represents an uppercase ASCII letter
        /// between A and Z.
        /// </summary>
        /// <param name="value">The value to test as an uppercase ASCII letter.</param>
        /// <returns>True if the <paramref name="value"/> is an uppercase ASCII character; otherwise
        /// false.</returns>
        public static bool IsUppercaseLetter(byte value)
        {
            // Covers 'A' (65) through 'Z' (90); the symbols from 91 to 96 are not letters.
            return value >= FirstUppercaseLetter && value <= LastUppercaseLetter;
        }

        /// <summary>
        /// Determines if a byte <paramref name="value"/> represents a lowercase ASCII letter
        /// between a and z.
        /// </summary>
        /// <param name="value">The value to test as a lowercase ASCII letter.</param>
        /// <returns>True if the <paramref name="value"/> is a lowercase ASCII character; otherwise
        /// false.</returns>
        public static bool IsLowercaseLetter(byte value)
        {
            // Covers 'a' (97) through 'z' (122).
            return value >= FirstLowercaseLetter && value <= LastLowercaseLetter;
        }

        /// <summary>
        /// Determines if a byte <paramref name="value"/> represents an ASCII letter in either lowercase or
        /// uppercase.
        /// </summary>
        /// <param name="value">The value to test as an ASCII letter.</param>
        /// <returns>True if the <paramref name="value"/> is an ASCII letter character; otherwise false.</returns>
        public static bool IsLetter(byte value)
        {
            // The two ranges do not overlap, so at most one test is true.
            return IsUppercaseLetter(value) || IsLowercaseLetter(value);
        }

        /// <summary>
        /// Determines if a byte <paramref name="value"/> represents an ASCII letter in either lowercase or
        /// uppercase or an ASCII number.
        /// </summary>
        /// <param name="value">The value to test the ASCII letter or digit.</param>
        /// <returns>True if the <paramref name="value"/> is an ASCII letter or number character.</returns>
        public static bool IsLetterOrDigit(byte value)
        {
            // Underscore and other symbols are not included.
            return IsLetter(value) || IsDigit(value);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the Encoding object for ASCII.
        /// </summary>
        public static Encoding Encoding
        {
            get
            {
                // Inside this class the name Encoding still resolves to the System.Text type, so
                // this returns the shared ASCII encoding.
                return Encoding.ASCII;
            }
        }

        #endregion
    }
}
