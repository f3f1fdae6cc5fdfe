/*
 * Packs a JB value, two ZJ values and two integers into five bytes (one byte plus a 32-bit word)
 * and converts that packed form to and from text. Text enters through Extract, which matches one
 * of the letters A-D, one or two ZJ numbers and one or two trailing integers. It then writes each
 * part through the property setters, which mask and clamp it into its bits. ToString, JBZJString,
 * RepString and JJString read the same bits back to build text, and GetBytes and the byte-array
 * constructor copy the raw fields. The TypeConverter parses typed strings the same way and falls
 * back to an all-zero value.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Drawing.Design;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Drawing.Imaging;

namespace Grand
{
    /// <summary>
    /// BLZJ2JJ
    /// </summary>
    [TypeConverterAttribute(typeof(JB_2ZJ_2JJConverter))]
    public struct JB_2ZJ_2JJ
    {
        /// <summary>
        /// The low six bits hold the JB value, bit 6 (0x40) holds the half flag of ZJ1 and bit 7
        /// (0x80) the half flag of ZJ2, because mValue has no room left for those flags.
        /// </summary>
        private byte mJB;
        /// <summary>
        /// Bits 0-8 hold JJ1, bits 9-17 JJ2, bits 18-24 the integer part of ZJ1 and bits 25-31 the
        /// integer part of ZJ2, so JJ1 and JJ2 are limited to 0..511 and each ZJ integer part to
        /// 0..127.
        /// </summary>
        private uint mValue;

        /// <summary>
        /// 布幅
        /// </summary>
        public JB JB
        {
            get
            {
                return (JB)(mJB & 0x3f);
            }
            set
            {
                // Only the low six bits of value.V are kept and the two half flags in the top bits
                // are preserved, so a V of 65 is stored as 1.
                mJB = (byte)((mJB & 0xc0) | ((byte)value.V & 63));
            }
        }
        /// <summary>
        /// 褶介数
        /// </summary>
        public ZJ ZJ1
        {
            get
            {
                // Rebuilds the ZJ byte from seven integer bits in mValue plus the flag in mJB; for
                // example 7 in bits 18-24 with 0x40 set gives V = 135, which ZJ prints as 7.5.
                int v = (int)(mValue >> 18);
                v &= 127;

                if ((mJB & 0x40) > 0)
                {
                    v |= 128;
                }
                ZJ a;
                a.V = (byte)v;
                return a;
            }
            set
            {
                int v = value.V;
                int v1;
                // The ZJ's top bit goes to mJB bit 0x40, since mValue reserves only seven bits for
                // this field.
                if ((v & 128) > 0)
                {
                    v1 = 0x40;
                }
                else
                {
                    v1 = 0;
                }

                mJB = (byte)((mJB & 0xbf) | v1);

                v = v & 127;
                v = v << 18;
                // 0xfe03ffff clears bits 18-24 only, so JJ1, JJ2 and ZJ2 keep their values.
                mValue = (uint)(mValue & 0xfe03ffff | v);
            }
        }
        /// <summary>
        /// 山介数
        /// </summary>
        public ZJ ZJ2
        {
            get
            {
                // Same scheme as ZJ1, but using bits 25-31 and the 0x80 flag in mJB.
                int v = (int)(mValue >> 25);
                v &= 127;

                if ((mJB & 0x80) > 0)
                {
                    v |= 128;
                }
                ZJ a;
                a.V = (byte)v;
                return a;
            }
            set
            {
                int v = value.V;
                int v1;
                if ((v & 128) > 0)
                {
                    v1 = 0x80;
                }
                else
                {
                    v1 = 0;
                }

                mJB = (byte)((mJB & 0x7f) | v1);

                v = v & 127;
                v = v << 25;
                // 0x01ffffff clears bits 25-31 and leaves the other fields in mValue untouched.
                mValue = (uint)(mValue & 0x01ffffff | v);
            }
        }
        /// <summary>
        /// 襞积1
        /// </summary>
        public int JJ1
        {
            get
            {
                return (int)(mValue & 511);
            }
            set
            {
                // Negative input is stored by its magnitude and anything above 511 is clamped to
                // fit nine bits, so -600 becomes 600 and then 511.
                if (value < 0)
                {
                    value = -value;
                }
             
                if (value > 511)
                {
                    value = 511;
                }
                mValue = (uint)((mValue & (~511)) | value);
            }
        }
        /// <summary>
        /// 襞积2
        /// </summary>
        public int JJ2
        {
            get
            {
                return (int)(mValue >> 9) & 511;
            }
            set
            {
                if (value < 0)
                {
                    value = -value;
                }
                if (value > 511)
                {
                    value = 511;
                }
                // 0xfffc01ff clears bits 9-17 before the new value is shifted in.
                mValue = (uint)((mValue & 0xfffc01ff) | (value << 9));
            }
        }

        /// <summary>
        /// 布匹类型及总介数之描述，如："A7.5/2@60"
        /// </summary>
        public override string ToString()
        {
            // With ZJ1 zero the whole description is empty, even if JJ1 or JJ2 are set.
            string jbzj = this.JBZJString(true);

            if (jbzj == "")
            {
                return "";
            }
            else
            {
                return jbzj + this.JJString();
            }
        }

        /// <summary>
        /// 布匹类型及总介数之描述，如："A7.5/2@60"
        /// </summary>
        public string JBZJString(bool isABC)
        {
            JB jb = this.JB;
            ZJ zj1 = this.ZJ1;
            ZJ zj2 = this.ZJ2;

            if (zj1.IsZero)
            {
                return "";
            }

            string s;
            // isABC chooses between the JB's ToString text and its RepString text; the numbers
            // that follow are the same either way.
            if (isABC)
            {
                s = jb.ToString();
            }
            else
            {
                s = jb.RepString;
            }

            string s1 = s + zj1;
            // ZJ2 is appended only when nonzero, so ZJ1 7 with ZJ2 0 gives the JB text followed by
            // "7".
            if (!zj2.IsZero)
            {
                s1 += "/" + zj2;
            }

            return s1;
        }

        /// <summary>
        /// 布匹类型及总介数之描述，如："A素7.5/2@60"
        /// </summary>
        public string RepString
        {
            get
            {
                JB jb = this.JB;
                ZJ zj1 = this.ZJ1;
                ZJ zj2 = this.ZJ2;

                if (zj1.IsZero)
                {
                    return "";
                }
                string s = jb.RepString + zj1;
                if (!zj2.IsZero)
                {
                    s += "/" + zj2;
                }
                return s + this.JJString();
            }
        }

        /// <summary>
        /// 褶裥字符串
        /// </summary>
        public string JJString()
        {
            int jj1, jj2;
            jj1 = this.JJ1;
            jj2 = this.JJ2;
            // JJ1 zero suppresses the whole suffix, so a JJ2 on its own is never shown; JJ1 60
            // gives "@60", or "@60/20" when JJ2 is 20.
            if (jj1 == 0)
            {
                return "";
            }
            else if (jj2 > 0)
            {
                return "@" + jj1 + "/" + jj2;
            }
            else
            {
                return "@" + jj1;
            }
        }

        /// <summary>
        /// 获取本对象序列化之后的字节数组
        /// </summary>
        /// <returns></returns>
        public byte[] GetBytes()
        {
            // Byte 0 is mJB and bytes 1-4 are mValue in BitConverter's machine byte order, which
            // the byte-array constructor reads back the same way.
            byte[] bs = new byte[5];
            bs[0] = mJB;
            byte[] bss = BitConverter.GetBytes(mValue);
            Array.Copy(bss, 0, bs, 1, bss.Length);
            return bs;
        }

        /// <summary>
        /// 由序列化之后的字节数组构造一个JB_2ZJ_2JJ
        /// </summary>
        public JB_2ZJ_2JJ(byte[] bs)
        {
            // Needs at least five bytes from index 0; a shorter array makes the indexer or
            // BitConverter.ToUInt32 throw.
            mJB = bs[0];
            mValue = BitConverter.ToUInt32(bs, 1);
        }

        /// <summary>
        /// BLZJ
        /// </summary>
        public JB_ZJ JBZJ1
        {
            get
            {
                return new JB_ZJ(this.JB, this.ZJ1);
            }
        }

        /// <summary>
        /// 第二段布与介数。
        /// </summary>
        public JB_ZJ JBZJ2
        {
            get
            {
                JB jb = this.JB;
                ZJ zj2 = this.ZJ2;
                // When no ZJ2 is set, the second pair repeats ZJ1.
                return new JB_ZJ(jb, zj2.IsZero ? this.ZJ1 : zj2);
            }
        }

        /// <summary>
        /// A is one of the letters A-D in either case, B and C are ZJ numbers of one or two digits
        /// with an optional single decimal, D follows '@' or '-', and E is an optional integer
        /// after '/'. The pattern isn't anchored, so it finds the first such run anywhere, and text
        /// without the '@' or '-' part never matches.
        /// </summary>
        private static string JBZJ2JJ2_t = @"(?<A>[ABCDabcd])(?<B>\d{1,2}(\.\d)?)([/](?<C>\d{1,2}(\.\d)?))?[@-](?<D>\d+)([/](?<E>\d+))?";//A7.5/3@60
        private static Regex JBZJ2JJ2_m = new Regex(JBZJ2JJ2_t);

        /// <summary>
        /// 构造一个JB_2ZJ_2JJ
        /// </summary>
        public JB_2ZJ_2JJ(String txt)
        {
            // Text that doesn't match leaves both fields zero, which every text method treats as
            // empty.
            JB_2ZJ_2JJ? t1 = JB_2ZJ_2JJ.Extract(ref txt);
            if (t1 != null)
            {
                this.mJB = t1.Value.mJB;
                this.mValue = t1.Value.mValue;
            }
            else
            {
                this.mJB = 0;
                this.mValue = 0;
            }
        }

        /// <summary>
        /// 从文字中尝试分解本结构
        /// </summary>
        /// <param name="v">文字</param>
        /// <param name="del">是否删除已解释的部分</param>
        /// <returns>如果可以，则返回结构，否则返回空</returns>
        public static JB_2ZJ_2JJ? Extract(ref string v, bool del = false)
        {
            if (string.IsNullOrEmpty(v))
            {
                return null;
            }
            if (JBZJ2JJ2_m.IsMatch(v))
            {
                Match m = JBZJ2JJ2_m.Match(v);
                JB_2ZJ_2JJ jbzj2jj2 = new JB_2ZJ_2JJ();
                jbzj2jj2.JB = (JB)m.Groups["A"].Value;
                // ZJ keeps only an integer part and a half flag, so any nonzero decimal digit sets
                // the flag: "7.2" is stored and printed as 7.5.
                jbzj2jj2.ZJ1 = (float)(float.Parse(m.Groups["B"].Value));
                // An absent C group leaves ZJ2 zero, so JBZJ2 later falls back to ZJ1.
                if (m.Groups["C"].Value != "")
                {
                    jbzj2jj2.ZJ2 = (float)(float.Parse(m.Groups["C"].Value));
                }
                // D may have any number of digits; the JJ1 setter clamps results above 511.
                jbzj2jj2.JJ1 = (int)Text.Val(m.Groups["D"].Value);
                jbzj2jj2.JJ2 = (int)Text.Val(m.Groups["E"].Value);
                if (del)
                {
                    // Only the first match is replaced, by a newline, so a later Extract on the
                    // same text moves on to the next match.
                    v = JBZJ2JJ2_m.Replace(v, "\n", 1);
                }
                return jbzj2jj2;
            }
            else
            {
                return null;
            }
        }
    }
    /// <summary>
    /// JBZJConverter
    /// </summary>
    public class JB_2ZJ_2JJConverter : TypeConverter
    {
        /// <summary>
        /// JBZJConverter
        /// </summary>
        public JB_2ZJ_2JJConverter()
        {

        }
        /// <summary>
        /// ConvertFrom
        /// </summary>
        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            // Only strings are parsed, with del false so the caller's text is left as is;
            // unparsable text and any other input type give the all-zero value.
            if (value is string)
            {
                string str = value as String;
                JB_2ZJ_2JJ? h = JB_2ZJ_2JJ.Extract(ref str, false);
                if (h == null)
                {
                    JB_2ZJ_2JJ v;
                    v = new JB_2ZJ_2JJ();
                    return v;
                }
                else
                {
                    return h.Value;
                }
            }
            return new JB_2ZJ_2JJ();
        }
    }
}
