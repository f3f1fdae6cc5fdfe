/*
 * Turns a picked set of drawing objects into text values. BuildEntityTable reads an integer and an
 * X,Y position from each object into a three-column DataTable. It then returns either the lone
 * value, or all values sorted by position and joined with a separator. PickPillarData reads the
 * text of each picked object, reshapes it through ComposeFileName and a regular expression, and
 * hands the results out in turn to three ref strings. Both methods call TryPlay before getting the
 * SelectionSet from LookupValue, and both write the shared currentEntity field while walking the
 * set.
 */
using System;
using System.Linq;
using System.Data;
using System.Text.RegularExpressions;
using ToCAD;

namespace Publics
{
   public partial class Acad:Methods
    {
        /// <summary>
        /// 选取CAD对象，按标注值或文字中的数值及其坐标建表，只有一行时直接返回，否则排序后连接成字符串
        /// </summary>
        /// <param name="field"></param>
        /// <returns></returns>
        string BuildEntityTable(string field)
        {
            string s = "";
            // Column 0 holds the integer value and columns 1 and 2 hold the X and Y coordinates;
            // the indexes below and the sort strings depend on this column order.
            DataTable dt = new DataTable();
            dt.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(14480), typeof(int));
            dt.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(14492), typeof(double));
            dt.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(14506), typeof(double));

            // The field argument chooses which TryPlay call runs here and, further down, which
            // sort order is used; a field matching neither string skips TryPlay.
            if (AreStringsEqual(field, LookupStrings.ResourceStrings.pADXAEF8bD(14520)))
            {
                TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(14526));
            }
            else if (AreStringsEqual(field, LookupStrings.ResourceStrings.pADXAEF8bD(14542)))
            {
                TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(14548));
            }

            SelectionSet ss = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(14564), "");
            int Snum = ss.Count;
            Entity enty;
            double[] p;
            string Str;
            string[] a;
            for (int i = 0; i < Snum; i++)
            {
                DataRow dr = dt.NewRow();
                object name = GetObjectName(ss[i]);
                // Each type branch fills the same three cells; an object whose name matches no
                // branch still adds a row, with its cells left unset.
                if (AreStringsEqual(name, LookupStrings.ResourceStrings.pADXAEF8bD(14608)))
                {
                    enty = ss[i];
                    Str = (string)GetTextOverride(enty);
                    // A non-empty override that matches the pattern is parsed with ParseInt2;
                    // otherwise the rounded result of GetMeasurement is stored.
                    if (IsNotEqualText(Str, "") && Regex.IsMatch(Str, LookupStrings.ResourceStrings.pADXAEF8bD(14652)))
                    {
                        dr[0] = ParseInt2(Str);
                    }
                    else
                    {
                        dr[0] = RoundValue(GetMeasurement(enty));
                    }
                    p = (double[])GetTextPosition(enty);
                    dr[1] = p[0];
                    dr[2] = p[1];
                }
                else if (AreStringsEqual(name, LookupStrings.ResourceStrings.pADXAEF8bD(14672)))
                {
                    enty = ss[i];
                    Str = (string)GetTextOverride(enty);
                    if (IsNotEqualText(Str, "") && Regex.IsMatch(Str, LookupStrings.ResourceStrings.pADXAEF8bD(14716)))
                    {
                        dr[0] = ParseInt2(Str);
                    }
                    else
                    {
                        dr[0] = RoundValue(GetMeasurement(enty));
                    }
                    p = (double[])GetTextPosition(enty);
                    dr[1] = p[0];
                    dr[2] = p[1];
                }
                else if (AreStringsEqual(name, LookupStrings.ResourceStrings.pADXAEF8bD(14736)))
                {
                    currentEntity = ss[i];
                    Str = (string)TrimString(GetTextString(currentEntity));
                    dr[0] = ParseLeadingInt(Str);
                    p = (double[])GetInsertionPoint(currentEntity);
                    dr[1] = p[0];
                    dr[2] = p[1];
                }
                else if (AreStringsEqual(name, LookupStrings.ResourceStrings.pADXAEF8bD(14756)))
                {
                    enty = ss[i];
                    // Only the part after the last semicolon is parsed, so for text like "a;b;250"
                    // ParseLeadingInt gets "250"; text with no semicolon is used whole.
                    a = ((string)GetTextString(enty)).Split(';');
                    Str = a[a.Length - 1];
                    dr[0] = ParseLeadingInt(Str);
                    p = (double[])GetInsertionPoint(enty);
                    dr[1] = p[0];
                    dr[2] = p[1];
                }
                dt.Rows.Add(dr);
            }

            // With one row no sorting is done; with zero rows the else branch joins an empty array
            // and returns an empty string.
            if (dt.Rows.Count == 1)
            {
                s = dt.Rows[0][0].ToString();
            }
            else
            {
                // DataView.Sort takes column names, so these strings must name columns added
                // above.
                if (AreStringsEqual(field, LookupStrings.ResourceStrings.pADXAEF8bD(14778)))
                {
                    dt.DefaultView.Sort = LookupStrings.ResourceStrings.pADXAEF8bD(14784);
                }
                else
                {
                    dt.DefaultView.Sort = LookupStrings.ResourceStrings.pADXAEF8bD(14806);
                }
                // ToTable copies the rows in the view's sorted order, which is the order the loop
                // below reads them in.
                DataTable Darray = dt.DefaultView.ToTable();
                string[] str = new string[Darray.Rows.Count];
                for (int j = 0; j < Darray.Rows.Count; j++)
                {
                    str[j] = Darray.Rows[j][0].ToString();
                }
                s = string.Join(LookupStrings.ResourceStrings.pADXAEF8bD(14828), str);
            }
            return s;
        }
        /// <summary>
        /// 手动选取CAD内的文字，按规则匹配后依次填入 jiaojin、Bce、Hce
        /// </summary>
        /// <param name="jiaojin"></param>
        /// <param name="Bce"></param>
        /// <param name="Hce"></param>
        /// <param name="color"></param>
        public void PickPillarData(ref string jiaojin, ref string Bce, ref string Hce, int color)
        {
            TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(14834));
            SelectionSet ss = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(14846), "");
            int sNum = ss.Count;
            string er;
            string s = "";
            string pattern;
            Match m;
            int i = 0;
            // The empty catch means an object whose reading or matching throws is skipped, and the
            // loop continues with the next one.
            for (i = 0; i < sNum; i++)
            {
                try
                {
                    currentEntity = ss[i];
                    er = (string)TrimString(GetTextString(currentEntity));
                    // Before matching, the text passes through ComposeFileName with the four level
                    // marks from GlobalSetup, so the pattern sees that result rather than the raw
                    // text.
                    s = ComposeFileName(er, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
                    pattern = LookupStrings.ResourceStrings.pADXAEF8bD(14870);

                    if (Regex.IsMatch(s, pattern))
                    {
                        m = Regex.Match(s, pattern);
                        // The result is the first named group, then ExtractMatchText applied to
                        // the composed string, then the second named group.
                        s = string.Concat(m.Groups[LookupStrings.ResourceStrings.pADXAEF8bD(14960)].Value, ExtractMatchText(s), m.Groups[LookupStrings.ResourceStrings.pADXAEF8bD(14966)].Value);

                        // Each match goes to the first of jiaojin, Bce and Hce that is still
                        // empty. With all three empty, four matches set jiaojin, Bce and Hce, then
                        // overwrite Hce with the fourth. If jiaojin is already non-empty when
                        // passed in, the first match goes to Bce.
                        if (AreStringsEqual(jiaojin, ""))
                        {
                            jiaojin = s;
                        }
                        else if (AreStringsEqual(Bce, ""))
                        {
                            Bce = s;
                        }
                        else
                        {
                            Hce = s;
                        }
                    }

                } catch {}
            }
        }
    }
}
