/*
 * Reads numbers and positions from selected drawing entities and rewrites their text.
 * ReadPointFromEntity picks a branch by the entity's object name. It takes a number from the
 * entity's text when that text matches a pattern, or from its measurement, and stores it in the
 * third slot of the entity's position. Replace walks a selection set, applies fixed or
 * caller-supplied substitutions to each item's text and reports progress in the given controls.
 * tiqushuxingwenzi passes each matching item's text or tag, layer, position, height and rotation
 * to DimensionText and then deletes the item. Replace and ReadPointFromEntity both write the
 * shared currentEntity field.
 */
using ToCAD;
using System.Windows.Forms;
using System.Text.RegularExpressions ;
using System.Data.Odbc;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using System.Xml.Xsl;//xml
using System.Xml;
using System.Management;
using System.Reflection.Emit;
using System.Runtime.CompilerServices;

namespace Publics
{
     public partial class Acad : Methods
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        private double[] ReadPointFromEntity(Entity e)
        {
            double[] Point = new double[3];
            // In the third and fourth branches k stays 0 when the text is empty or fails its
            // pattern, so Point[2] becomes 0 there.
            double k = 0;
            string text;
            Match ma;
            if (AreStringsEqual(GetObjectName(e), LookupStrings.ResourceStrings.pADXAEF8bD(9354)))
            {
                text = (string)GetTextOverride(e);
                // A non-empty override that matches the pattern wins; otherwise the measured value
                // is used, so an override the pattern rejects is ignored.
                if (IsNotEqualText(text, "") && RegexIsMatch(text, LookupStrings.ResourceStrings.pADXAEF8bD(9398)))
                {
                    k = ParseDouble(text);
                }
                else
                {
                    k = GetMeasurement(e);
                }
                Point = (double[])GetTextPosition(e);
            }
            else if (AreStringsEqual(GetObjectName(e), LookupStrings.ResourceStrings.pADXAEF8bD(9418)))
            {
                text = (string)GetTextOverride(e);
                if (IsNotEqualText(text, "") && RegexIsMatch(text, LookupStrings.ResourceStrings.pADXAEF8bD(9462)))
                {
                    k = ParseDouble(text);
                }
                else
                {
                    k = GetMeasurement(e);
                }
                Point = (double[])GetTextPosition(e);
            }
            else if (AreStringsEqual(GetObjectName(e), LookupStrings.ResourceStrings.pADXAEF8bD(9482)))
            {
                // Stores e in the shared currentEntity field, so after this branch other code
                // reading that field sees this entity.
                currentEntity = e;
                text = (string)TrimString(GetTextString(currentEntity));
                if (IsNotEqualText(text, "") && RegexIsMatch(text, LookupStrings.ResourceStrings.pADXAEF8bD(9502)))
                {
                    k = ParseDouble(text);
                }
                Point = (double[])GetInsertionPoint(currentEntity);
            }
            else if (AreStringsEqual(GetObjectName(e), LookupStrings.ResourceStrings.pADXAEF8bD(9522)))
            {
                text = (string)GetTextString(e);
                if (IsNotEqualText(text, "") && RegexIsMatch(text, LookupStrings.ResourceStrings.pADXAEF8bD(9544)))
                {
                    // Only the value GetCaptureValue takes from the match is parsed, not the whole
                    // text.
                    ma = (Match)RegexMatch(text, LookupStrings.ResourceStrings.pADXAEF8bD(9574));
                    k = ParseDouble(GetCaptureValue(ma));
                }
                Point = (double[])GetInsertionPoint(e);
            }
            // Overwrites whatever Z the position had; for example, a position (10, 20, 0) with k =
            // 3.5 returns (10, 20, 3.5).
            Point[2] = k;
            return Point;
        }      
   
