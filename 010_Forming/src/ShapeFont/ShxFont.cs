using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Models;
using ShapeFont;

namespace Models
{
    internal enum FontType
    {
        Shapes,
        Bigfont,
        Unifont,
    }
}

namespace Fonts
{
    /// <summary>
    /// A compiled SHX font (shapes, big font or unifont). A file that is missing or unreadable
    /// gives an empty font: no shapes, so its text draws nothing and takes no width.
    /// </summary>
    internal class ShxFont
    {
        readonly Dictionary<ushort, Shape> byCode = new Dictionary<ushort, Shape>();
        readonly Dictionary<char, Shape> byChar = new Dictionary<char, Shape>();

        internal string FileName;
        internal FontType Type;
        internal int Above, Below, Mode, Width, Height;

        internal ShxFont(string path)
        {
            FileName = path;
            try
            {
                using (var r = new BinaryReader(File.OpenRead(path)))
                    Read(r);
            }
            catch (IOException) { }
            catch (UnauthorizedAccessException) { }
        }

        internal Shape GetShape(char ch)
        {
            Shape s;
            return byChar.TryGetValue(ch, out s) ? s : null;
        }

        internal Shape GetShape(ushort code)
        {
            Shape s;
            return byCode.TryGetValue(code, out s) ? s : null;
        }

        /// <summary>
        /// Height of a capital above the baseline, in shape units.
        /// </summary>
        internal int GetHeight()
        {
            return Above;
        }

        static string ReadName(BinaryReader r)
        {
            var bytes = new List<byte>();
            for (byte b; (b = r.ReadByte()) != 0;)
                bytes.Add(b);
            return Encoding.Default.GetString(bytes.ToArray());
        }

        void Read(BinaryReader r)
        {
            var header = new StringBuilder();
            for (char c; (c = (char)r.ReadByte()) != '\x1a';)
                header.Append(c);
            string kind = header.ToString().ToLowerInvariant();
            Type = kind.Contains("unifont") ? FontType.Unifont : kind.Contains("bigfont") ? FontType.Bigfont : FontType.Shapes;
            if (Type == FontType.Unifont)
            {
                uint count = r.ReadUInt32();
                Entry(r, 0, r.ReadUInt16());
                for (uint i = 1; i < count; i++)
                    Entry(r, r.ReadUInt16(), r.ReadUInt16());
            }
            else if (Type == FontType.Bigfont)
            {
                int count = r.ReadUInt16();
                r.ReadUInt16();
                r.ReadBytes(r.ReadUInt16() * 4);
                var index = new List<long>();
                for (int i = 0; i < count; i++)
                    index.Add(r.ReadUInt16() | (long)r.ReadUInt16() << 16 | (long)r.ReadUInt32() << 32);
                foreach (long e in index)
                {
                    if ((e >> 16 & 0xffff) == 0) continue;
                    r.BaseStream.Position = e >> 32;
                    Entry(r, (ushort)e, (int)(e >> 16 & 0xffff));
                }
            }
            else
            {
                r.ReadBytes(4);
                int count = r.ReadUInt16();
                var index = new List<int>();
                for (int i = 0; i < count; i++)
                    index.Add(r.ReadUInt16() | r.ReadUInt16() << 16);
                foreach (int e in index)
                    Entry(r, (ushort)e, e >> 16);
            }
        }

        /// <summary>
        /// One definition of size bytes: its name, then its shape bytes.
        /// </summary>
        void Entry(BinaryReader r, ushort code, int size)
        {
            long start = r.BaseStream.Position;
            string name = ReadName(r);
            Add(code, name, r.ReadBytes(size - (int)(r.BaseStream.Position - start)));
        }

        /// <summary>
        /// Shape 0 describes the font: above, below, modes, then (big font) width or (unifont)
        /// encoding and type. Other codes are characters: a big font's code is a double-byte
        /// GB2312 character, the others' the character itself.
        /// </summary>
        void Add(ushort code, string name, byte[] data)
        {
            if (code == 0)
            {
                Above = data.Length > 0 ? data[0] : 0;
                Below = data.Length > 1 ? data[1] : 0;
                Mode = data.Length > 2 ? data[2] : 0;
                Height = Above;
                Width = Type == FontType.Bigfont && data.Length > 3 && data[3] != 0 ? data[3] : Above;
                return;
            }
            char ch = Type == FontType.Bigfont && code > 0xff ? Shape.DecodeCode(Encoding.GetEncoding(936), code) : (char)code;
            var shape = new Shape(this, code, ch, name, data);
            byCode[code] = shape;
            byChar[ch] = shape;
        }
    }
}
