/*
 * Parses a free-text beam annotation into its parts and stores them for binary save and load. The
 * text constructor runs a chain of extractors over one working string. Each piece found is cut out
 * of that string (replaced by a newline) before the next extractor runs, so the order of the calls
 * decides which pattern claims text that several could match. The beam name feeds ExtType, and
 * BType falls back to that result whenever no explicit type is stored. Write and Read stream the
 * same fields in the same order, ending with the five part objects.
 */
using System.Linq;
using System.Text;
using System.Drawing;
using System.Text.RegularExpressions;

namespace Grand
{
    /// <summary>
    /// 梁标注
    /// </summary>
    public class BeamFocus : IFileObject
    {
        string mName;
        /// <summary>
        /// BeamType.Other here means no explicit type is set; BType then derives the type from
        /// mName.
        /// </summary>
        BeamType mType;

        /// <summary>
        /// Top and bottom main bar texts; either one is empty when the annotation has none.
        /// </summary>
        string mTopMain;
        string mButMain;
        string mYeJin;
        string mBianHao;

        BeamSize mSize;
        BeamYeSize mYe;
        BeamRachel mRachel;
        BeamRing mRing;
        BeamTwist mTwist;

        /// <summary>
        /// Leaves every field at its default, so the string fields stay null until Read fills them.
        /// </summary>
        public BeamFocus()
        {
        }
        public BeamFocus(string txt)
        {
            // The stirrup pattern starts with L, so it is cut out before ExtName runs. ExtName
            // takes the first token containing L, and if it ran first it could take the stirrup
            // token as the name.
            BeamRachel? rachlist = BeamRachel.Extract(ref txt, true);
            mName = ExtName(ref txt);
            // The one-argument call binds to the Exp5 overload, because C# prefers the overload
            // that needs no default arguments. That overload always removes its match.
            mYeJin = Extract(ref txt);
            BeamYeSize? yeszs = BeamYeSize.Extract(ref txt, true);
            BeamSize? sizes = BeamSize.Extract(ref txt, true);
            BeamRing? rings = BeamRing.Extract(ref txt, true);
            BeamTwist? twist = BeamTwist.Extract(ref txt, true);
            // Two main-bar groups are taken in turn. The first is replaced by a newline, so the
            // second call finds the next group or returns empty.
            string focus1 = Extract(ref txt, true);
            string focus2 = Extract(ref txt, true);
            // Numbering is extracted last, after the other patterns have removed their text.
            mBianHao = ExtBianHao(ref txt);
            mTopMain = ""; mButMain = "";
            // Any part the text lacks falls back to a default instance, so the part fields are
            // never null after this constructor.
            mSize = sizes ?? new BeamSize(); mYe = yeszs ?? new BeamYeSize();
            mRachel = rachlist ?? new BeamRachel(); mRing = rings ?? new BeamRing(); mTwist = twist ?? new BeamTwist();
            // With two groups, Pick1 decides which one is top. With one group, a leading B or b
            // makes it the bottom bar and anything else makes it the top bar.
            if ((focus1 != "" && focus2 != ""))
            {
                if (Pick1(focus1, focus2))
                { mTopMain = focus1; mButMain = focus2; }
                else
                { mButMain = focus1; mTopMain = focus2; }
            }
            else
                if (focus1 != "")
            {
                if ((focus1[0] == 'B') || (focus1[0] == 'b'))
                { mButMain = focus1; }
                else
                { mTopMain = focus1; }
            }
            mType = BeamType.Other;
        }
        /// <summary>
        /// Returns true when t1 is the top bar. A B on t1 wins first, then a T on t1, then a T on
        /// t2; with no prefix at all, t1 is top. Example: t1 "x", t2 "T" gives false, so t2 becomes
        /// top. Both strings must be non-empty, because index 0 is read.
        /// </summary>
        internal static bool Pick1(string t1, string t2)
        {
            if ((t1[0] == 'B') || (t1[0] == 'b')) return false;
            if ((t1[0] == 'T') || (t1[0] == 't')) return true;
            if ((t2[0] == 'T') || (t2[0] == 't')) return false;
            return true;
        }
        /// <summary>
        /// 编 号
        /// </summary>
        public string Name
        {
            get { return mName; }
            set
            {
                // Null or blank input is stored as an empty string; other input is stored trimmed.
                if (string.IsNullOrWhiteSpace(value)) value = "";
                this.mName = value.Trim();
            }
        }
        /// <summary>
        /// 上钢筋
        /// </summary>
        public string TopMain
        {
            get { return mTopMain; }
            set
            {
                // Only the first Exp4 match is kept, upper-cased; text without a match clears the
                // field.
                if (ExpRegex.IsMatch(value))
                {
                    Match mat = ExpRegex.Match(value);
                    mTopMain = mat.Value.ToUpper();
                }
                else
                    mTopMain = "";
            }
        }
        /// <summary>
        /// 下钢筋
        /// </summary>
        public string ButMain
        {
            get { return mButMain; }
            set
            {
                // Same rule as TopMain: the first Exp4 match, upper-cased, or empty.
                if (ExpRegex.IsMatch(value))
                {
                    Match mat = ExpRegex.Match(value);
                    mButMain = mat.Value.ToUpper();
                }
                else
                    mButMain = "";
            }
        }
        /// <summary>
        /// 梁 边
        /// </summary>
        public string YeJin
        {
            get { return mYeJin; }
            // Runs the Exp5 extractor on a copy, so the stored value is the first match
            // upper-cased, or empty.
            set { string txt = value; mYeJin = Extract(ref txt); }
        }
        /// <summary>
        /// 编 号
        /// </summary>
        public string BianHao
        {
            get { return mBianHao; }
            // Keeps only the digits-and-# group of the first numbering match, or empty.
            set { string txt = value; mBianHao = ExtBianHao(ref txt); }
        }

