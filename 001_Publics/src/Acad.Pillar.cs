/*
 * Reads annotation text from a user selection in the drawing and writes the values it finds into
 * the caller's ref strings. PickPillarData gets a selection set and takes the text of each entity
 * in turn. It tests that text against regex patterns held in resource strings, and each hit stores
 * captured groups and recolors the entity. Text that passes none of the first three tests is
 * rewritten with ComposeFileName and parsed either as a gujin entry or as a run of matches that
 * fill jiaojin, Bce and Hce. After the loop, jiemian gets a default from BuildEntityTable only if
 * it is still empty and goujian equals one resource value.
 */
using System;
using System.Data;
using System.Text;
using System.Resources;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using ToCAD;
using System.Net.Sockets;
using System.Management;
using System.Web.Script.Serialization;
using System.Xml.XPath;

namespace Publics
{
    public partial class Acad : Methods
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void PickPillarData(string goujian, ref string zhuhao, ref string jiemian, ref string jiaojin, ref string Bce, ref string Hce, ref string gjlx, ref string gujin1, ref string gujin2, ref string gujin3, int color)
        {
            SelectionSet s;
            int n;
            int i;
            string data;
            Entity tz;
            string[] asplx;
            Match m;
            string strData;
            string pattern;
            Regex regex;
            Match partMatch;
            bool exists;
            TryPlay(LookupStrings.ResourceStrings.GetString(13416));
            // An empty selection gives n of zero, so the loop is skipped and only the defaulting
            // steps after it run.
            s = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.GetString(13434), "");
            n = GetSelectionCount(s);
            for (i = 0; i < n; i++)
            {
                // An exception ends the work on the current entity only. Values already written to
                // the ref parameters stay, and the loop moves to the next entity.
                try
                {
                    // exists is reset for each entity and records whether any of the three direct
                    // tests below matched.
                    exists = false;
                    data = "";
                    // Objects whose name differs from the resource value use their whole trimmed
                    // text. The other kind keeps only the last ';' segment, untrimmed, so "a;b;c"
                    // gives "c".
                    if (!AreStringsEqual(GetObjectName(GetSelectionItem(s, i)), LookupStrings.ResourceStrings.GetString(13458)))
                    {
                        currentEntity = (Entity)GetSelectionItem(s, i);
                        data = (string)TrimString(GetTextString(currentEntity));
                    }
                    else
                    {
                        tz = currentEntity = (Entity)GetSelectionItem(s, i);
                        asplx = (string[])SplitString(GetTextString(tz), new char[] { ';' });
                        data = asplx[asplx.Length - 1];
                    }
                    // zhuhao is overwritten by every matching entity, so the last match in
                    // selection order wins.
                    if (RegexIsMatch(data, LookupStrings.ResourceStrings.GetString(13480)))
                    {
                        m = (Match)RegexMatch(data, LookupStrings.ResourceStrings.GetString(13514));
                        zhuhao = (string)GetCaptureValue(m);
                        exists = true;
                        // data may be rewritten here, and the tests at 62, 68 and 77 then see the
                        // rewritten text, not the raw one.
                        if (StringContains(data, LookupStrings.ResourceStrings.GetString(13548)))
                        {
                            data = ComposeFileName(data, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
                        }
                        if (RegexIsMatch(data, LookupStrings.ResourceStrings.GetString(13556)))
                        {
                            m = (Match)RegexMatch(data, LookupStrings.ResourceStrings.GetString(13672));
                            jiaojin = (string)GetCaptureValue(m);
                        }
                    }
                    if (RegexIsMatch(data, LookupStrings.ResourceStrings.GetString(13788)))
                    {
                        m = (Match)RegexMatch(data, LookupStrings.ResourceStrings.GetString(13854));
                        // jiemian is two named groups joined by a separator from the resources.
                        jiemian = (string)ConcatStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(m), LookupStrings.ResourceStrings.GetString(13920))),
                            LookupStrings.ResourceStrings.GetString(13926),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(m), LookupStrings.ResourceStrings.GetString(13932))));
                        exists = true;
                    }
                    // The length check skips text of 10 or more characters even when the pattern
                    // matches. For example, a 12-character text never sets gjlx.
                    if (RegexIsMatch(data, LookupStrings.ResourceStrings.GetString(13938)) && GetStringLength(data) < 10)
                    {
                        m = (Match)RegexMatch(data, LookupStrings.ResourceStrings.GetString(14020));
                        gjlx = (string)ConcatStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(m), LookupStrings.ResourceStrings.GetString(14102))),
                            LookupStrings.ResourceStrings.GetString(14108),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(m), LookupStrings.ResourceStrings.GetString(14114))));
                        exists = true;
                    }
                    // Entities that matched a direct test are recolored here. Other entities are
                    // recolored only if the fallback parsing below finds something.
                    if (exists)
                    {
                        SetEntityColor(currentEntity, color);
                    }
                    else
                    {
                        // The fallback works on a copy built by ComposeFileName, and data itself
                        // is left as it was.
                        strData = ComposeFileName(data, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
                        pattern = LookupStrings.ResourceStrings.GetString(14120);
                        if (RegexIsMatch(strData, pattern))
                        {
                            m = (Match)RegexMatch(strData, pattern);
                            // The entry is built from three named groups plus a separator. An
                            // optional fourth group is appended below only when it is non-empty.
                            strData = (string)ConcatFour(
                                GetCaptureValue(GetGroupByName(GetMatchGroups(m), LookupStrings.ResourceStrings.GetString(14294))),
                                GetCaptureValue(GetGroupByName(GetMatchGroups(m), LookupStrings.ResourceStrings.GetString(14300))),
                                LookupStrings.ResourceStrings.GetString(14306),
                                GetCaptureValue(GetGroupByName(GetMatchGroups(m), LookupStrings.ResourceStrings.GetString(14312))));
                            if (IsNotEqualText(GetCaptureValue(GetGroupByName(GetMatchGroups(m), LookupStrings.ResourceStrings.GetString(14318))), ""))
                            {
                                strData = (string)ConcatStrings(strData, LookupStrings.ResourceStrings.GetString(14324),
                                    GetCaptureValue(GetGroupByName(GetMatchGroups(m), LookupStrings.ResourceStrings.GetString(14330))));
                            }
                            // Slots fill in order, so each result goes to the first empty slot
                            // among gujin1 and gujin2, and to gujin3 after that. A non-empty
                            // gujin1 from the caller sends the first result to gujin2. Once both
                            // are set, every later result overwrites gujin3, so a fourth result
                            // replaces the third.
                            if (AreStringsEqual(gujin1, ""))
                            {
                                gujin1 = strData;
                            }
                            else if (AreStringsEqual(gujin2, ""))
                            {
                                gujin2 = strData;
                            }
                            else
                            {
                                gujin3 = strData;
                            }
                            SetEntityColor(currentEntity, color);
                        }
                        else
                        {
                            // Every match in strData is visited through GetNextMatch until a match
                            // fails. Empty matches are skipped but still advance the loop.
                            regex = new Regex(LookupStrings.ResourceStrings.GetString(14336));
                            partMatch = (Match)MatchWithRegex(regex, strData);
                            while (IsGroupSuccess(partMatch))
                            {
                                if (IsNotEqualText(GetCaptureValue(partMatch), ""))
                                {
                                    // This uses the same first-empty filling as gujin. jiaojin may
                                    // already be set at 65, in which case the first part goes to
                                    // Bce and later parts overwrite Hce.
                                    if (AreStringsEqual(jiaojin, ""))
                                    {
                                        jiaojin = (string)GetCaptureValue(partMatch);
                                    }
                                    else if (AreStringsEqual(Bce, ""))
                                    {
                                        Bce = (string)GetCaptureValue(partMatch);
                                    }
                                    else
                                    {
                                        Hce = (string)GetCaptureValue(partMatch);
                                    }
                                    SetEntityColor(currentEntity, color);
                                }
                                partMatch = (Match)GetNextMatch(partMatch);
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    // ignored
                }
            }
            // A jiemian found in the selection, or passed in non-empty by the caller, is kept as
            // it is.
            if (!AreStringsEqual(jiemian, ""))
            {
                return;
            }
            // Only one goujian value gets a default; for any other value jiemian stays empty.
            if (!AreStringsEqual(goujian, LookupStrings.ResourceStrings.GetString(14452)))
            {
                return;
            }
            // The default joins two BuildEntityTable results with a separator from the resources.
            jiemian = (string)ConcatStrings(BuildEntityTable(LookupStrings.ResourceStrings.GetString(14462)), LookupStrings.ResourceStrings.GetString(14468), BuildEntityTable(LookupStrings.ResourceStrings.GetString(14474)));
        }
    }
}
