/*
 * Holds a count, a first JB/ZJ pair and an optional second pair packed into a 16-bit word, where
 * zero means the second pair is the same as the first. setJBZJ2 and getJBZJ2 pack and unpack that
 * word, and the indexer exposes the pairs as positions 0 and 1. Extract always builds a second
 * pair, defaulting to the first, and leaves it to the constructor to collapse a repeat. ToString
 * and RepString print the second pair in short form when it shares the JB, and values are written
 * as first pair, count, then packed word.
 */
using System;
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// 用于排料中记录一个JB_2ZJ，外加一个总数
    /// </summary>
    public struct SL_JB_2ZJ : IFileObject
    {
        internal UInt16 mSL;
        internal JB_ZJ Value1;
        /// <summary>
        /// The high byte is the second pair's JB.V and the low byte its ZJ.V; 0 means there is no
        /// separate second pair.
        /// </summary>
        internal UInt16 Value2;

        /// <summary>
        /// 构造一个普通的。
        /// </summary>
        public SL_JB_2ZJ(int sl, JB jb, ZJ zj)
        {
            // Every field is assigned first because a struct constructor can't call setJBZJ2 or
            // the SL setter until all fields are assigned.
            mSL = 0;
            Value1.JB = jb;
            Value1.ZJ = zj;
            Value2 = 0;
            SL = sl;
        }

        /// <summary>
        /// 构造一个二段的。
        /// </summary>
        public SL_JB_2ZJ(int sl, JB jb, ZJ zj, JB jb2, ZJ zj2)
        {
            mSL = 0;
            Value1.JB = jb;
            Value1.ZJ = zj;
            Value2 = 0;
            this.setJBZJ2(new JB_ZJ(jb2, zj2));
            SL = sl;
        }

        /// <summary>
        /// 数
        /// </summary>
        public int SL
        {
            get
            {
                return mSL;
            }
            set
            {
                if (value < 0)
                {
                    value = 0;
                }

                // Negative counts have already been raised to 0 here.
                mSL = (ushort)value;
            }
        }

        /// <summary>
        /// JB_2ZJ
        /// </summary>
        private JB_ZJ getJBZJ2()
        {
            // With no separate second pair, the first pair stands in for it.
            if (Value2 == 0)
            {
                return Value1;
            }

            JB JB = new JB();
            ZJ ZJ;
            // Unpacks the word: 0x0387 gives a JB with V 3 and a ZJ with V 135, which prints as
            // 7.5.
            JB.V = (byte)(Value2 >> 8);
            ZJ.V = (byte)(Value2 & 0xff);
            return new JB_ZJ(JB, ZJ);
        }

        private void setJBZJ2(JB_ZJ v)
        {
            // A second pair equal to the first, or with a zero JB.V or ZJ.V, is stored as absent,
            // so IsTwoType stays false and getJBZJ2 returns the first pair.
            if (v == Value1 || v.JB.V == 0 || v.ZJ.V == 0)
            {
                Value2 = 0;
                return;
            }
            ushort a;
            a = v.JB.V;
            ushort b;
            b = v.ZJ.V;
            Value2 = (ushort)((a << 8) | b);
        }

        /// <summary>
        /// JB_2ZJ
        /// </summary>
        public JB_ZJ this[int index]
        {
            get
            {
                switch (index)
                {
                    case 0:
                        return this.Value1;

                    case 1:
                        return getJBZJ2();

                    default:
                        // Only positions 0 and 1 exist; any other index throws.
                        throw new IndexOutOfRangeException("“JB_2ZJ”只有两种类型");

                }
            }
            set
            {
                switch (index)
                {
                    case 0:
                        this.Value1 = value;
                        break;

                    case 1:
                        // Goes through setJBZJ2, so assigning a pair equal to the first clears the
                        // second.
                        setJBZJ2(value);
                        break;

                    default:
                        throw new IndexOutOfRangeException("“JB_2ZJ”只有两种类型");
                }
            }
        }
        /// <summary>
        /// 是否有两个JBZJ
        /// </summary>
        public bool IsTwoType
        {
            get
            {
                return this.Value2 > 0;
            }
        }

        /// <summary>
        /// 报表字符串
        /// </summary>
        public string RepString
        {
            get
            {
                if (this.IsTwoType)
                {
                    JB_ZJ jb2 = this[1];
                    // When both pairs share a JB, only the second ZJ follows the slash: count 2,
                    // ZJ 4 and second ZJ 3.5 give "2", the first pair's text, then "/3.5".
                    if (jb2.JB == Value1.JB)
                    {
                        return SL + Value1.RepString + "/" + jb2.ZJ;
                    }
                    else
                    {
                        return SL + Value1.RepString + "/" + jb2.RepString;
                    }
                }
                else
                {
                    return SL + Value1.RepString;
                }
            }
        }

        /// <summary>
        /// BLZJ
        /// </summary>
        public override string ToString()
        {
            if (this.IsTwoType)
            {
                JB_ZJ jb2 = this[1];
                if (jb2.JB == Value1.JB)
                {
                    return SL + Value1.ToString() + "/" + jb2.ZJ;
                }
                else
                {
                    // With a different JB the whole second pair is printed after the slash.
                    return SL + Value1.ToString() + "/" + jb2;
                }
            }
            else
            {
                return SL + Value1.ToString();
            }
        }

        #region 比较
        /// <summary>
        /// ==号
        /// </summary>
        public static bool operator ==(SL_JB_2ZJ j1, SL_JB_2ZJ j2)
        {
            if (j1.SL != j2.SL)
            {
                return false;
            }

            if (j1.Value1 != j2.Value1)
            {
                return false;
            }

            // The packed word is compared as a raw number, which works because setJBZJ2 stores the
            // same word for the same pair.
            return j1.Value2 == j2.Value2;
        }

        /// <summary>
        /// !=号
        /// </summary>
        public static bool operator !=(SL_JB_2ZJ j1, SL_JB_2ZJ j2)
        {
            if (j1.SL != j2.SL)
            {
                return true;
            }

            if (j1.Value1 != j2.Value1)
            {
                return true;
            }

            return j1.Value2 != j2.Value2;
        }

        /// <summary>
        /// equals
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is SL_JB_2ZJ)
            {
                return (SL_JB_2ZJ)obj == this;
            }
            return false;
        }
        /// <summary>
        /// hashcode
        /// </summary>
        public override int GetHashCode()
        {
            int s=this.SL;
            // Combines the same three fields that == compares.
            return s.GetHashCode() ^ this.Value1.GetHashCode() ^ this.Value2.GetHashCode();
        }
        #endregion

        /// <summary>
        /// 隐式转换。
        /// </summary>
        public static implicit operator SL_JB_2ZJ(String v)
        {
            SL_JB_2ZJ? j = SL_JB_2ZJ.Extract(ref v);
            if (j != null)
            {
                return j.Value;
            }
            else
            {
                // Unparsable text gives count 0, an all-zero first pair and no second pair.
                SL_JB_2ZJ jj = new SL_JB_2ZJ();
                return jj;
            }
        }

        /// <summary>
        /// 隐式转换
        /// </summary>
        public static implicit operator JB_2ZJ(SL_JB_2ZJ v)
        {
            // Both pair fields are copied as they are, and the count is dropped.
            JB_2ZJ ret = new JB_2ZJ();
            ret.Value1 = v.Value1;
            ret.Value2 = v.Value2;
            return ret;
        }

        /// <summary>
        /// A is the count and B and C are the first JB and ZJ. After a slash comes an optional D JB
        /// and a required E ZJ, so "/" must be followed by at least a ZJ number.
        /// </summary>
        internal static readonly string Exp = String.Format(@"(?<A>\d+)(?<B>{0})(?<C>{1})(/(?<D>{0})?(?<E>{1}))?", JB.Exp, Grand.ZJ.Exp);
        internal static Regex ExpRegex = null;

        /// <summary>
        /// 从文字中尝试分解本结构
        /// </summary>
        /// <param name="txt">文字</param>
        /// <param name="del">是否删除已解释的部分</param>
        /// <returns>如果可以，则返回结构，否则返回空</returns>
        public static SL_JB_2ZJ? Extract(ref string txt, bool del = false)
        {
            // A null txt reaches Regex.IsMatch, which throws ArgumentNullException; an empty one
            // simply doesn't match.
            if (ExpRegex == null)
            {
                ExpRegex = new Regex(Exp);
            }
            if (ExpRegex.IsMatch(txt))
            {
                Match m = ExpRegex.Match(txt);
                int sl = int.Parse(m.Groups["A"].Value);
                JB jb = m.Groups["B"].Value;
                ZJ zj = float.Parse(m.Groups["C"].Value);
                // A missing second JB or ZJ defaults to the first, so text with no slash yields a
                // second pair equal to the first, which the constructor then stores as absent.
                JB jb2 = jb;
                if (m.Groups["D"].Value != "")
                {
                    jb2 = m.Groups["D"].Value;
                }
                ZJ zj2 = zj;
                if (m.Groups["E"].Value != "")
                {
                    zj2 = float.Parse(m.Groups["E"].Value);
                }
                if (del)
                {
                    // Only the first match is replaced, by a newline.
                    txt = ExpRegex.Replace(txt, "\n", 1);
                }
                return new SL_JB_2ZJ(sl, jb, zj, jb2, zj2);
            }
            else
            {
                return null;
            }
        }

        #region IFileObject 成员
        /// <summary>
        /// Write to SerializationWriter
        /// </summary>
        public void Write(IWriteObject f)
        {
            // The order is first pair, count, packed word, and Read takes them back in the same
            // order.
            Value1.Write(f);
            f.WriteUInt16(mSL);
            f.WriteUInt16(Value2);
        }
        /// <summary>
        /// Read from SerializationReader
        /// </summary>
        public void Read(IReadObject f)
        {
            this.Value1 = f.ReadObject<JB_ZJ>();
            mSL = f.ReadUInt16();
            this.Value2 = f.ReadUInt16();
        }
        #endregion
    }
}
