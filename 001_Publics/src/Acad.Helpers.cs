/*
 * Adjusts selected CAD text alignments and pulls numbers and name parts out of text using regex
 * patterns read from resource strings. It also offsets points by an angle and sets up static sound
 * state. A long list of thin wrappers casts object arguments to the CAD, speech, sound, file and
 * string types and forwards the call. The selection routine stores each entity in the shared
 * currentEntity field while the alignment helpers read it. Any wrapper given an argument of the
 * wrong runtime type throws InvalidCastException at its cast.
 */
using System;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Speech.Synthesis;

namespace Publics
{
    #region CAD程序

    /// <summary>
    ///  CAD的最新版本。 涉及CAD常用程序。
    /// </summary>
    public partial class Acad : Methods
    {
        /// <summary>
        /// 修改选择文字的对齐方式：左下改为左，右下改为右。
        /// </summary>
        public string[] ModifyTextAlignment()
        {
            // The selection set must be obtained before counting, and TryPlay runs once before the
            // loop, not once per entity.
            ToCAD.SelectionSet vced = (ToCAD.SelectionSet)LookupValue(LookupStrings.ResourceStrings.GetString(17764), "");
            TryPlay(LookupStrings.ResourceStrings.GetString(17776));
            int vizongshu = GetSelectionCount(vced);
            string[] strs = new string[vizongshu];
            for (int vishunxu = 0; vishunxu < vizongshu; vishunxu++)
            {
                currentEntity = (ToCAD.Entity)GetSelectionItem(vced, vishunxu);
                // Only bottom-left and bottom-right are remapped, each to the matching baseline
                // side. Every other alignment is left unchanged.
                if (GetAlignment(currentEntity) == ToCAD.Entity.acAlignment.acAlignmentBottomLeft)
                {
                    SetAlignment(currentEntity, ToCAD.Entity.acAlignment.acAlignmentLeft);
                }
                else if (GetAlignment(currentEntity) == ToCAD.Entity.acAlignment.acAlignmentBottomRight)
                {
                    SetAlignment(currentEntity, ToCAD.Entity.acAlignment.acAlignmentRight);
                }
            }
            return strs;
        }

        /// <summary>
        /// 将数字调整为分模数的倍数。
        /// </summary>
        public static int RoundToMultiple(double Number, int J)
        {
            // Number is a double, so the division is done in floating point. The 0.05 is added to
            // the quotient before RoundValue, then the result is scaled back by J and truncated to
            // int.
            return (int)(RoundValue(Number / J + 0.05) * J);
        }

        /// <summary>
        /// 获取文字中数字。
        /// </summary>
        private int ParseLeadingInt(string vStr)
        {
            int vRet = 0;
            // Null is tested first, so no later call ever sees null. Null, empty or non-matching
            // text all return 0.
            if (vStr == null || !IsNotEqualText(vStr, "") || !RegexIsMatch(vStr, LookupStrings.ResourceStrings.GetString(17788)))
            {
                return vRet;
            }
            Match match = (Match)RegexMatch(vStr, LookupStrings.ResourceStrings.GetString(17826));
            vStr = (string)GetCaptureValue(match);
            // If the captured text lacks the resource marker it is parsed as an integer. Otherwise
            // it is parsed as a float and passed through RoundToMultiple with J of 1, which
            // converts it to an int.
            if (!StringContains(vStr, LookupStrings.ResourceStrings.GetString(17856)))
            {
                vRet = ParseInt2(vStr);
            }
            else
            {
                vRet = RoundToMultiple(ParseFloat(vStr), 1);
            }
            return vRet;
        }

        /// <summary>
        /// 获取文字中的匹配内容。
        /// </summary>
        private string ExtractMatchText(string vStr)
        {
            // The pattern is compiled anew on every call.
            Regex regex = new Regex(LookupStrings.ResourceStrings.GetString(17862));
            return (string)GetCaptureValue(MatchWithRegex(regex, vStr));
        }

        /// <summary>
        /// 取文字中的数字。
        /// </summary>
        private float ParseFloatValue(string s)
        {
            string strV = LookupStrings.ResourceStrings.GetString(17882);
            Match match = (Match)RegexMatch(s, strV);
            // Group index 2 is read from the match without a prior success check.
            return ParseFloat(GetCaptureValue(GetGroupByIndex(GetMatchGroups(match), 2)));
        }

