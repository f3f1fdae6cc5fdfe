/*
 * Load reads the signature, chooses a ShapesFormat subclass and an encoding, and then calls Read
 * to fill the ShxFile. Each reader passes raw records to AddRecord, which splits the name from the
 * shape bytes. Shape 0 sets the header fields, and every other record goes into both lookup
 * dictionaries.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Rain
{
    /// <summary>
    /// Reads one layout of shape font into its ShxFile, from just after the file's signature.
    /// </summary>
    internal abstract class ShapesFormat
    {
        protected BinaryReader binaryReader;
        protected Encoding encoding;
        protected ShxFile shxFile;

        internal ShapesFormat(BinaryReader r, Encoding encoding, ShxFile shxfile)
        {
            binaryReader = r;
            this.encoding = encoding;
            shxFile = shxfile;
        }

        /// <summary>Reads a 0-terminated string.</summary>
        protected string ReadNullTerminatedString()
        {
            var bs = new List<byte>();
            // BinaryReader.ReadByte throws at end of stream, so a string with no 0 fails rather
            // than returning.
            for (byte b; (b = binaryReader.ReadByte()) != 0;)
                bs.Add(b);
            return encoding.GetString(bs.ToArray());
        }

        internal abstract void Read();

        /// <summary>Splits one shape record (name, 0, shape bytes) and adds it; shape 0 holds the
        /// font's description and its above, below and mode bytes.</summary>
        protected void AddRecord(ushort code, char ch, byte[] record)
        {
            // With no 0 byte, the whole record is the name and there are no shape bytes; for
            // {65,66,0,1,2}, the name takes 2 bytes and the shape bytes are {1,2}.
            int z = Array.IndexOf(record, (byte)0);
            if (z < 0) z = record.Length;
            string name = encoding.GetString(record, 0, z);
            var bs = new byte[Math.Max(0, record.Length - z - 1)];
            Array.Copy(record, Math.Min(z + 1, record.Length), bs, 0, bs.Length);
            // A short header record sets only the bytes it has; the rest keep their earlier
            // values.
            if (code == 0)
            {
                shxFile.SetDescription(name);
                if (bs.Length > 0) shxFile.SetAbove(bs[0]);
                if (bs.Length > 1) shxFile.SetBelow(bs[1]);
                if (bs.Length > 2) shxFile.SetMode(bs[2]);
                return;
            }
            shxFile.AddShape(new ShxShape(shxFile, code, ch, name, bs));
        }
    }

    /// <summary>"shapes 1.0/1.1": first and last code, a count, an index of (code, length), then
    /// the records in index order. The shape code is the character.</summary>
    internal class ShapeFontFormat : ShapesFormat
    {
        internal ShapeFontFormat(BinaryReader r, Encoding encoding, ShxFile shxfile) : base(r, encoding, shxfile) { }

        internal override void Read()
        {
            // The first and last codes are read and discarded.
            binaryReader.ReadUInt16();
            binaryReader.ReadUInt16();
            int count = binaryReader.ReadUInt16();
            // The whole index is read first, because record i follows in the same order with
            // length index[i,1].
            var index = new ushort[count, 2];
            for (int i = 0; i < count; i++)
            {
                index[i, 0] = binaryReader.ReadUInt16();
                index[i, 1] = binaryReader.ReadUInt16();
            }
            for (int i = 0; i < count; i++)
                AddRecord(index[i, 0], (char)index[i, 0], binaryReader.ReadBytes(index[i, 1]));
        }
    }

    /// <summary>"bigfont 1.0": a header length, a count and the lead-byte ranges, an index of
    /// (code, length, offset); a code is a double-byte character of the font's code page.</summary>
    internal class BigFontFormat : ShapesFormat
    {
        internal BigFontFormat(BinaryReader r, Encoding encoding, ShxFile shxfile) : base(r, encoding, shxfile) { }

        internal override void Read()
        {
            // The header length is skipped; the index offsets are absolute.
            binaryReader.ReadUInt16();
            int count = binaryReader.ReadUInt16();
            int ranges = binaryReader.ReadUInt16();
            // Each lead-byte range is 4 bytes.
            binaryReader.ReadBytes(ranges * 4);
            var index = new List<uint[]>();
            for (int i = 0; i < count; i++)
                index.Add(new uint[] { binaryReader.ReadUInt16(), binaryReader.ReadUInt16(), binaryReader.ReadUInt32() });
            foreach (var e in index)
            {
                // Entries of zero length are skipped.
                if (e[1] == 0) continue;
                // Seeking to each offset lets the records lie in any order.
                binaryReader.BaseStream.Position = e[2];
                ushort code = (ushort)e[0];
                // Codes of two bytes are decoded high byte first through the encoding; for
                // example, 0x8140 becomes the bytes 0x81 and 0x40.
                char ch = code < 256 ? (char)code : encoding.GetChars(new[] { (byte)(code >> 8), (byte)code })[0];
                AddRecord(code, ch, binaryReader.ReadBytes((int)e[1]));
            }
        }
    }

    /// <summary>
    /// A shape font file: its header values and its shapes by character and by code.
    /// </summary>
    internal class ShxFile
    {
        internal string Description = "";
        internal byte Above, Below, Mode, EncodingType, FontType;
        internal ShxFormat Format;
        readonly Dictionary<char, ShxShape> shapes = new Dictionary<char, ShxShape>();
        readonly Dictionary<ushort, ShxShape> codes = new Dictionary<ushort, ShxShape>();

        internal void SetDescription(string d) { Description = d; }
        internal void SetAbove(byte b) { Above = b; }
        internal void SetBelow(byte b) { Below = b; }
        internal void SetMode(byte b) { Mode = b; }
        internal void SetEncoding(byte b) { EncodingType = b; }
        internal void SetType(byte b) { FontType = b; }

        internal void AddShape(ShxShape s)
        {
            // A repeated char or code replaces the earlier shape in that dictionary only.
            shapes[s.CharIndex] = s;
            codes[s.Code] = s;
        }

        internal ShxShape GetShape(char c)
        {
            ShxShape s;
            // Returns null when the character has no shape.
            return shapes.TryGetValue(c, out s) ? s : null;
        }

        internal ShxShape GetShapeByCode(ushort code)
        {
            ShxShape s;
            return codes.TryGetValue(code, out s) ? s : null;
        }

        /// <summary>Reads a shape font, telling its layout from the signature before the 1Ah byte.</summary>
        internal static ShxFile Load(string path)
        {
            // Disposing the reader also closes the file stream.
            using (var r = new BinaryReader(File.OpenRead(path)))
            {
                var sig = new StringBuilder();
                // Stops after the 1Ah byte, where the readers start, or after 40 characters; each
                // byte is cast to char.
                for (byte b; sig.Length < 40 && (b = r.ReadByte()) != 0x1A;)
                    sig.Append((char)b);
                // Trimming and lowercasing make the match ignore case and surrounding whitespace.
                string s = sig.ToString().Trim().ToLowerInvariant();
                var f = new ShxFile();
                ShapesFormat reader;
                if (s == "autocad-86 shapes 1.0" || s == "autocad-86 shapes 1.1")
                {
                    // Versions 1.0 and 1.1 differ only in the recorded Format.
                    f.Format = s.EndsWith("1.0") ? ShxFormat.shx1_0 : ShxFormat.shx1_1;
                    reader = new ShapeFontFormat(r, Encoding.Default, f);
                }
                else if (s == "autocad-86 bigfont 1.0")
                {
                    f.Format = ShxFormat.shxBigFont1_0;
                    reader = new BigFontFormat(r, CodePage(936), f);
                }
                else if (s == "autocad-86 unifont 1.0")
                {
                    f.Format = ShxFormat.shxUnicode1_0;
                    reader = new UnifontFormat(r, Encoding.Default, f);
                }
                else
                    throw new InvalidDataException(path + " is not a shape font.");
                // Format is set before Read, because ShxShape checks it when playing opcode 7.
                reader.Read();
                return f;
            }
        }

        static Encoding CodePage(int cp)
        {
            // Falls back to Encoding.Default when the code page is not available.
            try { return Encoding.GetEncoding(cp); }
            catch (Exception) { return Encoding.Default; }
        }
    }
}
