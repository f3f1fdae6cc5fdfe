using System;
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// The pieces the rebar specs below are written with: a grade letter, a diameter ("14",
    /// "7.5"), a count before the grade and a spacing after "@" ("4B14@100").
    /// </summary>
    internal static class Spec
    {
        internal const string Grade = "[A-Ea-e\u0082-\u0085]";
        internal const string Dia = @"\d{1,2}(?:\.\d)?";

        internal static JB Jb(Group g, JB other)
        {
            return g.Success && g.Value != "" ? (JB)g.Value : other;
        }

        internal static ZJ Zj(Group g)
        {
            return g.Success && g.Value != "" ? (ZJ)float.Parse(g.Value) : new ZJ();
        }

        internal static int Int(Group g)
        {
            return g.Success && g.Value != "" ? int.Parse(g.Value) : 0;
        }

        /// <summary>A grade that was never given (V 0) is not printed.</summary>
        internal static string Text(JB jb, bool rep)
        {
            return jb.V == 0 ? "" : rep ? jb.RepString : jb.ToString();
        }

        internal static void Write(IWriteObject f, JB jb, ZJ zj)
        {
            jb.Write(f);
            zj.Write(f);
        }

        internal static void Read(IReadObject f, out JB jb, out ZJ zj)
        {
            jb = new JB();
            jb.Read(f);
            zj = new ZJ();
            zj.Read(f);
        }
    }

    /// <summary>
    /// A grade, a diameter and a spacing: "B10@200"; grade and spacing may be left out ("14").
    /// </summary>
    public struct JB_ZJ_JJ
    {
        public JB JB;
        public ZJ ZJ;
        public int JJ;

        static readonly string Exp = "(?<A>" + Spec.Grade + ")?(?<B>" + Spec.Dia + @")(\s*[@-]\s*(?<D>\d+))?";

        public JB_ZJ_JJ(string txt)
        {
            this = Extract(ref txt) ?? new JB_ZJ_JJ();
        }

        public static JB_ZJ_JJ? Extract(ref string txt, bool del = false)
        {
            Match m = Grand.Text.GetMatch(ref txt, Exp, del);
            if (m == null)
            {
                return null;
            }
            return new JB_ZJ_JJ { JB = Spec.Jb(m.Groups["A"], new JB()), ZJ = Spec.Zj(m.Groups["B"]), JJ = Spec.Int(m.Groups["D"]) };
        }

        public static implicit operator JB_ZJ_JJ(string v)
        {
            return new JB_ZJ_JJ(v);
        }

        public string RepString
        {
            get { return Spec.Text(JB, true) + ZJ + (JJ > 0 ? "@" + JJ : ""); }
        }

        public override string ToString()
        {
            return Spec.Text(JB, false) + ZJ + (JJ > 0 ? "@" + JJ : "");
        }

        public void Write(IWriteObject f)
        {
            Spec.Write(f, JB, ZJ);
            f.WriteInt32(JJ);
        }

        public static JB_ZJ_JJ Read(IReadObject f)
        {
            JB_ZJ_JJ v = new JB_ZJ_JJ();
            Spec.Read(f, out v.JB, out v.ZJ);
            v.JJ = f.ReadInt32();
            return v;
        }
    }

    /// <summary>
    /// A grade, one or two diameters (placed in turn) and a spacing: "B12@150", "B12/10@150".
    /// </summary>
    public struct JB_2ZJ_JJ
    {
        public JB JB;
        public ZJ ZJ1;
        public ZJ ZJ2;
        public int JJ;

        public static readonly JB_2ZJ_JJ C10 = new JB_2ZJ_JJ { JB = 'C', ZJ1 = 10 };

        static readonly string Exp = "(?<A>" + Spec.Grade + ")?(?<B>" + Spec.Dia + ")(/" + Spec.Grade + "?(?<C>" + Spec.Dia + @"))?\s*[@-]\s*(?<D>\d+)";

        public JB_2ZJ_JJ(string txt)
        {
            this = Extract(ref txt) ?? new JB_2ZJ_JJ();
        }

        /// <summary>
        /// A spec from its parts: grade letter, first diameter, (second grade), second diameter,
        /// spacing, (second spacing), (text). This spec holds one grade and one spacing, so the
        /// parts in brackets are not kept.
        /// </summary>
        public JB_2ZJ_JJ(string jb, int zj1, int jb2, int zj2, int jj, int jj2, string txt)
        {
            this = new JB_2ZJ_JJ { JB = string.IsNullOrEmpty(jb) ? new JB() : (JB)jb, ZJ1 = (ZJ)(float)zj1, ZJ2 = (ZJ)(float)zj2, JJ = jj };
        }

        public static JB_2ZJ_JJ? Extract(ref string txt, bool del = false)
        {
            Match m = Grand.Text.GetMatch(ref txt, Exp, del);
            if (m == null)
            {
                return null;
            }
            return new JB_2ZJ_JJ { JB = Spec.Jb(m.Groups["A"], new JB()), ZJ1 = Spec.Zj(m.Groups["B"]), ZJ2 = Spec.Zj(m.Groups["C"]), JJ = Spec.Int(m.Groups["D"]) };
        }

        /// <summary>Is the whole text (spaces aside) one spec?</summary>
        public static bool isJB_2ZJ_JJ(string txt)
        {
            return !string.IsNullOrWhiteSpace(txt) && Regex.IsMatch(txt.Trim(), "^" + Exp + "$");
        }

        public static implicit operator JB_2ZJ_JJ(string v)
        {
            return new JB_2ZJ_JJ(v);
        }

        public bool is2ZJ
        {
            get { return !ZJ2.IsZero && ZJ2 != ZJ1; }
        }

        public JB_ZJ JBZJ1
        {
            get { return new JB_ZJ(JB, ZJ1); }
        }

        /// <summary>The second diameter, or the first when there is none.</summary>
        public JB_ZJ JBZJ2
        {
            get { return new JB_ZJ(JB, is2ZJ ? ZJ2 : ZJ1); }
        }

        public override string ToString()
        {
            return Spec.Text(JB, false) + ZJ1 + (is2ZJ ? "/" + ZJ2 : "") + (JJ > 0 ? "@" + JJ : "");
        }

        public void Write(IWriteObject f)
        {
            Spec.Write(f, JB, ZJ1);
            ZJ2.Write(f);
            f.WriteInt32(JJ);
        }

        public static JB_2ZJ_JJ Read(IReadObject f)
        {
            JB_2ZJ_JJ v = new JB_2ZJ_JJ();
            Spec.Read(f, out v.JB, out v.ZJ1);
            v.ZJ2.Read(f);
            v.JJ = f.ReadInt32();
            return v;
        }
    }

    /// <summary>
    /// A count, a grade, a diameter and a spacing: "4B14@100", "B10@200".
    /// </summary>
    public struct SL_JB_ZJ_JJ
    {
        public int SL;
        public JB JB;
        public ZJ ZJ;
        public int JJ;

        /// <summary>
        /// Reads the first spec in the text and takes it out; sep is what stands between the
        /// diameter and the spacing ("@" when empty).
        /// </summary>
        public static SL_JB_ZJ_JJ? Create(ref string txt, string sep)
        {
            string s = Regex.Escape(string.IsNullOrEmpty(sep) ? "@" : sep);
            Match m = Grand.Text.GetMatch(ref txt, @"(?<S>\d+)?(?<A>" + Spec.Grade + ")(?<B>" + Spec.Dia + @")(\s*" + s + @"\s*(?<D>\d+))?", true);
            if (m == null)
            {
                return null;
            }
            return new SL_JB_ZJ_JJ { SL = Spec.Int(m.Groups["S"]), JB = Spec.Jb(m.Groups["A"], new JB()), ZJ = Spec.Zj(m.Groups["B"]), JJ = Spec.Int(m.Groups["D"]) };
        }

        public static implicit operator SL_JB_ZJ_JJ(string v)
        {
            return Create(ref v, "@") ?? new SL_JB_ZJ_JJ();
        }

        /// <summary>The spec a stacked bar holds until it is given its own: none.</summary>
        public static readonly SL_JB_ZJ_JJ diejin = new SL_JB_ZJ_JJ();

        public string RepString
        {
            get { return (SL > 0 ? SL.ToString() : "") + Spec.Text(JB, true) + ZJ + (JJ > 0 ? "@" + JJ : ""); }
        }

        public override string ToString()
        {
            return (SL > 0 ? SL.ToString() : "") + Spec.Text(JB, false) + ZJ + (JJ > 0 ? "@" + JJ : "");
        }

        public void Write(IWriteObject f)
        {
            f.WriteInt32(SL);
            Spec.Write(f, JB, ZJ);
            f.WriteInt32(JJ);
        }

        public static SL_JB_ZJ_JJ Read(IReadObject f)
        {
            SL_JB_ZJ_JJ v = new SL_JB_ZJ_JJ();
            v.SL = f.ReadInt32();
            Spec.Read(f, out v.JB, out v.ZJ);
            v.JJ = f.ReadInt32();
            return v;
        }
    }

    /// <summary>
    /// A count of bars with one or two grades and diameters: "4B14", "4B14/C12". The diameters are
    /// numbers so that formulas take them as values.
    /// </summary>
    public struct SL_2JB_2ZJ
    {
        public uint SL;
        public JB JB1;
        public JB JB2;
        public float ZJ1;
        public float ZJ2;

        public SL_2JB_2ZJ(int sl, JB jb1, float zj1, JB jb2, float zj2)
        {
            SL = (uint)Math.Max(0, sl);
            JB1 = jb1;
            ZJ1 = zj1;
            // A missing second diameter is the first bar's.
            JB2 = zj2 > 0 ? jb2 : jb1;
            ZJ2 = zj2 > 0 ? zj2 : zj1;
        }

        public SL_2JB_2ZJ(int sl, JB_2ZJ_JJ spec)
            : this(sl, spec.JB, (float)spec.ZJ1, spec.JB, (float)spec.ZJ2)
        {
        }

        public bool is2ZJ
        {
            get { return JB2 != JB1 || ZJ2 != ZJ1; }
        }

        public override string ToString()
        {
            return (SL > 0 ? SL.ToString() : "") + Spec.Text(JB1, false) + (ZJ)ZJ1 + (is2ZJ ? "/" + (JB2 != JB1 ? Spec.Text(JB2, false) : "") + (ZJ)ZJ2 : "");
        }

        public void Write(IWriteObject f)
        {
            f.WriteInt32((int)SL);
            Spec.Write(f, JB1, ZJ1);
            Spec.Write(f, JB2, ZJ2);
        }

        public static SL_2JB_2ZJ Read(IReadObject f)
        {
            SL_2JB_2ZJ v = new SL_2JB_2ZJ();
            v.SL = (uint)f.ReadInt32();
            ZJ z1, z2;
            Spec.Read(f, out v.JB1, out z1);
            Spec.Read(f, out v.JB2, out z2);
            v.ZJ1 = (float)z1;
            v.ZJ2 = (float)z2;
            return v;
        }
    }

    /// <summary>
    /// A count, one or two grades and diameters and a spacing: "4B14@100", "B14/12@150". The grade
    /// letter is required; count and spacing may be left out (0).
    /// </summary>
    public struct SL_2JB_2ZJ_JJ
    {
        public uint SL;
        public JB JB1;
        public JB JB2;
        public float ZJ1;
        public float ZJ2;
        public uint JJ;

        public SL_2JB_2ZJ_JJ(string txt)
        {
            this = Create(ref txt) ?? new SL_2JB_2ZJ_JJ();
        }

        /// <summary>
        /// Reads the first spec in the text and takes it out; sep stands between the diameters and
        /// the spacing.
        /// </summary>
        public static SL_2JB_2ZJ_JJ? Create(ref string txt, string sep = "@")
        {
            string s = Regex.Escape(string.IsNullOrEmpty(sep) ? "@" : sep);
            Match m = Grand.Text.GetMatch(ref txt, @"(?<S>\d+)?\s*(?<A>" + Spec.Grade + ")(?<B>" + Spec.Dia + ")(/(?<A2>" + Spec.Grade + ")?(?<C>" + Spec.Dia + @"))?(\s*" + s + @"\s*(?<D>\d+))?", true);
            if (m == null)
            {
                return null;
            }
            JB jb = Spec.Jb(m.Groups["A"], new JB());
            SL_2JB_2ZJ two = new SL_2JB_2ZJ(Spec.Int(m.Groups["S"]), jb, (float)Spec.Zj(m.Groups["B"]), Spec.Jb(m.Groups["A2"], jb), (float)Spec.Zj(m.Groups["C"]));
            return new SL_2JB_2ZJ_JJ { SL = two.SL, JB1 = two.JB1, ZJ1 = two.ZJ1, JB2 = two.JB2, ZJ2 = two.ZJ2, JJ = (uint)Spec.Int(m.Groups["D"]) };
        }

        public static implicit operator SL_2JB_2ZJ_JJ(string v)
        {
            return new SL_2JB_2ZJ_JJ(v);
        }

        /// <summary>The bars without their spacing.</summary>
        public SL_2JB_2ZJ SL_2JB_2ZJ
        {
            get { return new SL_2JB_2ZJ((int)SL, JB1, ZJ1, JB2, ZJ2); }
        }

        public static implicit operator SL_2JB_2ZJ(SL_2JB_2ZJ_JJ v)
        {
            return v.SL_2JB_2ZJ;
        }

        public override string ToString()
        {
            return SL_2JB_2ZJ + (JJ > 0 ? "@" + JJ : "");
        }
    }

    /// <summary>The tie bars of a beam: grade, diameter and spacing, as "A6@400".</summary>
    public struct LagouJJ
    {
        public JB_ZJ_JJ Value;

        public static implicit operator LagouJJ(string v)
        {
            return new LagouJJ { Value = v };
        }

        public override string ToString()
        {
            return Value.ToString();
        }
    }
}
