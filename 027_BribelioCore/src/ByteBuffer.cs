using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;

namespace Bribelio.Core
{
    /// <summary>
    /// Represents a collection of bytes.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
    public class ByteBuffer : BaseByteBuffer
    {
        #region Construction

        /// <summary>
        /// Initializes a new <see cref="ByteBuffer"/> instance.
        /// </summary>
        public ByteBuffer()
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Appends <paramref name="value"/> to the current <see cref="ByteBuffer"/> instance.
        /// </summary>
        /// <param name="value">The value to append.</param>
        public void Append(byte value)
        {
            // Appends at the end, so ByteCount grows by one and all existing indexes stay the
            // same.
            Collection.Add(value);
        }

        /// <summary>
        /// Appends <paramref name="values"/> to the current <see cref="ByteBuffer"/> instance.
        /// </summary>
        /// <param name="values">The values to append.</param>
        public void Append(IEnumerable<byte> values)
        {
            // The sequence is copied in order at the time of the call; later changes to the source
            // do not affect the buffer.
            Collection.AddRange(values);
        }

        /// <summary>
        /// Inserts <paramref name="value"/> into the current <see cref="ByteBuffer"/> instance at <paramref name="index"/>.
        /// </summary>
        /// <param name="index">The index where <paramref name="value"/> will be inserted.</param>
        /// <param name="value">The value to insert.</param>
        public void Insert(int index, byte value)
        {
            // Bytes at and after index move up one place; an index equal to ByteCount appends.
            Collection.Insert(index, value);
        }

        /// <summary>
        /// Inserts <paramref name="values"/> into the current <see cref="ByteBuffer"/> instance starting at <paramref name="index"/>.
        /// </summary>
        /// <param name="index">The index where <paramref name="values"/> will be inserted.</param>
        /// <param name="values">The values to insert.</param>
        public void InsertRange(int index, IEnumerable<byte> values)
        {
            // Everything from index onward shifts up by the number of inserted bytes, which
            // changes any stored indexes past this point.
            Collection.InsertRange(index, values);
        }

        /// <summary>
        /// Gets or sets the value of the byte at <paramref name="index"/> in the current <see cref="ByteBuffer"/> instance.
        /// </summary>
        /// <param name="index">The location of the byte in the <see cref="ByteBuffer"/> to get or set.</param>
        /// <returns>
        /// The <see cref="byte"/> value from the <see cref="ByteBuffer"/> instance at the <paramref name="index"/>.
        /// </returns>
        public new byte this[int index]
        {
            get
            {
                return base[index];
            }
            set
            {
                Collection[index] = value;
            }
        }

        /// <summary>
        /// Overwrites the bytes starting at <paramref name="index"/> of the current <see cref="ByteBuffer"/> instance with
        /// <paramref name="values"/>.
        /// </summary>
        /// <param name="index">The starting index of where to write in the <see cref="ByteBuffer"/>.</param>
        /// <param name="values">The values to write to the <see cref="ByteBuffer"/>.</param>
        /// <exception cref="ArgumentOutOfRangeException">
        /// <paramref name="index"/> is less than zero or greater than or equal to <see cref="BaseByteBuffer.ByteCount"/>.
        /// </exception>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public void OverwriteRange(int index, IEnumerable<byte> values)
        {
            // Index is checked before values is read, so a bad index is reported even when values
            // is null.
            if (index < 0 || index >= ByteCount)
            {
                throw new ArgumentOutOfRangeException("index");
            }

            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            // This only overwrites and never grows the buffer. If values runs past the last byte,
            // the list indexer throws after the earlier bytes have already been written, so the
            // buffer is left partly changed.
            foreach (byte currentByte in values)
            {
                Collection[index] = currentByte;
                index++;
            }
        }

        /// <summary>
        /// Clears the current <see cref="ByteBuffer"/> instance of all bytes.
        /// </summary>
        public void Clear()
        {
            Collection.Clear();
        }

        /// <summary>
        /// Removes the byte at <paramref name="index"/> of the current <see cref="ByteBuffer"/> instance.
        /// </summary>
        /// <param name="index">The index of the byte to remove.</param>
        public void RemoveAt(int index)
        {
            Collection.RemoveAt(index);
        }

        /// <summary>
        /// Removes the remaining bytes in the current <see cref="ByteBuffer"/> instance starting
        /// at <paramref name="index"/>.
        /// </summary>
        /// <param name="index">The index of where to start removing bytes.</param>
        public void RemoveStartingAt(int index)
        {
            // The count is worked out from the current length. For 10 bytes and index 4, this
            // removes 6; an index equal to ByteCount removes nothing.
            RemoveRange(index, ByteCount - index);
        }

