/*
 * Holds one or two 16-bit lengths. A zero second length, or two equal lengths, means a single
 * value, and two different ones form a range. Extract reads a number or a range from text and
 * scales it by a unit, and ToString prints the single or range form. The + and - operators spread
 * a single value to both ends before combining, then collapse equal ends back to a single value.
 * Values are written as the two lengths in order.
 */
using System;

namespace Grand
{
    /// <summary>
    /// 缝份，双长度。
    /// </summary>
    public struct SLength : IFileObject
    {
        /// <summary>
        /// mLen1。
        /// </summary>
        private UInt16 mLen1;
        /// <summary>
        /// mLen2。
        /// </summary>
        private UInt16 mLen2;

        /// <summary>
        /// SLength。
        /// </summary>
        public SLength(int v1, int v2)
        {
            mLen1 = (UInt16)v1;
            mLen2 = (UInt16)v2;
        }

        /// <summary>
        /// SLength。
        /// </summary>
        public SLength(int v)
        {
            mLen1 = (UInt16)v;
            mLen2 = 0;
        }

        /// <summary>
        /// 是否为空值。
        /// </summary>
        public bool IsZero
        {
            get
            {
                return mLen1 == 0 && mLen2 == 0;
            }
        }

        /// <summary>
        /// 是否常规值。
        /// </summary>
        public bool IsOne
        {
            get
            {
                // True whenever there is effectively one value: equal parts or either part zero.
                // (10,0) and (10,10) qualify, (10,12) does not.
                return (mLen1 == mLen2 || mLen1 == 0) || this.mLen2 == 0;
            }
        }

        /// <summary>
        /// 分解。
        /// </summary>
        /// <param name="v">要分解的字符串。</param>
        /// <param name="del">是否删除被分解掉的部分。</param>
        /// <returns>并不总是返回有效值，当无法分解的时候返回null。</returns>
        public static SLength? Extract(ref string v, int unit = 0, bool del = false)
        {
            if (string.IsNullOrEmpty(v))
            {
                return null;
            }
            // A is a number with optional decimals, and an optional B follows '~', the full-width
            // '～' or '-'.
            string exp = @"(?<A>\d+(\.\d+)?)([~～-](?<B>\d+(\.\d+)?))?";
            System.Text.RegularExpressions.GroupCollection xxx;
            xxx = Text.GetGroups(ref v, exp, del);
            if (xxx == null)
            {
                return null;
            }

            double vv1 = Text.Val(xxx["A"].Value);
            double vv2 = Text.Val(xxx["B"].Value);
            // unit 0 keeps the numbers as they are; otherwise they are multiplied by unit × 10, so
            // with unit 1 a value of 1.5 becomes 15.
            double z = (unit == 0) ? 1 : unit * 10;
            int l1, l2;
            // Math.Round rounds halves to even, so 2.5 after scaling is stored as 2.
            l1 = (int)Math.Round(vv1 * z);
            l2 = (int)Math.Round(vv2 * z);
            SLength ret = new SLength(l1, l2);
            // A result where both lengths round to zero is reported as no match.
            if (ret.IsZero)
            {
                return null;
            }
            else
            {
                return ret;
            }
        }
        /// <summary>
        /// 缝份
        /// </summary>
        public int this[int i]
        {
            get
            {
                // Index 0 is the first length; every other index returns the second.
                if (i == 0)
                {
                    return mLen1;
                }
                else
                {
                    return mLen2;
                }
            }
        }

        /// <summary>
        /// 大的值
        /// </summary>
        public int Max
        {
            get
            {
                return Math.Max(mLen1, mLen2);
            }
        }

        /// <summary>
        /// 小的值
        /// </summary>
        public int Min
        {
            get
            {
                // A zero part is ignored, so (0,12) gives 12 and (8,12) gives 8.
                if (mLen1 == 0 || mLen2 == 0)
                {
                    return Max;
                }
                return Math.Min(mLen1, mLen2);
            }
        }
        /// <summary>
        /// 普通的转换
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            int v1 = mLen1 < 0 ? 0 : mLen1;
            int v2 = mLen2 < 0 ? 0 : mLen2;
            // The result is "" for zero and one number when the parts are equal or the second is
            // zero. It is the second alone when only the first is zero, and otherwise "v1~v2", so
            // (8,12) gives "8~12".
            if (v1 == 0 && v2 == 0)
            {
                return "";
            }
            else if (v1 == v2 || v2 == 0)
            {
                return v1.ToString();
            }
            else if (v1 == 0)
            {
                return v2.ToString();
            }
            return v1 + "~" + v2;
        }

        /// <summary>
        /// 转为文字
        /// </summary>
        /// <param name="unit">单位厘米分</param>
        /// <returns></returns>
        public string ToString(int unit)
        {
            int v1 = mLen1 < 0 ? 0 : mLen1;
            int v2 = mLen2 < 0 ? 0 : mLen2;
            if (v1 == 0 && v2 == 0)
            {
                return "";
            }
            else if (v1 == v2 || v2 == 0)
            {
                // Uses the same choice of forms as ToString(), with each number formatted through
                // Text.ToUnitString.
                return Text.ToUnitString(v1.ToString(), unit);
            }
            else if (v1 == 0)
            {
                return Text.ToUnitString(v2.ToString(), unit);
            }
            return Text.ToUnitString(v1.ToString(), unit) + "~" + Text.ToUnitString(v2.ToString(), unit);
        }

