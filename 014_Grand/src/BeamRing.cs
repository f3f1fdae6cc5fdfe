/*
 * Stores a side-bar spec parsed from annotation text. It holds a JB_2ZJ pair, a spacing, an
 * optional second value after /, and a count in parentheses. Extract fills the private fields from
 * named regex groups. RepString and ToString rebuild the text, and Write and Read stream the
 * fields in a fixed order.
 */
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// 侧面加盟
    /// </summary>
    public struct BeamRing : IFileObject
    {
        JB_2ZJ mJbzj;
        ushort mJJ1, mJJ2;
        byte mZI;
        /// <summary>
        /// 加 密 尺 寸
        /// </summary>
        public int JJ1 { get { return mJJ1; } set { mJJ1 = (ushort)value; } }
        /// <summary>
        /// 加 密 长 度
        /// </summary>
        public int JJ2 { get { return mJJ2; } set { mJJ2 = (ushort)value; } }
        /// <summary>
        /// 加 强 筋
        /// </summary>
        public JB_2ZJ JbZj { get { return mJbzj; } }
        
        /// <summary>
        /// 侧 面 加 盟 的 直 数
        /// </summary>
        public int Zhi { get { return mZI; } }

        public string RepString
        {
            get
            {
                string r = mJbzj.RepString;
                if (r == "") return r;
                r += "@" + mJJ1;
                if (mJJ2 > 0) r += "/" + mJJ2;
                r += "(" + mZI + ")";
                return r;
            }
        }

        /// <summary>
        /// Named groups A to D come from JB_2ZJ.Exp. E is two or three digits after @ or -, F is an
        /// optional value after /, and G is an optional one- or two-digit count in parentheses.
        /// </summary>
        internal static readonly string Exp = JB_2ZJ.Exp + @"[@-](?<E>\d{2,3})([/](?<F>\d{2,3}))?(\((?<G>\d{1,2})\))?";
        internal static Regex ExpRegex = null;
        /// <summary>
        /// 侧面加盟
        /// </summary>
        /// <param name="txt"></param>
        /// <param name="del"></param>
        /// <returns></returns>
        public static BeamRing? Extract(ref string txt, bool del = false)
        {
            if (ExpRegex == null) ExpRegex = new Regex(Exp);
            if (ExpRegex.IsMatch(txt))
            {
                BeamRing r = new BeamRing();
                Match mat = ExpRegex.Match(txt);

                JB jb1 = (JB)mat.Groups["A"].Value;
                ZJ zj1 = (ZJ)float.Parse(mat.Groups["B"].Value);
                // A missing second JB or ZJ repeats the first one.
                JB jb2 = jb1; if (mat.Groups["C"].Value != "") jb2 = (JB)mat.Groups["C"].Value;
                ZJ zj2 = zj1; if (mat.Groups["D"].Value != "") zj2 = (ZJ)float.Parse(mat.Groups["D"].Value);
                r.mJbzj = new JB_2ZJ(jb1, zj1, jb2, zj2);
                r.mJJ1 = ushort.Parse(mat.Groups["E"].Value);
                r.mJJ2 = (mat.Groups["F"].Value == "") ? (ushort)0 : ushort.Parse(mat.Groups["F"].Value);
                // Without a count the value 2 is used, and output always prints the count, so text
                // ending in "@150" is written back as "@150(2)".
                r.mZI = (mat.Groups["G"].Value == "") ? (byte)2 : byte.Parse(mat.Groups["G"].Value);

                if (del) txt = ExpRegex.Replace(txt, "\n", 1);
                return r;
            }
            return null;
        }


        public override string ToString()
        {
            string r = mJbzj.ToString();
            if (r == "") return r;
            r += "@" + mJJ1;
            if (mJJ2 > 0) r += "/" + mJJ2;
            r += "(" + mZI + ")";
            return r;
        }
        /// <summary>
        /// Writes JJ1, JJ2, the count byte, then the JB_2ZJ pair; Read mirrors this order.
        /// </summary>
        public void Write(IWriteObject f)
        {
            f.WriteUInt16(mJJ1);
            f.WriteUInt16(mJJ2);
            f.WriteByte(mZI);
            mJbzj.Write(f);
        }
        public void Read(IReadObject f)
        {
            mJJ1 = f.ReadUInt16();
            mJJ2 = f.ReadUInt16();
            mZI = (byte)f.ReadByte();
            mJbzj = f.ReadObject<JB_2ZJ>();
        }
    }

}