        /// <summary>
        /// Removes <paramref name="count"/> bytes from the current <see cref="ByteBuffer"/> instance
        /// starting at <paramref name="index"/>.
        /// </summary>
        /// <param name="index">The index of where to start removing bytes.</param>
        /// <param name="count">The number of bytes to remove.</param>
        public void RemoveRange(int index, int count)
        {
            Collection.RemoveRange(index, count);
        }

        /// <summary>
        /// Reverses the order of the bytes in the current <see cref="ByteBuffer"/> instance.
        /// </summary>
        public void ReverseBytes()
        {
            Collection.Reverse();
        }

        /// <summary>
        /// Reverses the bytes in the current <see cref="ByteBuffer"/> instance starting at
        /// <paramref name="index"/>, up until the <paramref name="count"/> starting at <paramref name="index"/>.
        /// </summary>
        /// <param name="index">The starting index of where to reverse the bytes.</param>
        /// <param name="count">The number of bytes to consider from <paramref name="index"/>.</param>
        public void ReverseByteRange(int index, int count)
        {
            // Bytes outside [index, index + count) are left as they are; the list checks the
            // bounds.
            Collection.Reverse(index, count);
        }

        /// <summary>
        /// Reverses the word order in the current <see cref="ByteBuffer"/> instance.
        /// </summary>
        /// <remarks>
        /// If the byte count is odd, the first byte will be considered padding and moved to the end
        /// before the words are reversed.
        /// </remarks>
        public void ReverseWords()
        {
            // Treating the leading byte as padding keeps the rest word-aligned. For example,
            // [1,2,3] becomes [2,3,1], and only the word 2,3 takes part.
            if (ByteCount < 2)
            {
                return;
            }

            if (ByteCount % 2 == 1)  // Handle odd byte counts by moving the first byte to the end.
            {
                // Appending before removing index 0 reads the byte while it is still at position
                // 0.
                Append(Collection[0]);
                RemoveAt(0);
            }

            // After the adjustment ByteCount is even, so ByteCount / 2 covers every byte.
            ReverseWordRange(0, ByteCount / 2);
        }

        /// <summary>
        /// Reverses the words in the range of bytes in the current <see cref="ByteBuffer"/> instance starting at
        /// <paramref name="byteIndex"/>, up until the <paramref name="wordCount"/> words starting at
        /// <paramref name="byteIndex"/>.
        /// </summary>
        /// <param name="byteIndex">The starting index of where to reverse the words.</param>
        /// <param name="wordCount">The number of words to consider from <paramref name="byteIndex"/>.</param>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
        public void ReverseWordRange(int byteIndex, int wordCount)
        {
            if (byteIndex < 0 || byteIndex >= ByteCount)
            {
                throw new ArgumentOutOfRangeException("byteIndex");
            }

            // wordCount * 2 is the span in bytes. With byteIndex 2 and wordCount 3, this needs
            // ByteCount of at least 8.
            if (wordCount < 1 || byteIndex + (wordCount * 2) > ByteCount)
            {
                throw new ArgumentOutOfRangeException("wordCount");
            }

            // One word has nothing to exchange with. This return also keeps endIndex from
            // equalling beginIndex and doing no work.
            if (wordCount == 1)
            {
                return;
            }

            int beginIndex = byteIndex;
            // endIndex points at the first byte of the last word. For byteIndex 0 and three words
            // it is 4, so the words at 0 and 4 are exchanged.
            int endIndex = byteIndex + ((wordCount - 1) * 2);

            // The two ends move toward each other one word at a time. With an odd word count they
            // meet on the middle word, which stays in place. Example: AB CD EF becomes EF CD AB.
            while (beginIndex < endIndex)
            {
                // All four bytes are read before any are written, so the two words never overwrite
                // each other part way through.
                byte l1 = Collection[beginIndex];
                byte l2 = Collection[beginIndex + 1];
                byte r1 = Collection[endIndex];
                byte r2 = Collection[endIndex + 1];

                Collection[beginIndex] = r1;
                Collection[beginIndex + 1] = r2;
                Collection[endIndex] = l1;
                Collection[endIndex + 1] = l2;

                // Steps are two bytes so that the pair order inside each word is kept; only whole
                // words move.
                beginIndex += 2;
                endIndex -= 2;
            }
        }