        /// <summary>
        /// 空值
        /// </summary>
        public static SLength ZERO;

        #region 隐式转换
        /// <summary>
        /// int to SLength
        /// </summary>
        /// <param name="v"></param>
        /// <returns></returns>
        public static implicit operator SLength(int v)
        {
            return new SLength(v);
        }

        /// <summary>
        /// SLength to int
        /// </summary>
        /// <param name="v"></param>
        /// <returns></returns>
        public static explicit operator int(SLength v)
        {
            // Only the first length is returned, so (0,12) converts to 0.
            return v.mLen1;
        }

        /// <summary>
        /// double to SLength
        /// </summary>
        /// <param name="v"></param>
        /// <returns></returns>
        public static explicit operator SLength(double v)
        {
            // The fraction is truncated: 12.9 gives 12.
            return new SLength((int)v);
        }

        /// <summary>
        /// SLength to double
        /// </summary>
        /// <param name="v"></param>
        /// <returns></returns>
        public static explicit operator double(SLength v)
        {
            return (double)(v.mLen1);
        }
        #endregion

        #region 比较
        /// <summary>
        /// ==号
        /// </summary>
        public static bool operator ==(SLength j1, SLength j2)
        {
            if (j1.mLen1 != j2.mLen1)
            {
                return false;
            }
            // Raw fields are compared, so (10,0) and (10,10) are unequal although both print "10".
            return j1.mLen2 == j2.mLen2;
        }

        /// <summary>
        /// !=号
        /// </summary>
        public static bool operator !=(SLength j1, SLength j2)
        {
            if (j1.mLen1 != j2.mLen1)
            {
                return true;
            }

            return j1.mLen2 != j2.mLen2;
        }

        /// <summary>
        /// equals
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is SLength)
            {
                SLength L = (SLength)obj;
                return (L == this);
            }
            return false;
        }
        /// <summary>
        /// hashcode
        /// </summary>
        public override int GetHashCode()
        {
            return this.mLen1.GetHashCode() ^ this.mLen2.GetHashCode();
        }
        #endregion

        #region 加减运算
        /// <summary>
        /// 加法
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static SLength operator +(SLength a, SLength b)
        {
            // A single value is spread to both ends first: (10,0)+(3,5) adds 3 and 5 to 10 and 10
            // and gives (13,15).
            int aa = a.mLen1 != 0 ? a.mLen1 : a.mLen2;
            int bb = a.mLen2 != 0 ? a.mLen2 : a.mLen1;

            int cc = b.mLen1 != 0 ? b.mLen1 : b.mLen2;
            int dd = b.mLen2 != 0 ? b.mLen2 : b.mLen1;

            aa += cc;
            bb += dd;

            // Equal ends collapse to a single value, so (10,0)+(5,0) gives (15,0) rather than
            // (15,15).
            if (aa == bb)
            {
                bb = 0;
            }
            return new SLength(aa, bb);
        }

        /// <summary>
        /// 减法
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static SLength operator -(SLength a, SLength b)
        {
            int aa = a.mLen1 != 0 ? a.mLen1 : a.mLen2;
            int bb = a.mLen2 != 0 ? a.mLen2 : a.mLen1;

            int cc = b.mLen1 != 0 ? b.mLen1 : b.mLen2;
            int dd = b.mLen2 != 0 ? b.mLen2 : b.mLen1;

            // Same folding as addition. A negative difference is clamped to zero: (3,0)-(5,0)
            // gives 0.
            aa -= cc;
            bb -= dd;
            aa = Math.Max(aa, 0);
            bb = Math.Max(bb, 0);

            if (aa == bb)
            {
                bb = 0;
            }

            return new SLength(aa, bb);

        }

        /// <summary>
        /// 加法
        /// </summary>
        public static SLength operator +(SLength a, int b)
        {
            // The int becomes the single value (b,0), which the fold then adds to both ends.
            return a + (SLength)b;
        }

        /// <summary>
        /// 减法
        /// </summary>
        public static SLength operator -(SLength a, int b)
        {
            return a - (SLength)b;
        }

        /// <summary>
        /// 乘法
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static SLength operator *(SLength a, double b)
        {
            // Each part is scaled and truncated with no folding: (15,0)*1.5 gives (22,0), and a
            // zero part stays zero.
            return new SLength((int)(a.mLen1 * b),(int) (a.mLen2 * b));
        }
        /// <summary>
        /// 除法
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static SLength operator /(SLength a, double b)
        {
            // Truncates like multiplication: (15,25)/2 gives (7,12).
            return new SLength((int)(a.mLen1 / b), (int)(a.mLen2 / b));
        }
        #endregion
        #region IFileObject 成员
        /// <summary>
        /// Write to SerializationWriter
        /// </summary>
        public void Write(IWriteObject f)
        {
            // Four bytes, first length then second, read back in that order.
            f.WriteUInt16(mLen1);
            f.WriteUInt16(mLen2);
        }
        /// <summary>
        /// Read from SerializationReader
        /// </summary>
        public void Read(IReadObject f)
        {
            mLen1 = f.ReadUInt16();
            mLen2 = f.ReadUInt16();
        }
        #endregion
    }
}