        // 字符串定义
        private static string Exp1 = string.Format(@"\d+{0}{1}", JB.Exp, ZJ.Exp2);
        private static string Exp2 = string.Format(@"[(（]?{0}[)）]?(\(-\d+\))?", Exp1);
        private static string Exp3 = string.Format(@"{0}([+]{0})*", Exp2);
        private static string Exp4 = string.Format(@"([BTbt][ ]*[:]?[ ]*)?{0}(([ ]+{1}([/]{1})+)|(([/]{0})*))", Exp3, @"((\d+)|(\(-\d+\)))");
        static Regex ExpRegex = new Regex(Exp4);
        /// <summary>
        /// Exp5 is y or Y, one or two digits, a letter A to D, then one or two digits; the regex
        /// built from it ignores case.
        /// </summary>
        private static string Exp5 = @"[yY]\d{1,2}[ABCD]\d{1,2}";
        /// <summary>
        /// Built on first use by the Exp5 extractor.
        /// </summary>
        private static Regex ExpRegexJY = null;
        
        private static Regex ExpRegexBH = null;

        /// <summary>
        /// 梁 集 或 类 型 
        /// </summary>
        public BeamType BType
        {
            get
            {
                // Other is the stored marker for following the name, so the type is recomputed
                // from the current name on each read.
                if (this.mType == BeamType.Other)
                    return ExtType(this.mName);
                return this.mType;
            }
            set
            {
                // Setting the type the name already implies stores Other, so a later rename still
                // changes BType. Any other value is pinned.
                BeamType old = ExtType(this.mName);
                if (value == old)
                {
                    value = BeamType.Other;
                }
                this.mType = value;
            }
        }

        /// <summary>
        /// 梁尺寸
        /// </summary>
        public BeamSize Size
        {
            get { return mSize; }
            set { mSize = value; }
        }
        /// <summary>
        /// 侧面钢筋
        /// </summary>
        public BeamYeSize YeSize
        {
            get { return mYe; }
            set { mYe = value; }
        }
        /// <summary>
        /// 梁箍筋
        /// </summary>
        public BeamRachel Rachel
        {
            get { return mRachel; }
            set { mRachel = value; }
        }
        /// <summary>
        /// 侧面加盟
        /// </summary>
        public BeamRing Ring
        {
            get { return mRing; }
            set { mRing = value; }
        }
        /// <summary>
        /// 扭筋
        /// </summary>
        public BeamTwist Twist
        {
            get { return mTwist; }
            set { mTwist = value; }
        }
        /// <summary>
        /// Returns the first Exp5 match upper-cased and replaces only that match in txt with a
        /// newline. Returns an empty string, leaving txt unchanged, when there is no match.
        /// </summary>
        public static string Extract(ref string txt)
        {
            if (ExpRegexJY == null) ExpRegexJY = new Regex(Exp5, RegexOptions.IgnoreCase);
            if (ExpRegexJY.IsMatch(txt))
            {
                Match mat = ExpRegexJY.Match(txt);
                txt = ExpRegexJY.Replace(txt, "\n", 1);
                return mat.Value.ToUpper();
            }
            return "";
        }