        /// 替换字段，替换区域内字段
        /// <summary>
        /// 替换字段
        /// </summary>
        /// <param name="M">原4个替换规则数组</param>
        /// <param name="progressBar1">进度条</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Replace(string[] M,ProgressBar progressBar1,TextBox textBox2,System.Windows.Forms.Label label3,string[]arr=null)
        {
            // The empty catch around the whole body means any failure stops the remaining items
            // silently, with the progress bar left where it was.
            SelectionSet ss;
            string[] strs1, vs;
            int i, f, j;
            try
            {
                // If this check returns false, nothing is selected and the progress bar is not
                // touched.
                if (!TextTypy("填写替换字段", 0.8f))
                {
                    return;
                }
                TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(9614));
                ss = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(9626), "");
                SetProgressMaximum(progressBar1, GetSelectionCount(ss));
                SetProgressValue(progressBar1, 0);
                SetControlVisible(progressBar1, true);
                // The progress bar is laid over textBox2, taking its location and size.
                SetControlLocation(progressBar1, GetControlLocation(textBox2));
                SetControlSize(progressBar1, GetControlSize(textBox2));
                // arr entries map to these four strings by index, so the pieces in arr[f] are
                // replaced with vs[f]; an index past three throws and ends the loop through the
                // catch.
                vs = new string[4];
                vs[0] = LookupStrings.ResourceStrings.pADXAEF8bD(9638);
                vs[1] = LookupStrings.ResourceStrings.pADXAEF8bD(9652);
                vs[2] = LookupStrings.ResourceStrings.pADXAEF8bD(9666);
                vs[3] = LookupStrings.ResourceStrings.pADXAEF8bD(9680);
                for (i = 0; i < GetSelectionCount(ss); i++)
                {
                    currentEntity = (Entity)GetSelectionItem(ss, i);
                    if (arr == null)
                    {
                        // Each rule re-reads the current text, so later rules act on the output of
                        // earlier ones; an empty rule is skipped.
                        if (IsNotEqualText(M[0], ""))
                        {
                            SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), M[0], LookupStrings.ResourceStrings.pADXAEF8bD(9708)));
                        }
                        if (IsNotEqualText(M[1], ""))
                        {
                            SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), M[1], LookupStrings.ResourceStrings.pADXAEF8bD(9722)));
                        }
                        if (IsNotEqualText(M[2], ""))
                        {
                            SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), M[2], LookupStrings.ResourceStrings.pADXAEF8bD(9736)));
                        }
                        if (IsNotEqualText(M[3], ""))
                        {
                            SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), M[3], LookupStrings.ResourceStrings.pADXAEF8bD(9750)));
                        }
                    }
                    else
                    {
                        for (f = 0; f < arr.Length; f++)
                        {
                            // Each arr entry is a ';'-separated list of pieces; every piece found
                            // in the text is replaced, and the item's style name is set as well.
                            strs1 = (string[])SplitString(arr[f], new char[] { ';' });  //文本对象中符号
                            for (j = 0; j < strs1.Length; j++)
                            {
                                if (StringContains(GetTextString(currentEntity), strs1[j]))
                                {
                                    SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), strs1[j], vs[f]));
                                    SetStyleName(currentEntity, LookupStrings.ResourceStrings.pADXAEF8bD(9694));
                                }
                            }
                        }
                    }
                    // Progress uses the zero-based index while the label shows i + 1; with 10
                    // items the last pass sets progress to 9 and the label to item 10.
                    SetProgressValue(progressBar1, i);
                    SetControlText2(label3, ConcatThree2("正在替换第", i + 1, "个字段"));
                }
            }
            catch { }

        }

        /// <summary>
        /// 提取属性是某字符的文本
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void tiqushuxingwenzi()
        {
            SelectionSet ss;
            // Only items whose object name matches the looked-up name are handled; each has its
            // own try, so a failing item is skipped and the rest continue.
            ss = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(9788), "");
            for (int k = 0; k < GetSelectionCount(ss); k++)
            {
                if (!AreStringsEqual(GetObjectName(GetSelectionItem(ss, k)), LookupStrings.ResourceStrings.pADXAEF8bD(9804)))
                {
                    continue;
                }
                try
                {
                    ToCAD.Entity e = (ToCAD.Entity)GetSelectionItem(ss, k);
                    string b = (string)GetTextString(e);
                    // An empty text string falls back to the tag string.
                    if (AreStringsEqual(b, ""))
                    {
                        b = (string)GetTagString(e);
                    }
                    DimensionText((string)GetEntityLayer(e), b, (double[])GetInsertionPoint(e), (float)GetEntityHeight(e), GetRotation(e));
                    // The style is applied to currentEntity, not to e, so it lands on whatever
                    // that shared field holds after DimensionText.
                    SetStyleName(currentEntity, GetStyleName(e));
                    // The original is deleted only after DimensionText and the style step succeed;
                    // an exception before this line keeps it.
                    DeleteEntity(GetSelectionItem(ss, k));
                }
                catch
                {
                }
            }
        }
    }
  
}
