/*
 * Reads and writes a sound container with a four-character magic ("RSD4" or "RSD2"), a
 * four-character encoding tag, three little-endian uint32 format fields and, for version 2 only,
 * an interleave size and data offset. After the header comes raw sample data, which starts at
 * Start and runs to the end of the stream. Loading sets Version first, and Start, the extra
 * version 2 fields and Save all depend on it. Save writes fill bytes so that the data lands
 * exactly at Start.
 */
using System;
using System.IO;
using System.Text;

namespace DalnoZo.Radical
{
    public class SoundFile
    {
        /// <summary>
        /// LoadHeader sets this to 4 or 2. Save rejects every other value, including the default 0.
        /// </summary>
        public int Version;

        public AudioFormatEncodings AudioFormatEncoding;

        public uint AudioFormatChannels;

        public uint AudioFormatBitResolution;

        public uint AudioFormatSamplingRate;

        /// <summary>
        /// This is read and written only for version 2. For version 4, LoadHeader leaves it
        /// unchanged.
        /// </summary>
        public uint InterleaveBlockSize;

        private uint _Start;
        /// <summary>
        /// Every version except 2 returns the fixed 0x800 (2048) and throws when set. Version must
        /// therefore be 2 before the setter is used.
        /// </summary>
        public uint Start
        {
            get
            {
                if (this.Version != 2)
                {
                    return 0x800;
                }
                return this._Start;
            }
            set
            {
                if (this.Version != 2)
                {
                    throw new NotSupportedException();
                }
                this._Start = value;
            }
        }

        /// <summary>
        /// Holds the bytes from Start to the end of the stream, and Save writes them back unchanged
        /// after the header.
        /// </summary>
        public byte[] Data;

        /// <summary>
        /// Near the end of the stream ReadBytes can return fewer than four bytes. The shorter
        /// string then matches no tag.
        /// </summary>
        private static string ReadFourCC(BinaryReader Reader)
        {
            return Encoding.ASCII.GetString(Reader.ReadBytes(4));
        }

        private static void WriteFourCC(BinaryWriter Writer, string Value)
        {
            // ASCII encodes each character as one byte, so only four-character strings are
            // accepted.
            if (Encoding.ASCII.GetByteCount(Value) != 4)
            {
                throw new ArgumentException(null, "Value");
            }
            Writer.Write(Encoding.ASCII.GetBytes(Value));
        }

        /// <summary>
        /// The shorter names are padded with a trailing space. This mapping must remain the exact
        /// inverse of AudioFormatEncodingToString so that a loaded header saves unchanged.
        /// </summary>
        private static AudioFormatEncodings ParseAudioFormatEncoding(string Value)
        {
            switch (Value)
            {
                case "PCM ":
                    return AudioFormatEncodings.PCM;

                case "VAG ":
                    return AudioFormatEncodings.VAG;

                case "PCMB":
                    return AudioFormatEncodings.PCMB;

                case "XADP":
                    return AudioFormatEncodings.XADP;

                case "GADP":
                    return AudioFormatEncodings.GADP;

                case "RADP":
                    return AudioFormatEncodings.RADP;

                default:
                    throw new ArgumentOutOfRangeException("Value");
            }
        }

        private static string AudioFormatEncodingToString(AudioFormatEncodings Value)
        {
            switch (Value)
            {
                case AudioFormatEncodings.PCM:
                    return "PCM ";

                case AudioFormatEncodings.VAG:
                    return "VAG ";

                case AudioFormatEncodings.PCMB:
                    return "PCMB";

                case AudioFormatEncodings.XADP:
                    return "XADP";

                case AudioFormatEncodings.GADP:
                    return "GADP";

                case AudioFormatEncodings.RADP:
                    return "RADP";

                default:
                    throw new ArgumentOutOfRangeException("Value");
            }
        }

