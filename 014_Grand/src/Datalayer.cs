/*
 * JB keeps a small code in one byte, V, and builds it from letters, from the chars 130 to 133,
 * from ints or from bytes through implicit conversions. It compares by V and writes or reads
 * exactly that byte through IWriteObject and IReadObject. Replace and RepString switch text
 * between plain letters and the chars 130 to 133. The enums list beam kinds, a two-value beam flag
 * and bit-valued token kinds. The interfaces set the contracts for binary and XML persistence and
 * for 2D linear geometry.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Grand
{
    public struct JB : IFileObject
    {
        /// <summary>
        /// The code itself; a default JB holds 0, the byte constructor clamps to 1..4, and Read
        /// stores whatever byte it gets.
        /// </summary>
        internal byte V;
        /// <summary>
        /// With IsABC false, A-D and a-d become chars 130-133 ('C' is 67, so 130+67-65 = 132); with
        /// IsABC true, chars 130-133 become upper-case A-D, so lower case is not restored. Null or
        /// empty text comes back as is.
        /// </summary>
        public static string Replace(string s, bool IsABC)
        {
            if (string.IsNullOrEmpty(s))
            {
                return s;
            }
            char[] a = new char[s.Length];
            for (int i = 0; i < s.Length; i++)
            {
                if (IsABC == false && s[i] > '@' && s[i] < 'E')
                {
                    a[i] = Convert.ToChar(130 + s[i] - 65);
                    continue;
                }
                if ((IsABC == false && s[i] > '`') && (s[i] < 'e'))
                {
                    a[i] = Convert.ToChar(130 + s[i] - 97);
                    continue;
                }
                if ((IsABC == true && s[i] > 0x81) && (s[i] < 0x86))
                {
                    a[i] = Convert.ToChar(65 + s[i] - 130);
                    continue;
                }
                // Every other char is copied unchanged, so the result always has the input's
                // length.
                a[i] = s[i];
            }
            return new string(a);
        }
        public byte ToByte()
        {
            return this.V;
        }
        /// <summary>
        /// Example: 0 becomes 1 and 9 becomes 4.
        /// </summary>
        private JB(byte v)
        {
            if (v < 1)
            {
                v = 1;
            }
            else if (v > 4)
            {
                v = 4;
            }
            this.V = v;
        }
        /// <summary>
        /// V starts at 1, so any char the checks below do not match gives code 1; 'c' gives 3 and
        /// (char)131 gives 2.
        /// </summary>
        private JB(char t)
        {
            this.V = 1;
            if (('A' <= t) && (t <= 'E'))
            {
                this.V = (byte)((t - 'A') + 1);
            }
            if (('a' <= t) && (t <= 'e'))
            {
                this.V = (byte)((t - 'a') + 1);
            }
            if ((char)130 <= t && t <= (char)133)
            {
                this.V = (byte)((t - 130) + 1);
            }
        }
        /// <summary>
        /// Only the first char counts; empty text, like any char outside A-E, gives code 1.
        /// </summary>
        public static implicit operator JB(string v)
        {
            return new JB(v.Length > 0 ? v[0] : ' ');
        }
        public static implicit operator JB(char v)
        {
            return new JB(v);
        }
        /// <summary>
        /// The int is cast to byte before clamping, so 257 wraps to 1 and -1 becomes 255, then 4.
        /// </summary>
        public static implicit operator JB(int v)
        {
            return new JB((byte)v);
        }
        public static implicit operator JB(byte v)
        {
            return new JB(v);
        }
        public static explicit operator int(JB v)
        {
            return v.V;
        }
        public static explicit operator string(JB v)
        {
            return v.ToString();
        }
        /// <summary>
        /// Example: V = 3 gives 'A'+2 = "C"; a default JB with V = 0 gives "@".
        /// </summary>
        public override string ToString()
        {
            return Convert.ToChar(0x41 + (this.V - 1)).ToString();
        }
        /// <summary>
        /// The single char that Replace uses for this code: 1 gives 0x82 (130), up to 4 giving
        /// 0x85. Any other V, including 0, falls through to 0x82.
        /// </summary>
        public string RepString
        {
            get
            {
                switch (this.V)
                {
                    case 2:
                        return new string(new char[] { '\x0083' });

                    case 3:
                        return new string(new char[] { '\x0084' });

                    case 4:
                        return new string(new char[] { '\x0085' });
                }
                return new string(new char[] { '\x0082' });
            }
        }
        public static bool operator ==(JB j1, JB j2)
        {
            return (j1.V == j2.V);
        }
        public static bool operator !=(JB j1, JB j2)
        {
            return (j1.V != j2.V);
        }
        /// <summary>
        /// The int is compared raw without clamping, so a JB holding 4 is not equal to 7.
        /// </summary>
        public static bool operator ==(JB j1, int j2)
        {
            return (j1.V == j2);
        }
        public static bool operator !=(JB j1, int j2)
        {
            return (j1.V != j2);
        }
        /// <summary>
        /// The char goes through the char constructor first, so 'b', 'B' and (char)131 all equal
        /// code 2.
        /// </summary>
        public static bool operator ==(JB j1, char j2)
        {
            return (j1 == new JB(j2));
        }
        public static bool operator !=(JB j1, char j2)
        {
            return (j1 != new JB(j2));
        }
        /// <summary>
        /// Only a boxed int, char or JB can match; a boxed byte or a string returns false even
        /// though implicit conversions from them exist.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is int)
            {
                return (this == ((int)obj));
            }
            if (obj is char)
            {
                return (this == ((char)obj));
            }
            if (obj is JB)
            {
                return (this == ((JB)obj));
            }
            return false;
        }
        /// <summary>
        /// Hashes V alone, matching == between two JB values.
        /// </summary>
        public override int GetHashCode()
        {
            return this.V.GetHashCode();
        }
        public void Write(IWriteObject f)
        {
            f.WriteByte(this.V);
        }
        /// <summary>
        /// The int from ReadByte is cast to byte and stored without the clamping the constructors
        /// apply.
        /// </summary>
        public void Read(IReadObject f)
        {
            this.V = (byte)f.ReadByte();
        }
        /// <summary>
        /// The same byte through an object that implements IWriteObject or IReadObject.
        /// </summary>
        public void Write(object f)
        {
            Write((IWriteObject)f);
        }
        /// <summary>
        /// Starts from a default JB (V = 0), which Read then overwrites.
        /// </summary>
        public static JB Read(object f)
        {
            JB j = new JB();
            j.Read((IReadObject)f);
            return j;
        }
        /// <summary>
        /// Matches one of the four grade letters in either case, or the code Replace turns it into.
        /// </summary>
        public static readonly string Exp = "[ABCDabcd\u0082-\u0085]";
    }


    //----------------------------------------------------------------------------



    public enum BeamType : byte
    {
        Unknown = 0,
        L = 1,
        Lg = 2,
        KL = 3,
        XL = 4,
        WKL = 5,
        KBL = 6,
        KZL = 7,
        TZL = 8,
        JZL = 9,
        JZLg = 10,
        LL = 11,
        LLK = 12,
        AL = 13,
        BKL = 14,
        TL = 15,
        JL = 16,
        JCL = 17,
        JLL = 18,
        CTL = 19,
        TJL = 20,
        /// <summary>
        /// Other sits at the top of the byte range, so the values 21 to 254 are unassigned.
        /// </summary>
        Other = 255
    }


    //----------------------------------------------------------------------------


    public enum BeamYeType : byte
    {
        PY = 1,
        Y = 0
    }

    //----------------------------------------------------------------------------


    internal enum CodeType : uint
    {
        /// <summary>
        /// END has all 32 bits set and NO is 0; every other member is a distinct single bit, from
        /// OperLE (2) up to Letter (0x100000), so members can be combined and tested with masks.
        /// </summary>
        END = 0xffffffff,
        Letter = 0x100000,
        NO = 0,
        Number = 0x80000,
        OperAdd = 0x80,
        OperAnd = 0x1000,
        OperAssign = 0x8000,
        OperDiv = 0x400,
        OperEQ = 0x10,
        OperGE = 4,
        OperGT = 0x40,
        OperLE = 2,
        OperLT = 0x20,
        OperMul = 0x200,
        OperNEQ = 8,
        OperOr = 0x2000,
        OperPow = 0x800,
        OperSub = 0x100,
        OperXor = 0x4000,
        SymBC = 0x20000,
        SymBO = 0x10000,
        SymSEP = 0x40000
    }

    //----------------------------------------------------------------------------


    public interface IFileObject
    {
        void Write(IWriteObject f);
        void Read(IReadObject f);
    }

    //----------------------------------------------------------------------------


    public interface IReadObject
    {
        /// <summary>
        /// ReadByte returns int while WriteByte takes byte; JB casts the result back to byte.
        /// </summary>
        int ReadByte();
        ushort ReadUInt16();
        uint ReadUInt32();
        short ReadInt16();
        int ReadInt32();
        float ReadFloat();
        double ReadDouble();
        bool ReadBool();
        string ReadText(Encoding e);
        /// <summary>
        /// The new() constraint lets an implementation create the instance before filling it
        /// through its Read method.
        /// </summary>
        T ReadObject<T>() where T : IFileObject, new();
    }



    //----------------------------------------------------------------------------



    public interface IWriteObject
    {
        void WriteByte(byte value);
        void WriteUInt16(ushort i);
        void WriteUInt32(uint i);
        void WriteInt16(short i);
        void WriteInt32(int i);
        void WriteFloat(float i);
        void WriteDouble(double i);
        void WriteBool(bool i);
        void WriteText(string s, Encoding e);
        void WriteObject<T>(T value) where T : IFileObject, new();
    }

    //----------------------------------------------------------------------------


    public interface IXmlFileObject
    {
        /// <summary>
        /// Returns the node it builds rather than writing into a given writer.
        /// </summary>
        XmlWriteNode Write();
        void Read(XmlReadNode f);
    }

    //----------------------------------------------------------------------------


    public interface Linear2d
    {
        Point2d[] IntersectPoint(Line2d L);
        Point2d[] IntersectPoint(Linear2d L);
        /// <summary>
        /// Marshals the result as a one-byte bool when it crosses to unmanaged code.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        bool isParallel(Linear2d L, double tol);
        double Length();
        Point2d DistLatelyPoint(Point2d pt);
    }
}

//----------------------------------------------------------------------------
