/*
 * Holds one stirrup spec: JB and ZJ values plus two spacings. It can be parsed from annotation
 * text, turned back into text, compared, and read or written in binary. Extract reads the numbers
 * from regex groups and can cut the match out of the caller's string, which BeamFocus uses.
 */
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// 梁箍筋
    /// </summary>
    public struct BeamRachel : IFileObject
    {
        
        /// <summary>
        /// 集 别 <see cref="JB"/>
        /// </summary>
        public JB JB;
        /// <summary>
        /// 肢 距
        /// </summary>
        public ZJ ZJ;
        /// <summary>
        /// 箍筋 加 密 区
        /// </summary>
        public ushort JJ1;
        /// <summary>
        /// 箍筋 非 加 密 区
        /// </summary>
        public ushort JJ2;

        /// <summary>
        /// 箍筋组成
        /// </summary>
        public JB_ZJ JZ { get { return new JB_ZJ(JB, ZJ); } }
        /// <summary>
        /// 返回字符串
        /// </summary>
        public string RepString
        {
            get
            {
                // Empty when JB or ZJ compares equal to zero. Otherwise the result is "L", the JB
                // text, ZJ, "@" and JJ1, followed by "X" and JJ2 only when JJ2 is above zero.
                if (ZJ == 0 || JB == 0) return "";
                return "L" + this.JB.RepString + ZJ.ToString() + "@" + JJ1 + ((JJ2 > 0) ? ("X" + JJ2) : "");
            }
        }

        public BeamRachel(JB jb, ZJ zj, int jj)
        {
            this.JB = jb;
            this.ZJ = zj;
            this.JJ1 = this.JJ2 = (ushort)jj;
        }
        public BeamRachel(JB jb, ZJ zj, int jj1, int jj2)
        {
            this.JB = jb;
            this.ZJ = zj;
            this.JJ1 = (ushort)jj1;
            this.JJ2 = (ushort)jj2;
        }

        /// <summary>
        /// Same layout as RepString, but uses JB.ToString instead of JB.RepString.
        /// </summary>
        public override string ToString()
        {
            if (ZJ == 0 || JB == 0) return "";
            return "L" + this.JB.ToString() + ZJ.ToString() + "@" + JJ1 + ((JJ2 > 0) ? ("X" + JJ2) : "");
        }
        /// <summary>
        /// 比较箍筋 是 不是 同 一 类
        /// </summary>
        /// <param name="j1"></param>
        /// <param name="j2"></param>
        /// <returns></returns>
        public static bool operator ==(BeamRachel j1, BeamRachel j2)
        {
            // Compares the combined JB_ZJ value and both spacings.
            if ((j1.JZ == j2.JZ) && (j1.JJ1 == j2.JJ1) && (j1.JJ2 == j2.JJ2)) return true;
            return false;
        }

        public static bool operator !=(BeamRachel j1, BeamRachel j2)
        {
            if ((j1.JZ == j2.JZ) && (j1.JJ1 == j2.JJ1) && (j1.JJ2 == j2.JJ2)) return false;
            return true;
        }

        /// <summary>
        /// Extract's group numbers also count the capturing groups inside JB.Exp and ZJ.Exp, so
        /// indices 4 and 7 hold only while those patterns keep their present group count. Spacings
        /// are three or four digits. The second spacing may follow x, X, * or ×, and is always
        /// written back as X.
        /// </summary>
        internal static readonly string Exp = string.Format(@"[Ll]({0})({1})[-@]({2})([ ]?([xX*×])[ ]?({2}))?", JB.Exp, ZJ.Exp, @"\d{3,4}");
        internal static Regex ExpRegex = null;
        public static BeamRachel? Extract(ref string txt, bool del = false)
        {
            if (ExpRegex == null) ExpRegex = new Regex(Exp);
            if (ExpRegex.IsMatch(txt))
            {
                Match mat = ExpRegex.Match(txt);
                JB jb = (JB)mat.Groups[1].Value;
                ZJ zj = (ZJ)float.Parse(mat.Groups[2].Value);
                int jj1 = int.Parse(mat.Groups[4].Value);
                // With no second spacing the value is 0, which RepString and ToString then leave
                // out.
                int jj2 = mat.Groups[7].Value == "" ? 0 : int.Parse(mat.Groups[7].Value);
                if (del) txt = ExpRegex.Replace(txt, "\n", 1);
                return new BeamRachel(jb, zj, jj1, jj2);
            }
            return null;
        }

        /// <summary>
        /// Writes JJ1, JJ2, JB, ZJ in that order; Read must match it.
        /// </summary>
        public void Write(IWriteObject f)
        {
            f.WriteUInt16(JJ1);
            f.WriteUInt16(JJ2);
            JB.Write(f);
            ZJ.Write(f);
        }
        public void Read(IReadObject f)
        {
            JJ1 = f.ReadUInt16();
            JJ2 = f.ReadUInt16();
            JB = f.ReadObject<JB>();
            ZJ = f.ReadObject<ZJ>();
        }
    }
}
