/*
 * Parses and holds a Y or PY steel-plate beam size. The type is packed into the top bit of the
 * 16-bit width, so the whole size persists as two UInt16 values. Extract reads the first match
 * from a text, the Type and Width accessors mask that bit in and out, and ToString writes the
 * prefix, width and height back.
 */
using System;
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// 大梁截面尺寸 Y形钢板 梁
    /// </summary>
    public struct BeamYeSize : IFileObject
    {
        /// <summary>
        /// PY is tried before Y, so "PY300x500" is not read as a Y size; with IgnoreCase, "py" and
        /// "y" match as well.
        /// </summary>
        internal static readonly string Exp = @"(PY|Y)(\d{2,4})[ ]?[xX*×][ ]?(\d{2,4})";
        static internal Regex ExpRegex = null;
        public BeamYeSize(BeamYeType t,int w, int h)
        {
            // Width keeps its low 15 bits, and a PY size sets 0x8000: PY width 300 is stored as
            // 33068 while Width still returns 300.
            mWidth = (ushort)(w & 0x7fff);
            mHeight = (ushort)h;
            if (t == BeamYeType.PY)
                mWidth |= 0x8000;
        }

        public BeamYeType Type { get { return ((mWidth & 0x8000) > 0) ? (BeamYeType.PY) : (BeamYeType.Y); } set
        {
            if (value == BeamYeType.PY)
                mWidth = (ushort)((mWidth & 0x7fff) | 0x8000);
            else
                mWidth = (ushort)(mWidth & 0x7fff);
        } }

        public int Width { get { return mWidth & 0x7fff; } set 
        {
            // The type bit is saved before the new width is masked to 15 bits, then put back.
            int vv = mWidth & 0x8000;
            mWidth = (ushort)(value & 0x7fff);
            if (vv > 0)
                mWidth =(ushort)(mWidth| 0x8000);
        } }
        public int Height { get { return mHeight; } set { mHeight = (ushort)value; } }

        private ushort mWidth, mHeight;

        public override string ToString()
        {
            if (Width == 0|| Height == 0 )
                return "";
            return (Type == BeamYeType.PY ? "PY" : "Y") + Width + "x" + Height;
        }

        public static BeamYeSize? Extract(ref string txt, bool del = false)
        {
            if (ExpRegex == null)
                ExpRegex = new Regex(Exp, RegexOptions.IgnoreCase);
            if (ExpRegex.IsMatch(txt))
            {
                Match M = ExpRegex.Match(txt);
                // The group is upper-cased, so any match other than Y must be PY.
                BeamYeType type = M.Groups[1].Value.ToUpper() == "Y" ? BeamYeType.Y : BeamYeType.PY;
                int w = int.Parse(M.Groups[2].Value);
                int h = int.Parse(M.Groups[3].Value);
                if (del)
                    txt = ExpRegex.Replace(txt, "\n", 1);
                return new BeamYeSize(type, w, h);
            }
            return null;
        }

        #region IFileObject 成员

        public void Write(IWriteObject f)
        {
            // The stored width includes the type bit, so Read restores the type as well.
            f.WriteUInt16(mWidth);
            f.WriteUInt16(mHeight);
        }

        public void Read(IReadObject f)
        {
            mWidth = f.ReadUInt16();
            mHeight = f.ReadUInt16();
        }

        #endregion
    }
}
