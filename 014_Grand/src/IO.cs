/*
 * Binary serialization over a growable byte array, plus a small builder for XML text. ArrayStream
 * owns the buffer, its used length and a read/write position, and it can export the used bytes as
 * Base64, as a string of offset characters, or to a file. FStream layers typed reads and writes on
 * top of it, in BitConverter byte order. Lists and byte arrays carry an Int32 count prefix, while
 * strings carry a length prefix or a zero terminator depending on the method, so every read must
 * mirror its write in type and order. XmlWriteNode builds a node tree and renders it as indented
 * XML, optionally after renaming nodes to short names.
 */
namespace Grand
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.IO;
    using System.Text;

    /// <summary>
    /// 字节数组充当读写通道
    /// 文件、网络传输等序列化
    /// </summary>
    public abstract partial class ArrayStream
    {
        /// <summary>
        /// _length counts the bytes in use and _capacity is the size of the buffer. Only the first
        /// _length bytes are ever exported.
        /// </summary>
        private byte[] _buffer;
        private long _length;
        private long _position;
        private long _capacity;

        /// <summary>
        /// A non-empty array becomes the buffer itself, without a copy, and all of it counts as
        /// data ready to read from position 0. Null or empty input starts an empty 256-byte buffer.
        /// </summary>
        public ArrayStream(byte[] bs)
        {
            if (bs == null || bs.Length == 0)
            {
                _buffer = new byte[256];
                _length = 0;
            }
            else
            {
                _buffer = bs;
                _length = _buffer.Length;
            }
            _position = 0;
            _capacity = _buffer.Length;
        }

        public ArrayStream()
        {
            _buffer = new byte[256];
            _length = 0;
            _position = 0;
            _capacity = 256;
        }

        public long Length => _length;

        public long Position
        {
            get => _position;
            set
            {
                // Values outside 0..int.MaxValue are ignored silently and the position stays as it
                // was. A value beyond Length is accepted.
                if (value >= 0 && value <= int.MaxValue)
                {
                    _position = value;
                }
            }
        }

        /// <summary>
        /// Grows only when value exceeds the capacity. The new size is the largest of value, 256
        /// and twice the old capacity. Example: capacity 256 with value 300 gives 512, and with
        /// value 1000 gives 1000. Once doubling would pass 0x7FFFFFC6, the size becomes that
        /// constant, or value if value is larger. Returns whether it grew.
        /// </summary>
        private bool EnsureCapacity(long value)
        {
            if (value > 0 && value > _capacity)
            {
                var newCapacity = value;
                if (newCapacity < 256)
                    newCapacity = 256;
                if (newCapacity < _capacity * 2)
                    newCapacity = _capacity * 2;
                if (_capacity * 2 > 0x7FFFFFC6)
                    newCapacity = value > 0x7FFFFFC6 ? value : 0x7FFFFFC6;
                Capacity = newCapacity;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Encodes only the used bytes. FStream.StringData turns the result back into a stream.
        /// </summary>
        public string DataString()
        {
            if (_length == 0)
                return "";
            return Convert.ToBase64String(_buffer, 0, (int)_length);
        }

        /// <summary>
        /// Maps each byte b to the character b + 0x5208, one char per byte. Example: byte 0 gives
        /// char 0x5208. FStream.NewFile subtracts 21000, which equals 0x5208, to recover the bytes.
        /// </summary>
        public string DataString2()
        {
            if (_length == 0)
                return "";
            StringBuilder sb = new StringBuilder((int)_length);
            for (int i = 0; i < _length; i++)
                sb.Append((char)(_buffer[i] + 0x5208));
            return sb.ToString();
        }

        /// <summary>
        /// Writes nothing when the stream is empty. The bytes go to the file stream at its current
        /// position.
        /// </summary>
        public void WriteTo(FileStream stream)
        {
            if (stream != null && _length != 0)
                stream.Write(_buffer, 0, (int)_length);
        }

        /// <summary>
        /// Copies the used bytes into the target through its Write, even when there are none.
        /// </summary>
        public void WriteTo(ArrayStream stream)
        {
            if (stream != null)
                stream.Write(_buffer, 0, (int)_length);
        }

        /// <summary>
        /// Does nothing, and the buffer stays usable after the call.
        /// </summary>
        public void Close()
        {
        }

        /// <summary>
        /// Creates or overwrites the file at path with the used bytes only, not the spare capacity.
        /// </summary>
        public void SaveFile(string path)
        {
            FileStream f = new FileStream(path, FileMode.Create);
            f.Write(_buffer, 0, (int)_length);
            f.Close();
        }
    }

    public class FStream : ArrayStream, IWriteObject, IReadObject
    {
        public FStream(byte[] bs) : base(bs)
        {
        }

        public FStream()
        {
        }

        /// <summary>
        /// Reads the whole file into memory. The stream wraps that array and starts at position 0.
        /// </summary>
        public static FStream OpenFile(string path)
        {
            var dat = File.ReadAllBytes(path);
            return new FStream(dat);
        }

        /// <summary>
        /// Inverse of DataString. Null or empty input returns null rather than an empty stream, and
        /// malformed Base64 throws from Convert.FromBase64String.
        /// </summary>
        public static FStream StringData(string data)
        {
            if (data == null || data == "")
                return null;
            var dat = Convert.FromBase64String(data);
            return new FStream(dat);
        }

        /// <summary>
        /// Inverse of DataString2: each character minus 21000 is cast to a byte. Null or empty
        /// input returns null.
        /// </summary>
        public static FStream NewFile(string dt)
        {
            if (dt == null || dt == "")
                return null;
            var dat = new byte[dt.Length];
            for (int i = 0; i < dt.Length; i++)
                dat[i] = (byte)(dt[i] - 21000);
            return new FStream(dat);
        }

        public void Write(byte[] buffer)
        {
            Write(buffer, 0, buffer.Length);
        }

        /// <summary>
        /// Checks a count read from the data against the bytes left: count items of size bytes must
        /// fit in Length minus Position, or InvalidDataException is thrown. Example: 100 bytes left
        /// with size 24 allow at most 4, by integer division. This keeps a damaged prefix from
        /// allocating a huge array.
        /// </summary>
        private int CheckCount(int count, int size)
        {
            if (count < 0 || count > (Length - Position) / size)
                throw new InvalidDataException();
            return count;
        }

        public int Read(byte[] buffer, int count)
        {
            return Read(buffer, 0, count);
        }

        /// <summary>
        /// Each WriteX here pairs with a ReadX below, moving the same number of bytes in
        /// BitConverter's platform byte order.
        /// </summary>
        public void WriteInt16(short i)
        {
            Write(BitConverter.GetBytes(i));
        }

        public void WriteUInt16(ushort i)
        {
            Write(BitConverter.GetBytes(i));
        }

        public void WriteInt32(int i)
        {
            Write(BitConverter.GetBytes(i));
        }

        public void WriteUInt32(uint i)
        {
            Write(BitConverter.GetBytes(i));
        }

        public void WriteInt64(long i)
        {
            Write(BitConverter.GetBytes(i));
        }

        public void WriteDouble(double i)
        {
            Write(BitConverter.GetBytes(i));
        }

        public void WriteFloat(float i)
        {
            Write(BitConverter.GetBytes(i));
        }

        /// <summary>
        /// Writes 1 or 0. ReadBool treats only the byte 1 as true.
        /// </summary>
        public void WriteBool(bool i)
        {
            WriteByte(i ? (byte)1 : (byte)0);
        }

        [Obsolete("void WriteText(string s, Encoding e)")]
        public void WriteString(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                WriteInt32(0);
                return;
            }
            var b = Encoding.Unicode.GetBytes(s);
            WriteInt32(b.Length);
            Write(b, 0, b.Length);
        }

        [Obsolete("void WriteText(string s, Encoding e)")]
        public void WriteText(string s)
        {
            if (s != null && s.Length > 0)
            {
                var b = Encoding.Default.GetBytes(s);
                Write(b, 0, b.Length);
            }
            WriteByte(0);
        }

        /// <summary>
        /// Writes the byte count as a UInt16 and then the bytes in e. The cast to ushort limits the
        /// text to 65535 bytes. ReadText(Encoding) must be given the same encoding.
        /// </summary>
        public void WriteText(string s, Encoding e)
        {
            if (s != null && s.Length > 0)
            {
                var b = e.GetBytes(s);
                WriteUInt16((ushort)b.Length);
                Write(b, 0, b.Length);
            }
            else
                WriteUInt16(0);
        }

        [Obsolete("void WriteText(string s, Encoding e)")]
        public void WriteText2(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                WriteInt32(0);
                return;
            }
            var b = Encoding.Default.GetBytes(s);
            for (int i = 0; i < b.Length; i++)
            {
                var vb = b[i];
                b[i] = (byte)(vb >> 4 | vb << 4);
            }
            WriteInt32(b.Length);
            Write(b, 0, b.Length);
        }

        [Obsolete("改用ReadText(Encoding)")]
        public string ReadText2()
        {
            int i = ReadInt32();
            if (i == 0)
                return "";
            CheckCount(i, 1);
            byte[] b = new byte[i];
            for (int j = 0; j < i; j++)
            {
                var vb = (byte)ReadByte();
                b[j] = (byte)(vb << 4 | vb >> 4);
            }
            return Encoding.Default.GetString(b, 0, i);
        }

        /// <summary>
        /// Writes 24 bytes, X, Y and Z as doubles. This is the element size CheckCount uses for 3D
        /// point and vector arrays.
        /// </summary>
        public void WritePoint3d(Point3d pt)
        {
            WriteDouble(pt.X);
            WriteDouble(pt.Y);
            WriteDouble(pt.Z);
        }

        public void WriteVector3d(Vector3d pt)
        {
            WriteDouble(pt.X);
            WriteDouble(pt.Y);
            WriteDouble(pt.Z);
        }

        public void WriteVector2d(Vector2d pt)
        {
            WriteDouble(pt.X);
            WriteDouble(pt.Y);
        }

        public void WritePoint2d(Point2d pt)
        {
            WriteDouble(pt.X);
            WriteDouble(pt.Y);
        }

        /// <summary>
        /// The colour travels as its packed ARGB Int32, and ReadColor rebuilds it with
        /// Color.FromArgb.
        /// </summary>
        public void WriteColor(Color c)
        {
            WriteInt32(c.ToArgb());
        }

        /// <summary>
        /// Writes a count prefix and then the elements. Null and an empty list both write 0, and
        /// each matching array reader returns null for 0, not an empty array. The other array
        /// writers follow the same rule.
        /// </summary>
        public void WriteInt32Array(IList<int> vs)
        {
            if (vs == null || vs.Count == 0)
            {
                WriteInt32(0);
                return;
            }
            WriteInt32(vs.Count);
            for (int i = 0; i < vs.Count; i++)
                WriteInt32(vs[i]);
        }

        public void WritePoint2dArray(IList<Point2d> vs)
        {
            if (vs == null || vs.Count == 0)
            {
                WriteInt32(0);
                return;
            }
            WriteInt32(vs.Count);
            for (int i = 0; i < vs.Count; i++)
            {
                Point2d pt = vs[i];
                WritePoint2d(pt);
            }
        }

        public void WritePoint3dArray(IList<Point3d> vs)
        {
            if (vs == null || vs.Count == 0)
            {
                WriteInt32(0);
                return;
            }
            WriteInt32(vs.Count);
            for (int i = 0; i < vs.Count; i++)
            {
                Point3d pt = vs[i];
                WritePoint3d(pt);
            }
        }

        public void WriteVector2dArray(IList<Vector2d> vs)
        {
            if (vs == null || vs.Count == 0)
            {
                WriteInt32(0);
                return;
            }
            WriteInt32(vs.Count);
            for (int i = 0; i < vs.Count; i++)
            {
                Vector2d pt = vs[i];
                WriteVector2d(pt);
            }
        }

        public void WriteVector3dArray(IList<Vector3d> vs)
        {
            if (vs == null || vs.Count == 0)
            {
                WriteInt32(0);
                return;
            }
            WriteInt32(vs.Count);
            for (int i = 0; i < vs.Count; i++)
            {
                Vector3d pt = vs[i];
                WriteVector3d(pt);
            }
        }

        public void WriteByteArray(byte[] bs)
        {
            if (bs == null || bs.Length == 0)
            {
                WriteInt32(0);
                return;
            }
            WriteInt32(bs.Length);
            Write(bs);
        }

        /// <summary>
        /// A length of 0 returns null. Any other length must fit in the bytes left.
        /// </summary>
        public byte[] ReadByteArray()
        {
            int len = ReadInt32();
            if (len == 0)
                return null;
            CheckCount(len, 1);
            var bs = new byte[len];
            Read(bs, 0, len);
            return bs;
        }

        public short ReadInt16()
        {
            byte[] b = new byte[2];
            Read(b, 0, 2);
            return BitConverter.ToInt16(b, 0);
        }

        public ushort ReadUInt16()
        {
            byte[] b = new byte[2];
            Read(b, 0, 2);
            return BitConverter.ToUInt16(b, 0);
        }

        public int ReadInt32()
        {
            byte[] b = new byte[4];
            Read(b, 0, 4);
            return BitConverter.ToInt32(b, 0);
        }

        public uint ReadUInt32()
        {
            byte[] b = new byte[4];
            Read(b, 0, 4);
            return BitConverter.ToUInt32(b, 0);
        }

        public long ReadInt64()
        {
            byte[] b = new byte[8];
            Read(b, 0, 8);
            return BitConverter.ToInt64(b, 0);
        }

        public double ReadDouble()
        {
            byte[] b = new byte[8];
            Read(b, 0, 8);
            return BitConverter.ToDouble(b, 0);
        }

        public float ReadFloat()
        {
            byte[] b = new byte[4];
            Read(b, 0, 4);
            return BitConverter.ToSingle(b, 0);
        }

        public bool ReadBool()
        {
            return ReadByte() == 1;
        }

        [Obsolete("改用ReadText(Encoding)")]
        public string ReadString()
        {
            int len = ReadInt32();
            if (len == 0)
                return "";
            CheckCount(len, 1);
            var b = new byte[len];
            Read(b, 0, len);
            return Encoding.Unicode.GetString(b, 0, len);
        }

        [Obsolete("改用ReadText(Encoding)")]
        public string ReadText()
        {
            int i = Find0();
            if (i == 0)
            {
                Position++;
                return "";
            }
            var b = new byte[i];
            Read(b, 0, i);
            Position++;
            return Encoding.Default.GetString(b, 0, i);
        }

        /// <summary>
        /// Reads a UInt16 count and then that many bytes, decoded with e. A count of 0 gives an
        /// empty string.
        /// </summary>
        public string ReadText(Encoding e)
        {
            int len = ReadUInt16();
            if (len == 0)
                return "";
            var b = new byte[len];
            Read(b, 0, len);
            return e.GetString(b, 0, len);
        }

        public Point3d ReadPoint3d()
        {
            // C# evaluates arguments left to right, so the three reads fill X, Y and Z in the
            // order WritePoint3d wrote them. The same holds for the other composite readers.
            Point3d pt = new Point3d(ReadDouble(), ReadDouble(), ReadDouble());
            return pt;
        }

        public Vector3d ReadVector3d()
        {
            Vector3d pt = new Vector3d(ReadDouble(), ReadDouble(), ReadDouble());
            return pt;
        }

        public Vector2d ReadVector2d()
        {
            Vector2d pt = new Vector2d(ReadDouble(), ReadDouble());
            return pt;
        }

        public Point2d ReadPoint2d()
        {
            Point2d pt = new Point2d(ReadDouble(), ReadDouble());
            return pt;
        }

        public Color ReadColor()
        {
            return Color.FromArgb(ReadInt32());
        }

        public int[] ReadInt32Array()
        {
            int i = ReadInt32();
            if (i == 0)
                return null;
            // Each element is 4 bytes, one Int32.
            CheckCount(i, 4);
            int[] vs = new int[i];
            for (int j = 0; j < i; j++)
            {
                vs[j] = ReadInt32();
            }
            return vs;
        }

        public Point2d[] ReadPoint2dArray()
        {
            int i = ReadInt32();
            if (i == 0)
                return null;
            // Each element is 16 bytes, two doubles.
            CheckCount(i, 16);
            Point2d[] vs = new Point2d[i];
            for (int j = 0; j < i; j++)
            {
                Point2d pt = ReadPoint2d();
                vs[j] = pt;
            }
            return vs;
        }

        public Point3d[] ReadPoint3dArray()
        {
            int i = ReadInt32();
            if (i == 0)
                return null;
            CheckCount(i, 24);
            Point3d[] vs = new Point3d[i];
            for (int j = 0; j < i; j++)
            {
                Point3d pt = ReadPoint3d();
                vs[j] = pt;
            }
            return vs;
        }

        public Vector2d[] ReadVector2dArray()
        {
            int i = ReadInt32();
            if (i == 0)
                return null;
            CheckCount(i, 16);
            Vector2d[] vs = new Vector2d[i];
            for (int j = 0; j < i; j++)
            {
                Vector2d pt = ReadVector2d();
                vs[j] = pt;
            }
            return vs;
        }

        public Vector3d[] ReadVector3dArray()
        {
            int i = ReadInt32();
            if (i == 0)
                return null;
            CheckCount(i, 24);
            Vector3d[] vs = new Vector3d[i];
            for (int j = 0; j < i; j++)
            {
                Vector3d pt = ReadVector3d();
                vs[j] = pt;
            }
            return vs;
        }

        /// <summary>
        /// The object serializes itself through its own Write. A null value throws
        /// ArgumentException before any bytes are written.
        /// </summary>
        public void WriteObject<T>(T value) where T : IFileObject, new()
        {
            if (value == null)
                throw new ArgumentException("不能写入空值");
            value.Write(this);
        }

        /// <summary>
        /// Reference types start as a new T, and value types start as default(T). The cast to
        /// IFileObject boxes a struct, so Read fills the boxed copy. The result is taken from that
        /// box, v, rather than from t, which keeps the values read.
        /// </summary>
        public T ReadObject<T>() where T : IFileObject, new()
        {
            var t = default(T) == null ? new T() : default(T);
            var v = (IFileObject)(object)t;
            v.Read(this);
            return (T)Convert.ChangeType(v, typeof(T));
        }

        /// <summary>
        /// Writes two floats, 8 bytes in all.
        /// </summary>
        public void WritePointf(Pointf pt)
        {
            WriteFloat(pt.X);
            WriteFloat(pt.Y);
        }

        public Pointf ReadPointf()
        {
            return new Pointf(ReadFloat(), ReadFloat());
        }

        /// <summary>
        /// Writes the point and then Bulge, 12 bytes in all, which is the size ReadVertexFs checks
        /// against.
        /// </summary>
        public void WriteVertexF(VertexF pt)
        {
            WritePointf(pt.Point);
            WriteFloat(pt.Bulge);
        }

        public VertexF ReadVertexF()
        {
            var p = ReadPointf();
            var f = ReadFloat();
            return new VertexF(p, f);
        }

        public void WriteVertexFs(IList<VertexF> pt)
        {
            if (pt == null || pt.Count == 0)
            {
                WriteInt32(0);
                return;
            }
            WriteInt32(pt.Count);
            for (int i = 0; i < pt.Count; i++)
                WriteVertexF(pt[i]);
        }

        public VertexF[] ReadVertexFs()
        {
            int c = ReadInt32();
            if (c == 0)
                return null;
            CheckCount(c, 12);
            var vs = new VertexF[c];
            for (int i = 0; i < c; i++)
                vs[i] = ReadVertexF();
            return vs;
        }
    }

    /// <summary>
    /// 生成这个格式
    /// <root attr='1' attr2='4'>
    ///   <a/>
    /// </root>
    /// </summary>
    public class XmlWriteNode
    {
        /// <summary>
        /// mName is the node's own name. Name2, once set by CollectName, replaces it in the output.
        /// </summary>
        private string mName, Name2;
        /// <summary>
        /// Adding a key that already exists throws from Dictionary.Add.
        /// </summary>
        private Dictionary<string, string> mAttributes = new Dictionary<string, string>();
        private List<XmlWriteNode> mNodes = new List<XmlWriteNode>();

        public XmlWriteNode(string name)
        {
            mName = name;
        }

        public List<XmlWriteNode> Nodes => mNodes;

        public void Add(XmlWriteNode node)
        {
            mNodes.Add(node);
        }

        /// <summary>
        /// Skips values that carry nothing: null, false, an empty string, and the text "0" from a
        /// char or from a numeric type from SByte to Double. true is stored as "1". Example: int 0
        /// is dropped, while decimal 0 and the string "0" are kept, because their type codes fall
        /// outside that range.
        /// </summary>
        public void Add(string key, object value)
        {
            if (value != null)
            {
                if (value is bool)
                {
                    if ((bool)value)
                        mAttributes.Add(key, "1");
                    return;
                }
                var s = value.ToString();
                if (s != "")
                {
                    if (s == "0" && value is IConvertible)
                    {
                        var code = (value as IConvertible).GetTypeCode();
                        if (code > TypeCode.Boolean && code < TypeCode.Decimal)
                            return;
                    }
                    mAttributes.Add(key, s);
                }
            }
        }

        /// <summary>
        /// Reads the arguments as key and value pairs: elements 0, 2, 4 are keys, taken via
        /// ToString, and 1, 3, 5 are values. An odd last element is ignored. Example: Adds("w", 3,
        /// "h", 0) adds only w='3'.
        /// </summary>
        public void Adds(params object[] values)
        {
            for (int i = 1; i < values.Length; i += 2)
                Add(values[i - 1].ToString(), values[i]);
        }

        /// <summary>
        /// Indents by depth times two spaces and puts attributes in single quotes after
        /// Text.Escape. A node without children closes itself. Otherwise each child starts on a new
        /// line one level deeper, and the closing tag is indented to match the opening one.
        /// </summary>
        private void GetString(StringBuilder sb, int depth)
        {
            var z = Name2 ?? mName;
            if (depth > 0)
                sb.Append(new string(' ', depth * 2));
            sb.Append('<');
            sb.Append(z);
            foreach (var a in mAttributes)
            {
                sb.Append(' ');
                sb.Append(a.Key);
                sb.Append("='");
                sb.Append(Text.Escape(a.Value));
                sb.Append('\'');
            }
            if (mNodes.Count == 0)
            {
                sb.Append("/>");
                return;
            }
            sb.Append(">");
            foreach (var a in mNodes)
            {
                sb.Append("\n");
                a.GetString(sb, depth + 1);
            }
            sb.Append("\n");
            if (depth > 0)
                sb.Append(new string(' ', depth * 2));
            sb.Append("</");
            sb.Append(z);
            sb.Append(">");
        }

        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            GetString(sb, 0);
            return sb.ToString();
        }

        /// <summary>
        /// Creates or overwrites the file at pth and writes the whole rendered tree once, using
        /// StreamWriter's default encoding.
        /// </summary>
        public void SaveFile(string pth)
        {
            using (var file = new System.IO.StreamWriter(pth))
                file.Write(ToString());
        }

        /// <summary>
        /// 属性名整理
        /// </summary>
        /// <param name="names">存储名称</param>
        /// <param name="f">生成名称参数是节点名称和当前属性序号</param>
        public void CollectName(XmlWriteNode names, Func<string, int, string> f)
        {
            // Cleared so that each call derives the name again from the current contents of names.
            Name2 = null;
            foreach (var a in names.mAttributes)
            {
                if (mName == a.Value)
                {
                    Name2 = a.Key;
                    break;
                }
            }
            if (Name2 == null)
            {
                int i = names.mAttributes.Count + 1;
                if (f != null)
                    Name2 = f(mName, i);
                else
                    Name2 = 'a' + i.ToString();
                if (Name2 != null && Name2 != "")
                    names.Add(Name2, mName);
            }
            foreach (var nd in mNodes)
            {
                nd.CollectName(names, f);
            }
        }
    }
}
