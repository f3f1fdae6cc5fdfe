/*
 * Parses and holds a beam cross-section written as width by height, with an optional second
 * height, and stores it as three 16-bit values. Extract pulls the first matching size out of a
 * text and can cut it out of that text. The constructors and setters keep the second height at
 * zero unless it differs from the first, ToString writes the size back out, and Write/Read persist
 * the three values in a fixed order.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// 大梁截面尺寸
    /// </summary>
    public struct BeamSize : IFileObject
    {
        /// <summary>
        /// Width and first height are 2 to 4 digits joined by x, X, * or ×, with optional single
        /// spaces; a second height may follow after ~ or /, e.g. "300x600/800" gives groups 300,
        /// 600 and 800.
        /// </summary>
        internal static readonly string Exp = @"(\d{2,4})[ ]?[xX*×][ ]?(\d{2,4})([~/](\d{2,4}))?";
        public static readonly string Exp2 = Exp + @"([xX*×](\d))?";
        static internal Regex ExpRegex = null;

        public static BeamSize? Extract(ref string txt, bool del = false)
        {
            // The regex is built on the first call and cached in the static field for later calls.
            if (ExpRegex == null)
                ExpRegex = new Regex(Exp);
            if(ExpRegex.IsMatch(txt))
            {
                Match M = ExpRegex.Match(txt);
                int w = int.Parse(M.Groups[1].Value);
                int h1 = int.Parse(M.Groups[2].Value);
                int h2 = M.Groups[4].Value != "" ? int.Parse(M.Groups[4].Value) : 0;
                // With del set, only the first match is replaced by a newline, so the returned
                // text no longer holds this size.
                if (del)
                    txt = ExpRegex.Replace(txt, "\n", 1);
                return new BeamSize(w, h1, h2);
            }
            return null;
        }

        public override string ToString()
        {
            // A zero width or first height counts as no size and prints as an empty string.
            if (mWidth == 0|| mHeight1 == 0 )
                return "";
            return mHeight2 == 0 ? mWidth + "x" + mHeight1 : mWidth + "x" + mHeight1 + "/" + mHeight2;
        }

        private ushort mWidth,mHeight1,mHeight2;

        public BeamSize(int w, int h)
        {
            mWidth = (ushort)w;
            mHeight1 = (ushort)h;
            mHeight2 = 0;
        }

        /// <summary>
        /// Heights are stored smaller first, and a missing second height (0) is folded away: (300,
        /// 600, 0) gives min 0 and max 600, so mHeight1 becomes 600 and mHeight2, now equal to it,
        /// is reset to 0; (300, 800, 600) stores 600 and 800.
        /// </summary>
        public BeamSize(int w, int h1, int h2)
        {
            mWidth = (ushort)w;
            mHeight1 = (ushort)Math.Min(h1, h2);
            mHeight2 = (ushort)Math.Max(h1, h2);
            if (mHeight1 == 0)
                mHeight1 = mHeight2;
            if (mHeight1 == mHeight2)
                mHeight2 = 0;
        }

        public int MaxHeight{get{return Math.Max(mHeight1, mHeight2);}}

        public int Width
        {
            get { return mWidth; }
            set { mWidth = (ushort)value; }
        }
        public int Height1
        {
            get { return mHeight1; }
            set 
            {
                // Setting 0 or a value equal to the second height clears the second height; the
                // two heights are not reordered here.
                mHeight1 = (ushort)value;
                if (mHeight1 == 0 || mHeight1 == mHeight2)
                    mHeight2 = 0;
            }
        }
        public int Height2
        {
            get { return mHeight2; }
            set
            {
                mHeight2 = (ushort)value;
                if (mHeight1 == mHeight2)
                    mHeight2 = 0;
            }
        }

        #region IFileObject 成员

        /// <summary>
        /// Read must take the values in this same order: width, first height, second height.
        /// </summary>
        public void Write(IWriteObject f)
        {
            f.WriteUInt16(mWidth);
            f.WriteUInt16(mHeight1);
            f.WriteUInt16(mHeight2);
        }

        public void Read(IReadObject f)
        {
            mWidth = f.ReadUInt16();
            mHeight1 = f.ReadUInt16();
            mHeight2 = f.ReadUInt16();
        }

        #endregion
    }
}
