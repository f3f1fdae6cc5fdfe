/*
 * Reads text and dimension entities from a CAD selection set and pulls beam, section and size data
 * out of their strings with regular expressions. Every entity that matches is recolored with the
 * color the caller passes in. The methods share the currentEntity field as scratch space, so each
 * one overwrites it with whatever it last touched. Each loop handles one entity per pass inside
 * its own try block, so a failing entity is skipped or reported and the loop moves on to the next
 * one.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Runs several patterns in turn on every selected text, and each match overwrites the ref
        /// outputs. With many texts, the last matching text decides sl, ks, tiao, Bcc and Hcc,
        /// while gjmc gains text from every match.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void MB_PickBeamData(ref string gjmc, ref int sl, ref int ks, ref string tiao, ref float Bcc, ref float Hcc, int color)
        {
            if (LookupStrings.ResourceStrings.d6GXZSc5YI(296))
            {
                return;
            }
            TryPlay("");
            ToCAD.SelectionSet selec = (ToCAD.SelectionSet)LookupValue("TEXT", "");
            int num = GetSelectionCount(selec);
            int i = 0;
            while (i < num)
            {
                try
                {
                    this.currentEntity = (ToCAD.Entity)GetSelectionItem(selec, i);
                    string text = (string)TrimString(GetTextString(this.currentEntity));
                    bool fg = false;
                    System.Text.RegularExpressions.Match match;
                    // Accepts texts such as "KL1(2)3". Here [A-Z]+ takes "KL", sl takes "1", the
                    // repeated bracketed group takes "(2)" with ks set to "2", and tiao takes "3".
                    string pattern = "(?<gjmc>[A-Z]+)(?<sl>[0-9]+)(([/,(])(?<ks>[0-9]+)([/,)]))+(?<tiao>[0-9]+)";
                    if (RegexIsMatch(text, pattern))
                    {
                        match = (System.Text.RegularExpressions.Match)RegexMatch(text, pattern);
                        gjmc = (string)ConcatStrings2(gjmc, GetCaptureValue(match));
                        fg = true;
                    }
                    string pattern2 = "(([A-Z]+)(?<sl>[0-9]+))((?<ks>[0-9]+)(.+))";
                    if (RegexIsMatch(text, pattern2))
                    {
                        match = (System.Text.RegularExpressions.Match)RegexMatch(text, pattern2);
                        gjmc = (string)ConcatStrings2(GetCaptureValue(match), gjmc);
                        fg = true;
                    }
                    // For "KL1(2)300*250x500" the groups resolve to tiaoc "300", Bcc "250" and Hcc
                    // "500". The "x" part is mandatory inside its optional group, so
                    // "KL1(2)300*250" leaves Bcc and Hcc empty. Texts containing "±" never reach
                    // this branch.
                    string pattern5 = "(([A-Z]+)(?<sl>[0-9]+))((\\(?)(?<ks>[0-9]+)(\\)?))([\\*]?)(?<tiaoc>\\d+)((\\*((?<Bcc>[.\\d]+))((?<bcc>\\d+ \\([.\\d]+\\))?)((x((?<Hcc>[.\\d]+))?)))?)";
                    if (!StringContains(text, "±") && RegexIsMatch(text, pattern5))
                    {
                        match = (System.Text.RegularExpressions.Match)RegexMatch(text, pattern5);
                        // Both sizes are parsed with ParseInt2 before being stored in the float
                        // ref parameters.
                        Bcc = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), "Bcc")));
                        Hcc = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), "Hcc")));
                        fg = true;
                    }
                    string pattern3 = "(([A-Z]+)(?<sl>[0-9]+))((\\(?)(?<ks>[0-9]+)(\\)?))";
                    if (RegexIsMatch(text, pattern3))
                    {
                        match = (System.Text.RegularExpressions.Match)RegexMatch(text, pattern3);
                        sl = ParseInt2(GetCaptureValue(GetGroupByIndex(GetMatchGroups(match), 1)));
                        fg = true;
                    }
                    string pattern7 = "(([A-Z]+)(?<sl>[0-9]+))((?<ks>[0-9]+)(.+))(?<tq>[0-9 a-z A-Z.]+)(\\*([\\d.]+\\*[\\d.]+\\*[\\d.]+))?";
                    // The test uses pattern7, but the groups are read from pattern4. In pattern4,
                    // tiaoc may also hold letters, spaces, dots and commas.
                    if (StringContains(text, "①~②") && RegexIsMatch(text, pattern7))
                    {
                        string pattern4 = "(([A-Z]+)(?<sl>[0-9]+))((\\(?)(?<ks>[0-9]+)(\\)?))([\\*]?)((?<tiaoc>[0-9 a-z A-Z.,]+)((\\*([\\d.]+)((\\([\\d.]+\\))?)((x([\\d.]+))?)))?)";
                        match = (System.Text.RegularExpressions.Match)RegexMatch(text, pattern4);
                        ks = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), "ks")));
                        tiao = (string)GetCaptureValue(GetGroupByName(GetMatchGroups(match), "tiaoc"));
                        fg = true;
                    }
                    // An entity is recolored only when at least one pattern above matched it.
                    if (fg)
                    {
                        SetEntityColor(this.currentEntity, color);
                    }
                }
                catch
                {
                }
                i++;
            }
        }

        /// <summary>
        /// Builds one row per matching text in the form {begin, end, X, Y}. For example, "b300x600"
        /// yields "b300" and "600" plus the insertion point. Texts containing "(模板标高)" are
        /// excluded.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public List<string[]> MB_NormalPositionSection(int color)
        {
            List<string[]> list = new List<string[]>();
            BoFang("请稍后片刻！");
            ToCAD.SelectionSet selec = SelectWithFilter("TEXT", "");
            int num = 0;
            while (num < selec.Count)
            {
                try
                {
                    this.currentEntity = selec[num];
                    string text = this.currentEntity.TextString.Trim();
                    // The begin group takes one or more of M, b or z followed by digits. The
                    // separator may be ×, x, h or *.
                    string pattern = "(?<begin>[Mbz]+[\\d]+)([\u00d7x\u00d7hx*])(?<end>[\\d]+)";
                    bool flag = !text.Contains("(模板标高)") && System.Text.RegularExpressions.Regex.IsMatch(text, pattern);
                    if (flag)
                    {
                        string[] array = new string[4];
                        System.Text.RegularExpressions.Match match = System.Text.RegularExpressions.Regex.Match(text, pattern);
                        array[0] = match.Groups["begin"].Value;
                        array[1] = match.Groups["end"].Value;
                        // "N3" formats with three decimals and the current culture's group
                        // separators, so a caller that parses the value back must use the same
                        // culture.
                        array[2] = this.currentEntity.InsertionPoint[0].ToString("N3");
                        array[3] = this.currentEntity.InsertionPoint[1].ToString("N3");
                        list.Add(array);
                        this.currentEntity.Color = color;
                    }
                }
                catch
                {
                }
                num++;
            }
            return list;
        }

        /// <summary>
        /// Returns {width, height} taken from the last matching text. The array stays {0, 0} when
        /// nothing matches, because new double[] zero-fills.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public double[] MB_NormalPositionSection_tiao(int color)
        {
            double[] array = new double[2];
            TryPlay("");
            ToCAD.SelectionSet selec = (ToCAD.SelectionSet)LookupValue("", "");
            int num = 0;
            while (num < GetSelectionCount(selec))
            {
                try
                {
                    this.currentEntity = (ToCAD.Entity)GetSelectionItem(selec, num);
                    string text = (string)TrimString(GetTextString(this.currentEntity));
                    // Matches texts such as "300x600" or "300_ 600". The separator may be followed
                    // by one optional whitespace character.
                    string pattern = "(?<bcc>\\d+)[\u00d7xhhx_][\\s]?(?<Hcc>\\d+)";
                    // A text containing "土" is skipped even when the pattern matches.
                    bool flag = StringContains(text, "土") || !RegexIsMatch(text, pattern);
                    if (!flag)
                    {
                        System.Text.RegularExpressions.Match match = (System.Text.RegularExpressions.Match)RegexMatch(text, pattern);
                        array[0] = ParseDouble(GetCaptureValue(GetGroupByName(GetMatchGroups(match), "bcc")));
                        array[1] = ParseDouble(GetCaptureValue(GetGroupByName(GetMatchGroups(match), "Hcc")));
                        SetEntityColor(this.currentEntity, color);
                    }
                }
                catch
                {
                }
                num++;
            }
            return array;
        }

        /// <summary>
        /// For dimension lines, adds a new text with height bzzg at the line's midpoint. For
        /// dimension texts, passes the entity and bzzg on to LabelSegmentLengths.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DimensionLineSize(float bzzg)
        {
            if (!LookupStrings.ResourceStrings.d6GXZSc5YI(300))
            {
                return;
            }
            TryPlay("请选择要修改字体大小的标注。");
            ToCAD.SelectionSet selec = (ToCAD.SelectionSet)LookupValue("请选择要修改的标注！", "");
            int i = 0;
            while (i < GetSelectionCount(selec))
            {
                try
                {
                    // Dimension lines get a new text placed at their midpoint. Dimension texts are
                    // resized in place through LabelSegmentLengths.
                    bool flag = AreStringsEqual(GetObjectName(GetSelectionItem(selec, i)), "标注线");
                    if (flag)
                    {
                        this.PolylineEntity = (ToCAD.Entity)GetSelectionItem(selec, i);
                        double[] array = new double[3];
                        // This is the midpoint of the start and end points. For start (0,0) and
                        // end (1000,200) it gives (500,100), and Z stays 0.
                        array[0] = (((double[])GetStartPoint(this.PolylineEntity))[0] + ((double[])GetEndPoint(this.PolylineEntity))[0]) / 2.0;
                        array[1] = (((double[])GetStartPoint(this.PolylineEntity))[1] + ((double[])GetEndPoint(this.PolylineEntity))[1]) / 2.0;
                        // The label is the line's length rounded with RoundToMultiple at a step of
                        // 5 and then converted to a string.
                        this.currentEntity = (ToCAD.Entity)AddText(ToStringValue2(RoundToMultiple(GetLength2(this.PolylineEntity), 5)), array, bzzg);
                    }
                    else if (AreStringsEqual(GetObjectName(GetSelectionItem(selec, i)), "标注文本"))
                    {
                        this.polyLineEntity = (ToCAD.Entity)GetSelectionItem(selec, i);
                        this.LabelSegmentLengths(this.polyLineEntity, bzzg);
                    }
                }
                catch (Exception ex)
                {
                    // Unlike the other loops, this one shows each failure in a message box and
                    // then carries on with the next entity.
                    ShowMessage2(GetExceptionMessage(ex), "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
                i++;
            }
        }
    }
}