        /// <summary>
        /// 按模式提取文字中的各部分并重新组合，不匹配时返回原文字。
        /// </summary>
        private static string ExtractFontFamily(object vStr)
        {
            // vStr must be a string or null, because the cast runs before any matching. On no
            // match this original text is returned.
            string left = (string)vStr;
            string pattern = LookupStrings.ResourceStrings.GetString(17928);
            if (RegexIsMatch(vStr, pattern))
            {
                Match match3 = (Match)RegexMatch(vStr, pattern);
                // The second and third named groups are joined by a fixed resource separator, and
                // the first group is placed directly before the second.
                left = (string)ConcatFour(
                    GetCaptureValue(GetGroupByName(GetMatchGroups(match3), LookupStrings.ResourceStrings.GetString(18084))),
                    GetCaptureValue(GetGroupByName(GetMatchGroups(match3), LookupStrings.ResourceStrings.GetString(18090))),
                    LookupStrings.ResourceStrings.GetString(18096),
                    GetCaptureValue(GetGroupByName(GetMatchGroups(match3), LookupStrings.ResourceStrings.GetString(18102))));
            }
            return left;
        }

        /// <summary>
        /// 按模式解析文字中的数字，均不匹配时返回 2。
        /// </summary>
        private int ParseNumberSequence(string vStr)
        {
            // The default of 2 is returned when neither pattern matches.
            int left = 2;
            string str = LookupStrings.ResourceStrings.GetString(18108);
            if (RegexIsMatch(vStr, str))
            {
                Match match = (Match)RegexMatch(vStr, str);
                // The first pattern takes priority, and its named group is parsed directly as an
                // integer.
                left = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.GetString(18180))));
            }
            else
            {
                str = LookupStrings.ResourceStrings.GetString(18186);
                if (RegexIsMatch(vStr, str))
                {
                    Match match = (Match)RegexMatch(vStr, str);
                    // The second pattern's whole capture is summed group by group, rather than
                    // parsed once.
                    left = SumNumbersInText((string)GetCaptureValue(match));
                }
            }
            return left;
        }

        /// <summary>
        /// 提取汉字中数字之和。
        /// </summary>
        private int SumNumbersInText(string vStr)
        {
            int left = 0;
            Regex regex = new Regex(LookupStrings.ResourceStrings.GetString(18302));
            Match match = (Match)MatchWithRegex(regex, vStr);
            // Each successive match adds its named group, and text with no matches yields 0.
            while (IsGroupSuccess(match))
            {
                left += ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.GetString(18388))));
                match = (Match)GetNextMatch(match);
            }
            return left;
        }

        /// <summary>
        /// 按角度将点偏移两个距离。
        /// </summary>
        private double[] OffsetPointByAngle(double[] P, double ang, double Len1, double Len2)
        {
            // A new three-element array is returned, so its z component stays 0 whatever P holds.
            double[] result = new double[3];
            // These are exact comparisons with π/2 and 3π/2, which run before the angle is
            // reduced. For π/2 the offset is (−Len1, −Len2), and for 3π/2 it is the opposite sign.
            if (ang == 1.5707963267948966)
            {
                result[0] = P[0] - Len1;
                result[1] = P[1] - Len2;
            }
            else if (ang == 4.71238898038469)
            {
                result[0] = P[0] + Len1;
                result[1] = P[1] + Len2;
            }
            else
            {
                // Other angles are folded by π, so ang and ang+π give the same offset. The code
                // assumes ang lies in [0, 2π).
                if (ang >= Math.PI)
                {
                    ang -= Math.PI;
                }
                if (ang < 1.5707963267948966)
                {
                    result[0] = P[0] - Len1 * Sine(ang) - Len2 * Cosine(ang);
                    result[1] = P[1] + Len1 * Cosine(ang) - Len2 * Sine(ang);
                }
                else
                {
                    // Angles in (π/2, π) are mirrored to π−ang, and the signs on the Len1 x term
                    // and the Len2 y term flip to match.
                    ang = Math.PI - ang;
                    result[0] = P[0] + Len1 * Sine(ang) - Len2 * Cosine(ang);
                    result[1] = P[1] + Len1 * Cosine(ang) + Len2 * Sine(ang);
                }
            }
            return result;
        }

        /// <summary>
        /// The static constructor has already run by this point, so the first instance causes
        /// InvokeSharedRoutine to run a second time.
        /// </summary>
        public Acad()
        {
            InvokeSharedRoutine();
        }

        /// <summary>
        /// This runs once per application domain before first use of Acad. It calls the secondary
        /// routine before the shared one, then creates the alertSound player.
        /// </summary>
        static Acad()
        {
            InvokeSecondaryRoutine();
            InvokeSharedRoutine();
            alertSound = new System.Media.SoundPlayer();
        }

        internal static bool ConnectApp(bool e, bool l)
        {
            return ToCAD.Apption.Connect(e, l);
        }

        internal static void MinimizeWindow()
        {
            ToCAD.Apption.MinWindow();
        }

        internal static void MaximizeWindow()
        {
            ToCAD.Apption.MaxWindow();
        }

        internal static object SpeakTextAsync(object e, object l)
        {
            // This returns the Prompt that SpeakAsync creates, boxed as object.
            return ((SpeechSynthesizer)e).SpeakAsync((string)l);
        }

        internal static bool IsValidObject(object e)
        {
            return TryPlayConfigSound(e);
        }

        internal static bool IsNotEqualText(object e, object l)
        {
            // Strings are compared by value, so null and the empty string are unequal.
            return (string)e != (string)l;
        }

        internal static void CancelAllSpeech(object e)
        {
            ((SpeechSynthesizer)e).SpeakAsyncCancelAll();
        }

        internal static object ConcatStrings(object e, object l, object n)
        {
            // string.Concat treats null arguments as empty strings.
            return string.Concat((string)e, (string)l, (string)n);
        }

        internal static bool FileExists2(object e)
        {
            // File.Exists returns false for null or invalid paths instead of throwing.
            return System.IO.File.Exists((string)e);
        }

        internal static void SetSoundLocation(object e, object l)
        {
            ((System.Media.SoundPlayer)e).SoundLocation = (string)l;
        }

        internal static void LoadSoundAsync(object e)
        {
            ((System.Media.SoundPlayer)e).LoadAsync();
        }

        /// <summary>
        /// SoundPlayer.Play loads the file itself if it is not yet loaded and plays it on a new
        /// thread.
        /// </summary>
        internal static void PlaySound(object e)
        {
            ((System.Media.SoundPlayer)e).Play();
        }

        internal static void SelectEntitiesOnScreen(object e)
        {
            ((ToCAD.SelectionSet)e).SelectOnScreen();
        }

        /// <summary>
        /// l and n are passed as the filter type codes and filter values, in that order.
        /// </summary>
        internal static void SelectEntitiesFiltered(object e, object l, object n)
        {
            ((ToCAD.SelectionSet)e).SelectOnScreen((short[])l, (object[])n);
        }

        internal static double AbsoluteValue(double e)
        {
            return Math.Abs(e);
        }

        internal static double AngleBetweenVectors(object e, object l)
        {
            return ToCAD.Utility.AngleFromXAxis((double[])e, (double[])l);
        }

        internal static int GetIntegerValue(object e)
        {
            return ToCAD.Utility.GetInteger((string)e);
        }

        internal static object GetStringValue(bool e, object l)
        {
            return ToCAD.Utility.GetString(e, (string)l);
        }

        internal static bool AreStringsEqual(object e, object l)
        {
            return (string)e == (string)l;
        }

        internal static object GetEntityByName(object e)
        {
            return ToCAD.Utility.GetEntity((string)e);
        }

        internal static object AddTextStyle(object e)
        {
            return ToCAD.Document.AddTextStyle((string)e);
        }

        internal static void SetFont(object e, ToCAD.FontType l)
        {
            ((ToCAD.TextStyle)e).Font = l;
        }

        internal static void SetFontFile(object e, object l)
        {
            ((ToCAD.TextStyle)e).FontFile = (string)l;
        }

        internal static void SetBigFontFile(object e, object l)
        {
            ((ToCAD.TextStyle)e).BigFontFile = (string)l;
        }

        internal static DialogResult ShowMessage2(object e, object l, MessageBoxButtons n, MessageBoxIcon o)
        {
            // The result is the DialogResult of the button the user pressed.
            return MessageBox.Show((string)e, (string)l, n, o);
        }

        internal static void SetTextWidth(object e, double l)
        {
            ((ToCAD.TextStyle)e).Width = l;
        }

        internal static void SetActiveTextStyle(object e)
        {
            ToCAD.Document.ActiveTextStyle((string)e);
        }

        internal static object ReplaceText2(object e, object l, object n)
        {
            // string.Replace throws when l is null or empty, and when e itself is null.
            return ((string)e).Replace((string)l, (string)n);
        }

        internal static object AddLayer2(object e)
        {
            return ToCAD.Layers.Add((string)e);
        }

        internal static void SetLayerColor(object e, int l)
        {
            ((ToCAD.Layer)e).Color = l;
        }
    }
    #endregion
}
