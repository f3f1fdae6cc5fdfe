/*
 * Parses and holds a connection spec: an N or G letter, a count or a spacing, and a JB_ZJ pair
 * built from the JB and ZJ patterns. Extract matches one of two text forms and records the letter
 * and the form as two bits in mJJ. It keeps either the leading count or the value after @ or - in
 * mSL. RepString and ToString rebuild the text in the matching form, and Write/Read store mSL, the
 * flag byte and the pair.
 */
using System;
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// 连接方式
    /// </summary>
    public struct BeamTwist : IFileObject
    {
        /// <summary>
        /// First form: a 1-2 digit count in group B, then the JB and ZJ text. The second form has
        /// no count but requires @ or - followed by a 2-3 digit value in group E. Both forms reuse
        /// the group names C and D, so Extract reads them the same way whichever alternative
        /// matched.
        /// </summary>
        internal static readonly string Exp1 = @"(?<B>\d{1,2})(?<C>" + JB.Exp + @")(?<D>" + ZJ.Exp2 + @")";
        internal static readonly string Exp2 = @"(?<C>" + JB.Exp + @")(?<D>" + ZJ.Exp2 + @")([@-](?<E>\d{2,3}))";
        internal static readonly string Exp = @"(?<A>[NGng])((" + Exp1 + @")|(" + Exp2 +@"))";

        static internal Regex ExpRegex = null;
        
        public JB_ZJ JZ { get { return mJB; } }
        public int SL { get { return mSL; } }

        private byte mJJ;               //N-1,SL-2
        private ushort mSL;
        private JB_ZJ mJB;
   
        public static BeamTwist? Extract(ref string txt, bool del = false)
        {
            if (ExpRegex == null)
                ExpRegex = new Regex(Exp);
            if (ExpRegex.IsMatch(txt))
            {
                BeamTwist s = new BeamTwist();
                Match m = ExpRegex.Match(txt);
                // Only an upper- or lower-case N sets the N bit; G leaves it clear.
                char c = m.Groups["A"].Value[0];
                if (c == 'N' || c == 'n')
                    s.IsN = true;
                if (m.Groups["B"].Value != "")
                {
                    s.IsSL = true;
                    s.mSL = ushort.Parse(m.Groups["B"].Value);
                }
                JB jb = (JB)m.Groups["C"].Value;
                ZJ zj = (ZJ)float.Parse(m.Groups["D"].Value);
                s.mJB = new JB_ZJ(jb, zj);
                // E is filled only when the second alternative matched, and then mSL takes that
                // spacing instead of a count.
                if (!s.IsSL && m.Groups["E"].Value != "")// @
                {
                    s.mSL = ushort.Parse(m.Groups["E"].Value);
                }
                if (del)
                    txt = ExpRegex.Replace(txt, "\n", 1);
                return s;
            }
            return null;
        }

        public string RepString
        {
            get
            {
                // Both text forms print nothing when mSL is zero, which includes a default
                // instance; output always uses @ even when the input used -.
                if (mSL == 0)
                    return "";
                string str = IsN ? "N" : "G";
                if (IsSL)
                    str += mSL.ToString();
                str += mJB.RepString;
                if (!IsSL)
                    str += "@" + mSL;
                return str;
            }
        }

        public override string ToString()
        {
            if (mSL == 0)
                return "";
            string str = IsN ? "N" : "G";
            if (IsSL)
                str += mSL.ToString();
            str += mJB.ToString();
            if (!IsSL)
                str += "@" + mSL;
            return str;
        }


        /// <summary>
        /// Bit 1 of mJJ is the N flag and bit 2 the count-form flag; clearing one bit by masking
        /// with the other keeps the other flag intact.
        /// </summary>
        public bool IsN { set
        {
            if (value)
                this.mJJ |= 1;
            else
                this.mJJ &= 2;
        } get { return (this.mJJ & 1) > 0; } }
        public bool IsSL
        {
            get { return (this.mJJ & 2) > 0; }
            set
            {
                if (value)
                    this.mJJ |= 2;
                else
                    this.mJJ &= 1;
            }
        }
        #region IFileObject 成员

        /// <summary>
        /// Read must take the fields in this same order: mSL, the flag byte, then the pair.
        /// </summary>
        public void Write(IWriteObject f)
        {
            f.WriteUInt16(mSL);
            f.WriteByte(mJJ);
            mJB.Write(f);
        }

        public void Read(IReadObject f)
        {
            mSL = f.ReadUInt16();
            mJJ = (byte)f.ReadByte();
            mJB = f.ReadObject<JB_ZJ>();
        }

        #endregion
    }
}