        /// <summary>
        /// Swaps the bytes in the current <see cref="ByteBuffer"/> instance.
        /// </summary>
        /// <remarks>
        /// If the buffer is empty or has a single byte, nothing will be affected.  Also, if there is an
        /// odd number of bytes the last byte will remain in its original position.
        /// </remarks>
        public void SwapBytes()
        {
            // This early return is needed because SwapByteRange rejects a count below 2.
            if (ByteCount < 2)
            {
                return;
            }

            SwapByteRange(0, ByteCount);
        }

        /// <summary>
        /// Swaps consecutive bytes in the current <see cref="ByteBuffer"/> instance starting at <paramref name="index"/>, up
        /// until the <paramref name="count"/> starting at <paramref name="index"/>.
        /// </summary>
        /// <param name="index">The starting index of where to swap the bytes.</param>
        /// <param name="count">The number of bytes to consider from <paramref name="index"/>.</param>
        public void SwapByteRange(int index, int count)
        {
            if (index < 0 || index >= ByteCount)
            {
                throw new ArgumentOutOfRangeException("index");
            }

            // The byte order inside a word matters here, so at least one full pair is required.
            if (count < 2 || index + count > ByteCount)
            {
                throw new ArgumentOutOfRangeException("count");
            }

            // endIndex is the last byte in the range, and a pair is swapped only when its first
            // byte lies before it. For a count of 5, pairs start at 0 and 2, and byte 4 stays in
            // place.
            int endIndex = index + (count - 1);

            // The caller's index is used as the cursor, so after the loop it no longer holds the
            // starting value.
            for (; index < endIndex; index += 2)
            {
                byte currentByte = Collection[index];
                Collection[index] = Collection[index + 1];
                Collection[index + 1] = currentByte;
            }
        }

        /// <summary>
        /// Swaps the words in the current <see cref="ByteBuffer"/> instance.
        /// </summary>
        /// <remarks>
        /// If the buffer is empty or has a single byte, nothing will be affected.  Also, if there is an
        /// odd number of words the last word will remain in its original position.
        /// </remarks>
        public void SwapWords()
        {
            // A trailing odd byte is not part of any word and is left in place.
            int wordCount = ByteCount / 2;

            // SwapWordRange returns without changes for a single word, so below two words there is
            // nothing to do.
            if (wordCount < 2)
            {
                return;
            }

            SwapWordRange(0, wordCount);
        }