        public void LoadHeader(BinaryReader Reader)
        {
            // Version is assigned here, before the encoding tag is checked. A bad tag therefore
            // still leaves Version changed.
            switch (SoundFile.ReadFourCC(Reader))
            {
                case "RSD4":
                    this.Version = 4;
                    break;

                case "RSD2":
                    this.Version = 2;
                    break;

                default:
                    throw new FormatException();
            }

            string FourCC = SoundFile.ReadFourCC(Reader);
            try
            {
                this.AudioFormatEncoding = SoundFile.ParseAudioFormatEncoding(FourCC);
            }
            catch (ArgumentOutOfRangeException)
            {
                throw new FormatException();
            }

            this.AudioFormatChannels = Reader.ReadUInt32();
            this.AudioFormatBitResolution = Reader.ReadUInt32();
            this.AudioFormatSamplingRate = Reader.ReadUInt32();

            if (this.Version == 2)
            {
                this.InterleaveBlockSize = Reader.ReadUInt32();
                this._Start = Reader.ReadUInt32();
            }
        }

        public void LoadData(BinaryReader Reader)
        {
            // Seeks from the stream's beginning, so the stream must be seekable and the file must
            // start at offset 0.
            Reader.BaseStream.Seek(this.Start, SeekOrigin.Begin);
            int DataSize = (int)(Reader.BaseStream.Length - Reader.BaseStream.Position);
            this.Data = Reader.ReadBytes(DataSize);
        }

        public void Load(Stream Stream)
        {
            BinaryReader Reader = new BinaryReader(Stream);
            this.LoadHeader(Reader);
            this.LoadData(Reader);
        }

        /// <summary>
        /// The reader is not disposed, so the caller's stream stays open. Data is left as it was.
        /// </summary>
        public void LoadHeader(Stream Stream)
        {
            BinaryReader Reader = new BinaryReader(Stream);
            this.LoadHeader(Reader);
        }

        public void LoadHeader(FileInfo FileInfo)
        {
            using (FileStream FileStream = FileInfo.OpenRead())
            {
                this.LoadHeader(FileStream);
            }
        }

        public void Load(string Path)
        {
            using (FileStream FileStream = File.OpenRead(Path))
            {
                this.Load(FileStream);
            }
        }

        /// <summary>
        /// Header layout is fixed by Version. A header written with the wrong length is caught by
        /// the position check before the data.
        /// </summary>
        public void Save(Stream Stream)
        {
            if (this.Version != 4 && this.Version != 2)
            {
                throw new InvalidOperationException();
            }

            BinaryWriter Writer = new BinaryWriter(Stream);
            SoundFile.WriteFourCC(Writer, this.Version != 2 ? "RSD4" : "RSD2");
            SoundFile.WriteFourCC(Writer, SoundFile.AudioFormatEncodingToString(this.AudioFormatEncoding));
            Writer.Write(this.AudioFormatChannels);
            Writer.Write(this.AudioFormatBitResolution);
            Writer.Write(this.AudioFormatSamplingRate);

            // A version 2 header is 20 + 8 + 36 = 64 bytes, so saving succeeds only when Start is
            // 64.
            if (this.Version == 2)
            {
                Writer.Write(this.InterleaveBlockSize);
                Writer.Write(this._Start);

                for (int i = 0; i < 36; i++)
                {
                    Writer.Write((byte)42);
                }
            }
            else
            {
                // 20 + 108 + 1920 = 2048, which is the fixed 0x800 that Start returns for version
                // 4.
                for (int i = 0; i < 108; i++)
                {
                    Writer.Write((byte)42);
                }

                for (int i = 0; i < 1920; i++)
                {
                    Writer.Write((byte)45);
                }
            }

            // This compares the absolute stream position, so the stream must begin at 0. On a
            // mismatch the header bytes are already written.
            if (Writer.BaseStream.Position != this.Start)
            {
                throw new InvalidOperationException();
            }

            Writer.Write(this.Data);
        }

        public void Save(string Path)
        {
            // File.Create truncates an existing file before the header is written.
            using (FileStream FileStream = File.Create(Path))
            {
                this.Save(FileStream);
            }
        }
    }
}
