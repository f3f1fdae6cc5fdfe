using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// BLZJ
    /// </summary>
    [TypeConverterAttribute(typeof(JB_ZJConverter))]
    public struct JB_ZJ : IFileObject
    {
        /// <summary>
        /// J原B
        /// </summary>
        public JB JB;
        /// <summary>
        /// Z折J
        /// </summary>
        public ZJ ZJ;

        internal static readonly string Exp = String.Format("({0})({1})", JB.Exp, Grand.ZJ.Exp);
        /// <summary>
        /// Built on the first Extract call.
        /// </summary>
        internal static Regex ExpRegex = null;
        
        /// <summary>
        /// 构造一个JB_ZJ
        /// </summary>
        public JB_ZJ(JB jb, ZJ zj)
        {
            this.JB = jb;
            this.ZJ = zj;
        }
        /// <summary>
        /// 构造一个JB_ZJ
        /// </summary>
        public JB_ZJ(String txt)
        {
            JB_ZJ? t1;
            t1 = JB_ZJ.Extract(ref txt);
            if (t1 != null)
            {
                this.JB = t1.Value.JB;
                this.ZJ = t1.Value.ZJ;
            }
            else
            {
                this.JB = 0;
                this.ZJ = 0;
            }
        }
        /// <summary>
        /// 从文字中尝试分解本结构
        /// </summary>
        /// <param name="txt">文字</param>
        /// <param name="del">是否删除已解释的部分</param>
        /// <returns>如果可以，则返回结构，否则返回空</returns>
        public static JB_ZJ? Extract(ref string txt, bool del = false)
        {
            // Null text, as in a field set to null, holds no spec.
            if (txt == null) return null;
            if (ExpRegex == null)
            {
                ExpRegex = new Regex(Exp);
            }
            if (ExpRegex.IsMatch(txt))
            {
                Match m = ExpRegex.Match(txt);
                // Group 1 is the JB text and group 2 the ZJ text. "A7.5" gives the JB from "A" and
                // ZJ 7 with the half flag.
                JB jb = m.Groups[1].Value;
                ZJ zj = (ZJ)(float.Parse(m.Groups[2].Value));
                if (del)
                {
                    // Replaces only the first match with a newline, as the other Extract methods
                    // do.
                    txt = ExpRegex.Replace(txt, "\n", 1);
                }
                return new JB_ZJ(jb,zj);
            }
            else
            {
                return null;
            }
        }
        /// <summary>
        /// 隐式转换
        /// </summary>
        public static implicit operator JB_ZJ(String v)
        {
            JB_ZJ? j = JB_ZJ.Extract(ref v);
            if (j != null)
            {
                return j.Value;
            }
            else
            {
                // Unparsable text gives the default value rather than an error.
                return new JB_ZJ();
            }
        }
        /// <summary>
        /// BLZJ，用于报表等正式打印的场合，如“X素4”。
        /// </summary>
        public string RepString
        {
            get
            {
                return JB.RepString + ZJ;
            }
        }
        /// <summary>
        /// BLZJ，如"A4"。
        /// </summary>
        public override string ToString()
        {
            return JB.ToString() + ZJ;
        }
        /// <summary>
        /// ==号
        /// </summary>
        public static bool operator ==(JB_ZJ j1, JB_ZJ j2)
        {
            if (j1.JB != j2.JB)
            {
                return false;
            }
            // ZJ compares the raw byte, so 7 and 7.5 are different.
            return j1.ZJ == j2.ZJ;
        }
        /// <summary>
        /// !=号
        /// </summary>
        public static bool operator !=(JB_ZJ j1, JB_ZJ j2)
        {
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
            if (obj is JB_ZJ)
            {
                JB_ZJ jbzj = (JB_ZJ)obj;
                return (jbzj == this);
            }
            return false;
        }
        /// <summary>
        /// GetHashCode
        /// </summary>
        public override int GetHashCode()
        {
            // Combines the same two fields that == compares, so equal values hash alike.
            return this.JB.GetHashCode() ^ this.ZJ.GetHashCode();
        }

        /// <summary>
        /// IsEmpty
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                // ZJ has no <= of its own, so this compares the integer part through the implicit
                // int conversion. A ZJ of 0.5 therefore counts as empty.
                return this.ZJ <= 0;
            }
        }

        #region IFileObject 成员
        /// <summary>
        /// Write to SerializationWriter
        /// </summary>
        public void Write(IWriteObject f)
        {
            // Read must take the fields back in this order: JB, then ZJ.
            JB.Write(f);
            ZJ.Write(f);
        }
        /// <summary>
        /// Read from SerializationReader
        /// </summary>
        public void Read(IReadObject f)
        {
            this.JB = f.ReadObject<JB>();
            this.ZJ = f.ReadObject<ZJ>();
        }
        #endregion
    }

    /// <summary>
    /// JBZJConverter
    /// </summary>
    public class JB_ZJConverter : TypeConverter
    {
        /// <summary>
        /// JBZJConverter
        /// </summary>
        public JB_ZJConverter()
        {

        }
        /// <summary>
        /// ConvertFrom
        /// </summary>
        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            JB_ZJ? G;

            if (value is string)
            {
                string str = (string)value;
                G = JB_ZJ.Extract(ref str);
                if (G.HasValue)
                {
                    return G.Value;
                }
            }

            JB_ZJ v;
            v = new JB_ZJ();
            return v;
        }
    }

    /// <summary>
    /// SectionSize 用于布格中记录区段大小。
    /// </summary>
    class SectionSize
    {
        public SectionSize()
        {
        }
    }
}
