// Stands in for ArchiveFile of the SevenZipExtractor library, for tar only (SevenZipFormat.Tar):
// reads the 512-byte tar headers (ustar with prefix, old v7, GNU long names, pax path and size
// records), checks each header's checksum and lists the entries; Entry.Extract copies an entry's
// data to a stream. A stream that is not a tar archive throws SevenZipException on opening.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace SevenZipExtractor
{
    public enum SevenZipFormat
    {
        Tar
    }

    public class SevenZipException : Exception
    {
        public SevenZipException(string message) : base(message)
        {
        }
    }

    public class ArchiveFile : IDisposable
    {
        private const int BlockSize = 512;

        private readonly Stream archiveStream;

        public ArchiveFile(Stream archiveStream, SevenZipFormat? format = null)
        {
            if (archiveStream == null)
            {
                throw new ArgumentNullException(nameof(archiveStream));
            }

            if (format.HasValue && format.Value != SevenZipFormat.Tar)
            {
                throw new NotSupportedException("Only tar archives can be read.");
            }

            if (archiveStream.CanSeek)
            {
                this.archiveStream = archiveStream;
            }
            else
            {
                // Entries are read by position, so a stream that cannot seek is kept in memory.
                var copy = new MemoryStream();
                archiveStream.CopyTo(copy);
                this.archiveStream = copy;
            }

            Entries = ReadEntries();
        }

        public IList<Entry> Entries { get; }

        public void Dispose()
        {
            // The stream belongs to the caller, which disposes it.
        }

        internal void CopyData(long offset, long size, Stream outputStream)
        {
            archiveStream.Position = offset;
            var buffer = new byte[81920];
            while (size > 0)
            {
                var read = archiveStream.Read(buffer, 0, (int)Math.Min(buffer.Length, size));
                if (read <= 0)
                {
                    throw new SevenZipException("Unexpected end of tar archive.");
                }

                outputStream.Write(buffer, 0, read);
                size -= read;
            }
        }

        private List<Entry> ReadEntries()
        {
            var entries = new List<Entry>();
            var header = new byte[BlockSize];
            string longName = null;
            string paxPath = null;
            long? paxSize = null;
            archiveStream.Position = 0;

            while (true)
            {
                var read = ReadBlock(header);
                if (read == 0 || header.All(b => b == 0))
                {
                    // The end: two zero blocks, or the stream just ends after a whole entry.
                    if (entries.Count == 0 && read == 0 && longName == null)
                    {
                        throw new SevenZipException("Not a tar archive: the stream is empty.");
                    }

                    break;
                }

                if (read < BlockSize || !ChecksumMatches(header))
                {
                    throw new SevenZipException("Not a tar archive: bad header at offset " +
                                                (archiveStream.Position - read) + ".");
                }

                var typeFlag = (char)header[156];
                var size = ReadSize(header, 124, 12);
                var dataOffset = archiveStream.Position;
                var paddedSize = (size + BlockSize - 1) / BlockSize * BlockSize;
                if (dataOffset + size > archiveStream.Length)
                {
                    throw new SevenZipException("Unexpected end of tar archive.");
                }

                switch (typeFlag)
                {
                    case 'L':
                        // GNU long name: the data is the name of the next entry.
                        longName = ReadString(ReadData(dataOffset, size), 0, (int)size);
                        break;
                    case 'x':
                        // pax extended header for the next entry.
                        ReadPaxRecords(ReadData(dataOffset, size), ref paxPath, ref paxSize);
                        break;
                    case 'g':
                    case 'K':
                        // Global pax header and GNU long link name: nothing an entry needs.
                        break;
                    default:
                        var name = paxPath ?? longName ?? HeaderName(header);
                        if (paxSize.HasValue)
                        {
                            size = paxSize.Value;
                            paddedSize = (size + BlockSize - 1) / BlockSize * BlockSize;
                        }

                        var isFolder = typeFlag == '5' || name.EndsWith("/", StringComparison.Ordinal);
                        entries.Add(new Entry(this, name.TrimEnd('/'), isFolder, isFolder ? 0 : size, dataOffset));
                        longName = null;
                        paxPath = null;
                        paxSize = null;
                        break;
                }

                archiveStream.Position = Math.Min(dataOffset + paddedSize, archiveStream.Length);
            }

            return entries;
        }

        private int ReadBlock(byte[] block)
        {
            var total = 0;
            while (total < block.Length)
            {
                var read = archiveStream.Read(block, total, block.Length - total);
                if (read <= 0)
                {
                    break;
                }

                total += read;
            }

            return total;
        }

        private byte[] ReadData(long offset, long size)
        {
            var data = new MemoryStream();
            CopyData(offset, size, data);
            return data.ToArray();
        }

        /// <summary>
        /// The checksum field holds the octal sum of the header bytes counted with the field itself
        /// as spaces; some writers summed signed bytes, which is accepted too.
        /// </summary>
        private static bool ChecksumMatches(byte[] header)
        {
            var text = ReadString(header, 148, 8).Trim(' ', '\0');
            if (text.Length == 0 || text.Any(c => c < '0' || c > '7'))
            {
                return false;
            }

            var stored = Convert.ToInt64(text, 8);
            long unsignedSum = 0;
            long signedSum = 0;
            for (var i = 0; i < header.Length; i++)
            {
                var b = i >= 148 && i < 156 ? (byte)' ' : header[i];
                unsignedSum += b;
                signedSum += (sbyte)b;
            }

            return stored == unsignedSum || stored == signedSum;
        }

        /// <summary>
        /// Octal digits, or big-endian base-256 when the first byte has its high bit set.
        /// </summary>
        private static long ReadSize(byte[] header, int offset, int length)
        {
            if ((header[offset] & 0x80) != 0)
            {
                long value = header[offset] & 0x7F;
                for (var i = offset + 1; i < offset + length; i++)
                {
                    value = (value << 8) | header[i];
                }

                return value;
            }

            var text = ReadString(header, offset, length).Trim(' ', '\0');
            return text.Length == 0 ? 0 : Convert.ToInt64(text, 8);
        }

        private static string HeaderName(byte[] header)
        {
            var name = ReadString(header, 0, 100);
            // ustar (POSIX "ustar\0", GNU "ustar ") keeps the leading part of long paths in prefix.
            if (ReadString(header, 257, 6).StartsWith("ustar", StringComparison.Ordinal))
            {
                var prefix = ReadString(header, 345, 155);
                if (prefix.Length > 0 && header[263] == (byte)'0')
                {
                    name = prefix + "/" + name;
                }
            }

            return name;
        }

        private static void ReadPaxRecords(byte[] data, ref string path, ref long? size)
        {
            // Records are "<length> <key>=<value>\n", the length counting the whole record.
            var position = 0;
            while (position < data.Length)
            {
                var space = Array.IndexOf(data, (byte)' ', position);
                if (space < 0 ||
                    !int.TryParse(Encoding.ASCII.GetString(data, position, space - position), NumberStyles.None,
                        CultureInfo.InvariantCulture, out var length) ||
                    length <= 0 || position + length > data.Length)
                {
                    break;
                }

                var record = Encoding.UTF8.GetString(data, space + 1, position + length - space - 2);
                var equals = record.IndexOf('=');
                if (equals > 0)
                {
                    var key = record.Substring(0, equals);
                    var value = record.Substring(equals + 1);
                    if (key == "path")
                    {
                        path = value;
                    }
                    else if (key == "size" && long.TryParse(value, NumberStyles.None, CultureInfo.InvariantCulture, out var paxSize))
                    {
                        size = paxSize;
                    }
                }

                position += length;
            }
        }

        private static string ReadString(byte[] data, int offset, int length)
        {
            var end = Array.IndexOf(data, (byte)0, offset, length);
            return Encoding.UTF8.GetString(data, offset, (end < 0 ? offset + length : end) - offset);
        }
    }

    public class Entry
    {
        private readonly ArchiveFile archive;
        private readonly long dataOffset;

        internal Entry(ArchiveFile archive, string fileName, bool isFolder, long size, long dataOffset)
        {
            this.archive = archive;
            this.dataOffset = dataOffset;
            FileName = fileName;
            IsFolder = isFolder;
            Size = (ulong)size;
        }

        public string FileName { get; }

        public bool IsFolder { get; }

        public ulong Size { get; }

        /// <summary>
        /// Writes the entry's data to outputStream at its current position.
        /// </summary>
        public void Extract(Stream outputStream)
        {
            archive.CopyData(dataOffset, (long)Size, outputStream);
        }
    }
}
