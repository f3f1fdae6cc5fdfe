/*
 * Reads the text of each entity in a lookup-keyed selection set and sorts it into the ref strings
 * and the count sl, based on which lookup-string regex pattern it matches. Each matched entity is
 * recoloured with the given colour. The first group of patterns runs on the raw text, and any
 * number of them can fire for one entity. Only when none of them fires is the text rewritten with
 * the four GlobalSetup marks and checked against the later patterns, where the first hit ends the
 * work on that entity. Because the outputs are ref parameters, values left by one entity steer how
 * later entities are assigned.
 */
using ToCAD;

using System.Windows.Forms;
using System.Text.RegularExpressions;
namespace Publics
{
    public partial class Acad : Methods
    {
        //梁标注
        public void PickTieBeamData(ref string lianghao, ref int sl, ref string jiemian, ref string gujin, ref string mianjin, ref string dijin, ref string spj, ref string lagou, int color)//取梁数据
        {
            // The selection set comes from LookupValue with a resource-string key and an empty
            // second argument; its count bounds the loop, so an empty set leaves every ref value
            // as passed in.
            ToCAD.SelectionSet sset = (ToCAD.SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(12492), "");
            int count = GetSelectionCount(sset);
            for (int i = 0; i < count; ++i)
            {
                // Any exception while handling one entity is caught and ignored, so that entity
                // keeps whatever partial assignments were already made and the loop moves on.
                try
                {
                    // currentEntity is a member shared with the class, so after the call it still
                    // refers to the last entity read.
                    currentEntity = (ToCAD.Entity)GetSelectionItem(sset, i);
                    string strText = (string)TrimString(GetTextString(currentEntity));//获取对象文本内容
                    bool found = false;
                    Match match;

                    string aa = LookupStrings.ResourceStrings.pADXAEF8bD(12504);
                    if (RegexIsMatch(strText, aa))
                    {
                        match = (Match)RegexMatch(strText, aa);
                        // Both this pattern and the next add to lianghao, one passing the existing
                        // value first and the other passing it second, so one text can contribute
                        // on each side.
                        lianghao = (string)ConcatStrings2(lianghao, GetCaptureValue(match));
                        found = true;
                    }

                    string ac = LookupStrings.ResourceStrings.pADXAEF8bD(12560);
                    if (RegexIsMatch(strText, ac))
                    {
                        match = (Match)RegexMatch(strText, ac);
                        lianghao = (string)ConcatStrings2(GetCaptureValue(match), lianghao);
                        found = true;
                    }

                    string pattern = LookupStrings.ResourceStrings.pADXAEF8bD(12576);
                    // This pattern is tried only when the text lacks a particular lookup
                    // substring; jiemian is then built from two named groups joined by a separator
                    // string.
                    if (!StringContains(strText, LookupStrings.ResourceStrings.pADXAEF8bD(12642)) && RegexIsMatch(strText, pattern))
                    {
                        match = (Match)RegexMatch(strText, pattern);
                        jiemian = (string)ConcatStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12648))),
                            LookupStrings.ResourceStrings.pADXAEF8bD(12654),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12660))));
                        found = true;
                    }

                    pattern = LookupStrings.ResourceStrings.pADXAEF8bD(12666);
                    if (RegexIsMatch(strText, pattern))
                    {
                        match = (Match)RegexMatch(strText, pattern);
                        // Group 1 of the match is parsed as an integer into sl, replacing any
                        // earlier value.
                        sl = ParseInt2(GetCaptureValue(GetGroupByIndex(GetMatchGroups(match), 1)));
                        found = true;
                    }

                    // The colour marks the entity as consumed, and continue skips the rebar
                    // patterns, so text matched above is never tested against them.
                    if (found)
                    {
                        SetEntityColor(currentEntity, color);
                        continue;
                    }

                    // The remaining patterns run on barText, the result of ComposeFileName with
                    // the four level marks, rather than on strText.
                    string barText = ComposeFileName(strText, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);

                    pattern = LookupStrings.ResourceStrings.pADXAEF8bD(12700);
                    if (RegexIsMatch(barText, pattern))
                    {
                        match = (Match)RegexMatch(barText, pattern);
                        gujin = (string)ConcatFour(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12870))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12876))),
                            LookupStrings.ResourceStrings.pADXAEF8bD(12882),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12888))));
                        // The extra part is appended after a separator only when the checked named
                        // group captured something; the final named group at 81 is appended in
                        // every case.
                        if (IsNotEqualText(GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12894))), ""))
                        {
                            gujin = (string)ConcatStrings(gujin, LookupStrings.ResourceStrings.pADXAEF8bD(12900),
                                GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12906))));
                        }
                        gujin = (string)ConcatStrings2(gujin, GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12912))));
                        SetEntityColor(currentEntity, color);
                        continue;
                    }

                    pattern = LookupStrings.ResourceStrings.pADXAEF8bD(12918);
                    if (RegexIsMatch(barText, pattern))
                    {
                        match = (Match)RegexMatch(barText, pattern);
                        string rebar = (string)ConcatFour(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(13080))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(13086))),
                            LookupStrings.ResourceStrings.pADXAEF8bD(13092),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(13098))));
                        if (IsNotEqualText(GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(13104))), ""))
                        {
                            rebar = (string)ConcatStrings(rebar, LookupStrings.ResourceStrings.pADXAEF8bD(13110),
                                GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(13116))));
                        }
                        // For example, if rebar parses to 12 and spj is still empty, spj takes
                        // rebar. If rebar parses to 8, or spj already holds a value, lagou takes
                        // it instead.
                        if (!(ParseFloatValue(rebar) > 10f) || !AreStringsEqual(spj, ""))
                        {
                            lagou = rebar;
                        }
                        else
                        {
                            spj = rebar;
                        }
                        SetEntityColor(currentEntity, color);
                        continue;
                    }

                    pattern = LookupStrings.ResourceStrings.pADXAEF8bD(13122);
                    if (RegexIsMatch(barText, pattern))
                    {
                        match = (Match)RegexMatch(barText, pattern);
                        // This assignment overwrites spj even if it was set earlier by another
                        // entity.
                        spj = (string)ConcatFour(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(13244))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(13250))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(13256))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(13262))));
                        SetEntityColor(currentEntity, color);
                        continue;
                    }

                    Regex regex = new Regex(LookupStrings.ResourceStrings.pADXAEF8bD(13268));
                    Match item = (Match)MatchWithRegex(regex, barText);
                    // Each successive match fills the first still-empty slot in the order mianjin,
                    // dijin, spj. For example, with all three empty, three matches fill them in
                    // that order. If mianjin was already set by an earlier entity, the first match
                    // goes to dijin. Matches beyond the empty slots are dropped.
                    while (IsGroupSuccess(item))
                    {
                        if (AreStringsEqual(mianjin, ""))
                        {
                            mianjin = (string)GetCaptureValue(item);
                        }
                        else if (AreStringsEqual(dijin, ""))
                        {
                            dijin = (string)GetCaptureValue(item);
                        }
                        else if (AreStringsEqual(spj, ""))
                        {
                            spj = (string)GetCaptureValue(item);
                        }
                        // Colouring happens per match, so an entity that reaches this point with
                        // no match keeps its colour.
                        SetEntityColor(currentEntity, color);
                        item = (Match)GetNextMatch(item);
                    }
                }
                catch
                {
                }
            }
        }
    }
}
