/*
 * Holds a count with one JB and ZJ pair, parses it from text, prints it with the count first,
 * compares it field by field and writes it through IFileObject. Extract looks for digits followed
 * by the JB and ZJ patterns and builds the value through the constructor, so the count passes
 * through the SL setter. Implicit conversions move between this type and JB_ZJ, using a count of 1
 * one way and dropping the count the other. The + and - operators change only the count.
 */
using System;
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// 用于排料中记录JB_ZJ，外加一个总数
    /// </summary>
    public struct SL_JB_ZJ : IFileObject
    {
        /// <summary>
        /// mSL数量
        /// </summary>
        private UInt16 mSL;
        /// <summary>
        /// JB布幅
        /// </summary>
        public JB JB;
        /// <summary>
        /// ZJ折介
        /// </summary>
        public ZJ ZJ;

        /// <summary>
        /// 构造一个SL_JB_ZJ
        /// </summary>
        public SL_JB_ZJ(int sl, JB jb, ZJ zj)
        {
            // mSL must be assigned before the SL setter can be called from a struct constructor.
            mSL = 0;
            this.JB = jb;
            this.ZJ = zj;
            SL = sl;
        }

        /// <summary>
        /// 构造一个SL_JB_ZJ
        /// </summary>
        public SL_JB_ZJ(String txt)
        {
            // Text that doesn't match leaves a count of 0 and zero JB and ZJ.
            SL_JB_ZJ? t1 = SL_JB_ZJ.Extract(ref txt);
            if (t1 != null)
            {
                this.mSL = t1.Value.mSL;
                this.JB = t1.Value.JB;
                this.ZJ = t1.Value.ZJ;
            }
            else
            {
                this.mSL = 0;
                this.JB = 0;
                this.ZJ = 0;
                SL = 0;
            }
        }

        /// <summary>
        /// SL数量
        /// </summary>
        public int SL
        {
            get
            {
                return mSL;
            }
            set
            {
                // Negative counts become 0, so the - operator never yields a negative count.
                if (value < 0)
                {
                    value = 0;
                }

                mSL = (ushort)value;
            }
        }

        /// <summary>
        /// JBZJ
        /// </summary>
        public static SL_JB_ZJ? Extract(ref string txt, bool del = false)
        {
            // The regex is built on first use; a null txt makes IsMatch throw
            // ArgumentNullException.
            if (ExpRegex == null)
            {
                ExpRegex = new Regex(Exp);
            }
            if (ExpRegex.IsMatch(txt))
            {
                Match m = ExpRegex.Match(txt);
                // Group 1 is the count, group 2 the JB text and group 3 the ZJ number, whose
                // decimal part becomes ZJ's half flag.
                int sl = int.Parse(m.Groups[1].Value);
                JB jb = m.Groups[2].Value;
                ZJ zj = (ZJ)(float.Parse(m.Groups[3].Value));
                if (del)
                {
                    // Replaces only the first match with a newline.
                    txt = ExpRegex.Replace(txt, "\n", 1);
                }
                return new SL_JB_ZJ(sl, jb, zj);
            }
            else
            {
                return null;
            }
        }
        /// <summary>
        /// SL_JB_ZJ
        /// </summary>
        public static implicit operator SL_JB_ZJ(String v)
        {
            SL_JB_ZJ? s = SL_JB_ZJ.Extract(ref v);
            if (s != null)
            {
                return s.Value;
            }
            else
            {
                return new SL_JB_ZJ();
            }
        }

        /// <summary>
        /// JB_ZJ
        /// </summary>
        public static implicit operator JB_ZJ(SL_JB_ZJ v)
        {
            // The count is dropped.
            return new JB_ZJ(v.JB, v.ZJ);
        }

        /// <summary>
        /// SL_JB_ZJ
        /// </summary>
        public static implicit operator SL_JB_ZJ(JB_ZJ v)
        {
            // A bare pair counts as one.
            return new SL_JB_ZJ(1, v.JB, v.ZJ);
        }


        /// <summary>
        /// getString
        /// </summary>
        public string RepString
        {
            get
            {
                // The count comes first, then the JB's report text and the ZJ: count 3 with ZJ 7.5
                // gives "3", the JB text, then "7.5".
                return SL + JB.RepString + ZJ.ToString();
            }
        }

        /// <summary>
        /// BLZJ
        /// </summary>
        public override string ToString()
        {
            return SL + JB.ToString() + ZJ.ToString();
        }

        #region 比较
        /// <summary>
        /// ==号
        /// </summary>
        public static bool operator ==(SL_JB_ZJ j1, SL_JB_ZJ j2)
        {
            if (j1.SL != j2.SL)
            {
                return false;
            }
            if (j1.JB != j2.JB)
            {
                return false;
            }
            // ZJ equality uses the raw byte, so 7 and 7.5 differ.
            return j1.ZJ == j2.ZJ;
        }

        /// <summary>
        /// !=号
        /// </summary>
        public static bool operator !=(SL_JB_ZJ j1, SL_JB_ZJ j2)
        {
            if (j1.SL != j2.SL)
            {
                return true;
            }

            if (j1.JB != j2.JB)
            {
                return true;
            }

            if (j1.ZJ != j2.ZJ)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Equals
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is SL_JB_ZJ)
            {
                return (SL_JB_ZJ)obj == this;
            }
            return false;
        }
        /// <summary>
        /// 哈希
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            return this.mSL.GetHashCode() ^ this.JB.GetHashCode() ^ this.ZJ.GetHashCode();
        }

        /// <summary>
        /// 判断是否为空
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                // Through ZJ's implicit int conversion only the integer part is tested, so a ZJ of
                // 0.5 counts as empty, and so does a count of 0.
                if (this.ZJ <= 0)
                {
                    return true;
                }

                if (this.SL <= 0)
                {
                    return true;
                }

                return false; ;
            }
        }
        #endregion
        #region IFileObject 成员
        /// <summary>
        /// Write to SerializationWriter
        /// </summary>
        public void Write(IWriteObject f)
        {
            // JB, ZJ, then the count; Read must follow the same order.
            JB.Write(f);
            ZJ.Write(f);
            f.WriteUInt16(mSL);
        }
        /// <summary>
        /// Read from SerializationReader
        /// </summary>
        public void Read(IReadObject f)
        {
            this.JB = f.ReadObject<JB>();
            this.ZJ = f.ReadObject<ZJ>();
            mSL = f.ReadUInt16();
        }
        #endregion

        /// <summary>
        /// 加号
        /// </summary>
        /// <param name="j"></param>
        /// <param name="sl"></param>
        /// <returns></returns>
        public static SL_JB_ZJ operator +(SL_JB_ZJ j, int sl)
        {
            // Only the count changes; JB and ZJ are carried over.
            return new SL_JB_ZJ(j.SL + sl, j.JB, j.ZJ);
        }

        /// <summary>
        /// 减号
        /// </summary>
        /// <param name="j"></param>
        /// <param name="sl"></param>
        /// <returns></returns>
        public static SL_JB_ZJ operator -(SL_JB_ZJ j, int sl)
        {
            // Built through the constructor, so the SL setter clamps the result: a count of 2
            // minus 5 gives 0.
            return new SL_JB_ZJ(j.SL - sl, j.JB, j.ZJ);
        }

        /// <summary>
        /// Group 1 is one or more count digits, followed by JB.Exp and then ZJ.Exp.
        /// </summary>
        internal static readonly string Exp = String.Format(@"(\d+)({0})({1})", JB.Exp, Grand.ZJ.Exp);
        internal static Regex ExpRegex = null;
    }
}