        /// <summary>
        /// Works like the Exp5 extractor but uses Exp4 and does not upper-case. txt changes only
        /// when del is true.
        /// </summary>
        public static string Extract(ref string txt, bool del = false)
        {
            if (ExpRegex == null) ExpRegex = new Regex(Exp4);
            if (ExpRegex.IsMatch(txt))
            {
                Match mat = ExpRegex.Match(txt);
                if (del) txt = ExpRegex.Replace(txt, "\n", 1);

                return mat.Value;
            }
            return "";
        }
        /// <summary>
        /// Splits txt on spaces, line breaks, parentheses and angle brackets, and returns the first
        /// token containing L or l. Example: "KL1(2) 300" scans K, then L (which sets hase), then
        /// 1, stops at '(' and returns "KL1". Every occurrence of that token in txt is then
        /// replaced by a space, not only the first. Returns empty, leaving txt as is, when no token
        /// contains L.
        /// </summary>
        public static string ExtName(ref string txt)
        {
            int s = -1, c = 0; bool hase = false;
            for (int i = 0; i < txt.Length; i++)
            {
                if (txt[i] == ' ' || txt[i] == '\n' || txt[i] == '\r' || txt[i] == '(' || txt[i] == ')' || txt[i] == '<' || txt[i] == '>')
                {
                    // A separator ends the current token: stop if the token held an L, otherwise
                    // reset and start on the next token.
                    if (hase) break;
                    s = -1; c = 0;
                    continue;
                }
                else
                {
                    if (txt[i] == 'L' || txt[i] == 'l') hase = true;
                    if (s < 0) s = i;
                    c++;
                }
            }
            if (s < 0 || !hase) return "";
            string r = txt.Substring(s, c);
            txt = txt.Replace(r, " ");
            return r;
        }
        public static string ExtBianHao(ref string txt)
        {
            // Matches a run of digits ending in # at the start or after whitespace. Group A leaves
            // out the whitespace, but the replacement removes it as well.
            if (ExpRegexBH == null) ExpRegexBH = new Regex(@"(^|\s+)(?<A>\d+#)");
            if (ExpRegexBH.IsMatch(txt))
            {
                Match mat = ExpRegexBH.Match(txt);
                txt = ExpRegexBH.Replace(txt, "\n", 1);
                return mat.Groups["A"].Value;
            }
            return "";
        }

        /// <summary>
        /// Letters allowed to join the L when ExtType grows the type key around it.
        /// </summary>
        static string TT1 = "KXWBZTJACgLKk";

        /// <summary>
        /// Finds the first upper-case L (a lower-case l is not searched for). It grows left across
        /// any number of TT1 letters and right across at most two, then maps that key. Example: in
        /// "JZLg1" the L is at index 2; growing left gives "JZL", growing right adds g and stops at
        /// 1, giving "JZLg". Blank names or names without L give Unknown; a key not in the table
        /// gives L.
        /// </summary>
        public static BeamType ExtType(string name)
        {
            if (string.IsNullOrWhiteSpace(name)) return BeamType.Unknown;
            int s = -1;
            for (int i = 0; i < name.Length; i++)
                if (name[i] == 'L')
                {
                    s = i; break;
                }
            if (s == -1) return BeamType.Unknown;
            int x = s, l = 1;
            for (int i = s - 1; i >= 0; i--)
            {
                if (!TT1.Contains(name[i])) break;
                x--; l++;
            }
            for (int i = s + 1; i <= s + 2 && i < name.Length; i++)
            {
                if (!TT1.Contains(name[i])) break;
                l++;
            }
            string k = name.Substring(x, l);
            switch (k)
            {
                case "KL": return BeamType.KL;
                case "XL": return BeamType.XL;
                case "WKL": return BeamType.WKL;
                case "KBL": return BeamType.KBL;
                case "KZL": return BeamType.KZL;
                case "TZL": return BeamType.TZL;
                case "JZL": return BeamType.JZL;
                case "JZLg": return BeamType.JZLg;
                case "Lg": return BeamType.Lg;
                case "LLK": return BeamType.LLK;
                case "LLk": return BeamType.LLK;
                case "LL": return BeamType.LL;
                case "AL": return BeamType.AL;
                case "BKL": return BeamType.BKL;
                case "TL": return BeamType.TL;
                case "JL": return BeamType.JL;
                case "JCL": return BeamType.JCL;
                case "JLL": return BeamType.JLL;
                case "CTL": return BeamType.CTL;
                case "TJL": return BeamType.TJL;
                default: break;
            }
            return BeamType.L;
        }
        /// <summary>
        /// The field order here is the file format; Read must consume the same order. mType is
        /// written as a single byte.
        /// </summary>
        public void Write(IWriteObject f)
        {
            f.WriteText(mButMain, Encoding.Unicode);
            f.WriteText(mTopMain, Encoding.Unicode);
            f.WriteText(mName, Encoding.Unicode);
            f.WriteText(mYeJin, Encoding.Unicode);
            f.WriteText(mBianHao, Encoding.Unicode);
            f.WriteByte((byte)mType);
            mSize.Write(f);
            mYe.Write(f);
            mRachel.Write(f);
            mRing.Write(f);
            mTwist.Write(f);
        }
        /// <summary>
        /// Reads in exactly the order Write uses.
        /// </summary>
        public void Read(IReadObject f)
        {
            mButMain = f.ReadText(Encoding.Unicode);
            mTopMain = f.ReadText(Encoding.Unicode);
            mName = f.ReadText(Encoding.Unicode);
            mYeJin = f.ReadText(Encoding.Unicode);
            mBianHao = f.ReadText(Encoding.Unicode);
            mType = (BeamType)(byte)f.ReadByte();
            mSize = f.ReadObject<BeamSize>();
            mYe = f.ReadObject<BeamYeSize>();
            mRachel = f.ReadObject<BeamRachel>();
            mRing = f.ReadObject<BeamRing>();
            mTwist = f.ReadObject<BeamTwist>();
        }
    }
}
