/*
 * Holds one or two JB/ZJ pairs, the first as a JB_ZJ and the second packed into a 16-bit value
 * that is zero whenever the second pair is absent or equals the first. Extract parses
 * "first/second" text in which the second JB may be left out. The indexer and the JB2/ZJ2
 * accessors unpack the second pair on demand, and RepString and ToString shorten the output when
 * both pairs share a JB. Equality, hashing and Write/Read all work on Value1 and the packed
 * Value2.
 */
using System;
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// 指定的两组间距
    /// </summary>
    public struct JB_2ZJ : IFileObject
    {
        /// <summary>
        /// Groups A and B are the first JB and ZJ; after a slash, C is an optional second JB and D
        /// the second ZJ.
        /// </summary>
        internal static readonly string Exp = string.Format(@"(?<A>{0})(?<B>{1})(/(?<C>{0})?(?<D>{1}))?", JB.Exp, ZJ.Exp);
        static internal Regex ExpRegex = null;
        internal JB_ZJ Value1;
        internal ushort Value2;

        public JB_2ZJ(JB jb, ZJ zj)
        {
            Value1 = new JB_ZJ(jb, zj);
            Value2 = 0;
        }
        public JB_2ZJ(JB jb,ZJ zj, JB jb2, ZJ zj2)
        {
            Value1 = new JB_ZJ(jb, zj);
            Value2 = 0;
            setJBZJ2(new JB_ZJ(jb2, zj2));
        }

        public static JB_2ZJ? Extract(ref string txt, bool del = false)
        {
            if (ExpRegex == null)
                ExpRegex = new Regex(Exp);
            if (ExpRegex.IsMatch(txt))
            {
                Match m = ExpRegex.Match(txt);
                JB jb = (JB)m.Groups["A"].Value;
                ZJ zj = (ZJ)float.Parse(m.Groups["B"].Value);
                // Missing second parts fall back to the first ones, so input without a slash ends
                // with Value2 = 0 through setJBZJ2.
                JB jb2 = jb;
                if (m.Groups["C"].Value != "")
                    jb2 = (JB)m.Groups["C"].Value;
                ZJ zj2 = zj;
                if (m.Groups["D"].Value != "")
                    zj2 = (ZJ)float.Parse(m.Groups["D"].Value); 
                if (del)
                    txt = ExpRegex.Replace(txt, "\n", 1);
                return new JB_2ZJ(jb, zj, jb2, zj2);
            }
            return null;
        }
    
        
        /// <summary>
        /// The high byte of Value2 unpacks as JB.V and the low byte as ZJ.V; an empty Value2 means
        /// the second pair is the first one.
        /// </summary>
        private JB_ZJ getJBZJ2()
        {
            if (Value2 == 0)
                return Value1;
            JB jb = new JB() { V = (byte)(Value2 >> 8) };
            ZJ zj = new ZJ() { V = (byte)(Value2 & 0xff) };
            return new JB_ZJ(jb, zj);
        }
        private void setJBZJ2(JB_ZJ v)
        {
            // A second pair equal to the first, or with a zero JB or ZJ byte, is not stored, so
            // Value2 == 0 is the single way to mean one type. Otherwise, for example, JB.V 2 and
            // ZJ.V 150 pack to (2 << 8) | 150 = 662.
            if (v == Value1 || v.JB.V == 0 ||v.ZJ.V==0)
                Value2 = 0;
            else
            {
                ushort jb = v.JB.V;
                ushort zj = v.ZJ.V;
                Value2 = (ushort)((jb << 8) | zj);
            }
        }
        /// <summary>
        /// 0返回JB1|ZJ1，1返回JB2|ZJ2
        /// </summary>
        public JB_ZJ this[int index]
        {
            get
            {
                switch (index)
                {
                    case 0: return Value1;
                    case 1: return getJBZJ2();
                    // Only indexes 0 and 1 exist; any other index throws IndexOutOfRangeException,
                    // in both get and set.
                    default: throw new IndexOutOfRangeException("“JB_2ZJ”只有两种类型");
                }
            }
            set
            {
                switch (index)
                {
                    // Setting index 0 replaces the first pair only; Value2 is left as it was.
                    case 0: Value1 =value;
                        break;
                    case 1: setJBZJ2(value);
                        break;
                    default: throw new IndexOutOfRangeException("“JB_2ZJ”只有两种类型");
                }
            }
        }

        public JB JB1 { get { return Value1.JB; } }
        public JB JB2 { get { return getJBZJ2().JB; } }
        public ZJ ZJ1 { get { return Value1.ZJ; } }
        public ZJ ZJ2 { get { return getJBZJ2().ZJ; } }

        /// <summary>
        /// Emptiness looks only at the first pair.
        /// </summary>
        public bool IsEmpty { get { return Value1.IsEmpty; } }

        public bool IsTwoType { get { return Value2 > 0; } }

        public string RepString
        {
            get
            {
                // When both pairs share a JB, only "/" and the second ZJ are appended; otherwise
                // the whole second pair is.
                if(IsTwoType)
                {
                    JB_ZJ jb2 = this[1];
                    if (jb2.JB == Value1.JB)
                        return this.Value1.RepString + "/" + jb2.ZJ;
                    else
                        return this.Value1.RepString + "/" + jb2.RepString;
                }
                else
                    return this.Value1.RepString;
            }
        }

        public override string ToString()
        {
            if (IsTwoType)
            {
                JB_ZJ jb2 = this[1];
                if (jb2.JB == Value1.JB)
                    return this.Value1 + "/" + jb2.ZJ;
                else
                    return this.Value1 + "/" + jb2;
            }
            else
                return this.Value1.ToString();
        }

        /// <summary>
        /// Because setJBZJ2 normalises Value2, two values built from the same pairs compare equal
        /// field by field.
        /// </summary>
        public static bool operator ==(JB_2ZJ j1, JB_2ZJ j2)
        {
            return j1.Value1 == j2.Value1 && j1.Value2 == j2.Value2;
        }
        public static bool operator !=(JB_2ZJ j1, JB_2ZJ j2)
        {
            return j1.Value1 != j2.Value1 || j1.Value2 != j2.Value2;
        }
        public override bool Equals(object obj)
        {
            if (obj is JB_2ZJ)
                return (JB_2ZJ)obj == this;
            return false;
        }
        public override int GetHashCode()
        {
            return Value1.GetHashCode() ^ Value2.GetHashCode();
        }

        /// <summary>
        /// Text with no match converts to a default instance, whose Value2 is 0.
        /// </summary>
        public static implicit operator JB_2ZJ(string v)
        {
            JB_2ZJ? t= Extract(ref v);
            if (t.HasValue)
                return t.Value;
            return new JB_2ZJ();
        }

        #region IFileObject 成员

        /// <summary>
        /// Read must take the first pair and then the packed UInt16, in this order.
        /// </summary>
        public void Write(IWriteObject f)
        {
            Value1.Write(f);
            f.WriteUInt16(Value2);
        }

        public void Read(IReadObject f)
        {
            Value1=f.ReadObject<JB_ZJ>();
            Value2 = f.ReadUInt16();
        }

        #endregion
    }
}