        /// <summary>
        /// Swaps consecutive words in the current <see cref="ByteBuffer"/> instance starting at
        /// <paramref name="byteIndex"/>, up until the <paramref name="wordCount"/> starting at <paramref name="byteIndex"/>.
        /// </summary>
        /// <param name="byteIndex">The byte index corresponding to the starting index of where to swap the words.</param>
        /// <param name="wordCount">The number of words to consider from <paramref name="byteIndex"/>.</param>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "byte")]
        public void SwapWordRange(int byteIndex, int wordCount)
        {
            if (byteIndex < 0 || byteIndex >= ByteCount)
            {
                throw new ArgumentOutOfRangeException("byteIndex");
            }

            if (wordCount < 1 || byteIndex + (wordCount * 2) > ByteCount)
            {
                throw new ArgumentOutOfRangeException("wordCount");
            }

            if (wordCount == 1)
            {
                return;
            }

            // endIndex is the last start position of a pair of words. For byteIndex 0 and four
            // words it is 4, so pairs start at 0 and 4.
            int endIndex = byteIndex + (wordCount * 2) - 4;

            // With an odd number of words, the last word has no partner and is left in place.
            if (wordCount % 2 != 0)
            {
                // For three words from 0, endIndex drops from 2 to 0, so only the first two words
                // are exchanged.
                endIndex -= 2;
            }

            // The loop steps by a pair of words, 4 bytes. Each word keeps its own byte order, so
            // AB CD becomes CD AB.
            while (byteIndex <= endIndex)
            {
                // Both bytes of the first word are saved before they are overwritten by the second
                // word.
                byte currentByte1 = Collection[byteIndex];
                byte currentByte2 = Collection[byteIndex + 1];
                Collection[byteIndex] = Collection[byteIndex + 2];
                Collection[byteIndex + 1] = Collection[byteIndex + 3];
                Collection[byteIndex + 2] = currentByte1;
                Collection[byteIndex + 3] = currentByte2;
                byteIndex += 4;
            }
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the specified <paramref name="value"/>.
        /// </summary>
        /// <param name="value">The byte to append immediately.</param>
        /// <returns>The new <see cref="ByteBuffer"/>.</returns>
        public static ByteBuffer From(byte value)
        {
            ByteBuffer result = new ByteBuffer();
            result.Append(value);

            return result;
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the specified collection of bytes,
        /// <paramref name="values"/>.
        /// </summary>
        /// <param name="values">The collection of bytes to append immediately.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        public static ByteBuffer From(IEnumerable<byte> values)
        {
            ByteBuffer result = new ByteBuffer();
            result.Append(values);

            return result;
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided <paramref name="value"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="value"/> is converted to an array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="value">The character to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        public static ByteBuffer From(char value)
        {
            // A char always gives 2 bytes, in the machine's byte order;
            // BitConverter.IsLittleEndian decides which byte comes first.
            return From(BitConverter.GetBytes(value));
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided collection
        /// of <paramref name="values"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="values"/> is converted to a single array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="values">The array of characters to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static ByteBuffer From(char[] values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            ByteBuffer result = new ByteBuffer();
            foreach (char currentChar in values)
            {
                // Each char adds exactly 2 bytes, so n chars give 2n bytes. This is UTF-16 code
                // units, not ASCII.
                result.Append(BitConverter.GetBytes(currentChar));
            }

            return result;
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the contents of <paramref name="text"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="text"/> is converted to an array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="text">The string to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/>.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="text"/> is null.</exception>
        public static ByteBuffer From(string text)
        {
            if (text == null)
            {
                throw new ArgumentNullException("text");
            }

            // Same layout as From(char[]), so "AB" gives 4 bytes.
            return From(text.ToCharArray());
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the value from converting
        /// <paramref name="value"/> to an ASCII byte.
        /// </summary>
        /// <param name="value">The character to convert and then immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        public static ByteBuffer FromAscii(char value)
        {
            // Characters outside 0 to 127 are encoded by Encoding.ASCII with its replacement byte,
            // '?'; no exception is thrown.
            return FromAscii(new char[] { value });
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the values from converting
        /// <paramref name="values"/> to ASCII bytes.
        /// </summary>
        /// <param name="values">The characters to convert and then immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static ByteBuffer FromAscii(char[] values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            // One byte per char, unlike From(char[]), which gives two.
            return From(Encoding.ASCII.GetBytes(values));
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the contents of converting
        /// <paramref name="text"/> to ASCII bytes.
        /// </summary>
        /// <param name="text">The string to convert and then immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/>.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="text"/> is null.</exception>
        public static ByteBuffer FromAscii(string text)
        {
            if (text == null)
            {
                throw new ArgumentNullException("text");
            }

            // One byte per char; non-ASCII chars become the ASCII replacement byte.
            return From(Encoding.ASCII.GetBytes(text));
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the bytes of converting
        /// the hexadecimal representation in <paramref name="text"/>.
        /// </summary>
        /// <param name="text">The string of hexadecimal codes.</param>
        /// <returns>The new <see cref="ByteBuffer"/>.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="text"/> is null.</exception>
        public static ByteBuffer FromHexadecimal(string text)
        {
            // Left to right means the first two hex digits become byte 0.
            return FromHexadecimal(text, ByteFlow.LeftToRight);
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the bytes of converting
        /// the hexadecimal representation in <paramref name="text"/> in the order specified by
        /// <paramref name="flow"/>.
        /// </summary>
        /// <param name="text">The string of hexadecimal codes.</param>
        /// <param name="flow">The byte flow direction for converting the bytes.</param>
        /// <returns>The new <see cref="ByteBuffer"/>.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="text"/> is null.</exception>
        public static ByteBuffer FromHexadecimal(string text, ByteFlow flow)
        {
            if (text == null)
            {
                throw new ArgumentNullException("text");
            }

            // A reusable two-character window; both slots are written on every pass.
            char[] stringBytes = new char[2];

            ByteBuffer result = new ByteBuffer();
            // Right to left starts at the last pair. For "ABC" it reads "BC" and then "0A",
            // because index -1 is padded with a leading '0'.
            int i = flow == ByteFlow.LeftToRight ? 0 : text.Length - 2;
            // Allowing -1 lets a right-to-left pass take a lone first character. Empty text never
            // enters the loop and gives an empty buffer.
            while (i >= -1 && i < text.Length)
            {
                // Only a right-to-left pass reaches -1; the missing high digit becomes '0'.
                stringBytes[0] = i >= 0 ? text[i] : '0'; // Correct for odd number of characters left at end of input stream
                // On a left-to-right pass an odd trailing digit is padded after it, so "ABC" gives
                // AB then C0.
                stringBytes[1] = i + 1 < text.Length ? text[i + 1] : '0'; // Correct for odd number of characters left at end of input stream
                byte currentValue;
                // Digits are parsed without a "0x" prefix, and letters may be upper or lower case
                // under HexNumber.
                if (!byte.TryParse(new string(stringBytes),
                    NumberStyles.HexNumber, CultureInfo.InvariantCulture, out currentValue))
                {
                    // Parsing stops at the first pair that is not valid hex, and the bytes
                    // collected so far are returned without an error.
                    break; // The encountered value was not valid hex
                }

                result.Append(currentValue);
                i += flow == ByteFlow.LeftToRight ? 2 : -2;
            }

            return result;
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided <paramref name="value"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="value"/> is converted to an array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="value">The 2-byte integer to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        public static ByteBuffer From(short value)
        {
            // A short gives 2 bytes, in the machine's byte order.
            return From(BitConverter.GetBytes(value));
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided collection
        /// of <paramref name="values"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="values"/> is converted to a single array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="values">The collection of 2-byte integers to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static ByteBuffer From(IEnumerable<short> values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            ByteBuffer result = new ByteBuffer();
            foreach (short currentValue in values)
            {
                // n shorts give 2n bytes. Values are written in the order the sequence yields
                // them.
                result.Append(BitConverter.GetBytes(currentValue));
            }

            return result;
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided <paramref name="value"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="value"/> is converted to an array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="value">The 4-byte integer to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        public static ByteBuffer From(int value)
        {
            // An int gives 4 bytes in the machine's byte order; use ReverseBytes or the swap
            // methods to change the order.
            return From(BitConverter.GetBytes(value));
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided collection
        /// of <paramref name="values"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="values"/> is converted to a single array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="values">The collection of 4-byte integers to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static ByteBuffer From(IEnumerable<int> values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            ByteBuffer result = new ByteBuffer();
            foreach (int currentValue in values)
            {
                // n ints give 4n bytes, each int's bytes kept together.
                result.Append(BitConverter.GetBytes(currentValue));
            }

            return result;
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided <paramref name="value"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="value"/> is converted to an array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="value">The 8-byte integer to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        public static ByteBuffer From(long value)
        {
            // A long gives 8 bytes in the machine's byte order.
            return From(BitConverter.GetBytes(value));
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided collection
        /// of <paramref name="values"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="values"/> is converted to a single array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="values">The collection of 8-byte integers to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static ByteBuffer From(IEnumerable<long> values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            ByteBuffer result = new ByteBuffer();
            foreach (long currentValue in values)
            {
                // n longs give 8n bytes.
                result.Append(BitConverter.GetBytes(currentValue));
            }

            return result;
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided <paramref name="value"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="value"/> is converted to an array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="value">The floating point value to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        public static ByteBuffer From(float value)
        {
            // A float gives its 4 IEEE 754 bytes in the machine's byte order.
            return From(BitConverter.GetBytes(value));
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided collection
        /// of <paramref name="values"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="values"/> is converted to a single array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="values">The collection of floating point values to immediately append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static ByteBuffer From(IEnumerable<float> values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            ByteBuffer result = new ByteBuffer();
            foreach (float currentValue in values)
            {
                // n floats give 4n bytes.
                result.Append(BitConverter.GetBytes(currentValue));
            }

            return result;
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided <paramref name="value"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="value"/> is converted to an array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="value">The double precision floating point value to immediately append to the
        /// <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        public static ByteBuffer From(double value)
        {
            // A double gives its 8 IEEE 754 bytes in the machine's byte order.
            return From(BitConverter.GetBytes(value));
        }

        /// <summary>
        /// Creates a new <see cref="ByteBuffer"/> instance and appends the provided collection
        /// of <paramref name="values"/>.
        /// </summary>
        /// <remarks>
        /// The <paramref name="values"/> is converted to a single array of bytes according to the
        /// endianness of the underlying hardware architecture.
        /// </remarks>
        /// <param name="values">The collection of double precision floating point values to immediately
        /// append to the <see cref="ByteBuffer"/>.</param>
        /// <returns>The new <see cref="ByteBuffer"/> instance.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is null.</exception>
        public static ByteBuffer From(IEnumerable<double> values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            ByteBuffer result = new ByteBuffer();
            foreach (double currentValue in values)
            {
                // n doubles give 8n bytes.
                result.Append(BitConverter.GetBytes(currentValue));
            }

            return result;
        }

        #endregion
    }
}
