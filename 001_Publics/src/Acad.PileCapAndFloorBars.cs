/*
 * Collects pile-cap and floor-bar data from the drawing by prompting for selections. The two
 * pile-cap methods fill a fixed string array. The leading slots take text read from the first
 * selected entities, and the trailing slots take integer totals from further selections.
 * PickFloorReinforcingBars turns a picked annotation into a compact key, falling back to a lookup
 * table or user input. PickReinforcingBarsData flattens the stored extended data and coordinates
 * of the selected boundaries into one list. The methods overwrite the shared currentEntity and
 * polyLineEntity fields as they read.
 */
using System;
using System.Text.RegularExpressions;
using System.Collections;
using ToCAD;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Publics
{
    public partial class Acad : Methods
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string[] shiquchengtaishuju()
        {
            SelectionSet ssget = null; int i; int n;
            string stemp = null; //当前读取的钢筋文字
            Entity ent1 = null;
            string[] arrayTemp = null;
            int zs = 0; //合计
            // Five slots: the first loop can fill all five, but slots 3 and 4 are then replaced by
            // the two totals below.
            string[] Wtbjc = { "", "", "", "", "" };

            PromptMessage(":选择已经构建完成的平面钢筋图边界：");
            ssget = (SelectionSet)LookupValue("", "");
            n = ssget.Count;
            // At most five entities are read; with fewer selected, the remaining slots keep their
            // empty strings.
            for (i = 0; i < Math.Min(n, Wtbjc.Length); i++)
            {
                stemp = "";
                // Entities with a name have their whole text trimmed; others keep only the part
                // after the last ';', untrimmed, so a text "a;b;c" yields "c".
                if (ssget[i].ObjectName != "")
                {
                    currentEntity = ssget[i];
                    stemp = currentEntity.TextString.Trim();
                }
                else
                {
                    ent1 = ssget[i];
                    arrayTemp = ent1.TextString.Split(';');
                    stemp = arrayTemp[arrayTemp.Length - 1];
                }
                // Slot 0 is stored as read; only later slots go through ComposeFileName and then
                // ForwardValue.
                if (i > 0)
                {
                    stemp = ComposeFileName(stemp, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
                    stemp = (string)ForwardValue(stemp);
                }
                Wtbjc[i] = stemp;
            }

            PromptMessage("");
            ssget = (SelectionSet)LookupValue("", "");
            zs = 0;
            // Each entity's value is rounded on its own before being added, so the total is a sum
            // of rounded values; an empty selection gives 0.
            for (i = 0; i < ssget.Count; i++)
            {
                zs += (int)RoundValue(ReadEntityValue(ssget[i]));
            }
            Wtbjc[3] = zs.ToString();

            PromptMessage("");
            ssget = (SelectionSet)LookupValue("", "");
            zs = 0;
            for (i = 0; i < ssget.Count; i++)
            {
                zs += (int)RoundValue(ReadEntityValue(ssget[i]));
            }
            Wtbjc[4] = zs.ToString();

            return Wtbjc;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string[] shiquerzhuangchengtaishuju()
        {
            int i, n;
            int zs = 0; //合计

            // Nine slots: 0–5 hold texts from the first selection and 6–8 the three totals, so
            // here no text slot is overwritten.
            string[] Wtbjc = { "", "", "", "", "", "", "", "", "" };
            SelectionSet ssget = null;
            string stemp = null; //当前读取的钢筋文字
            Entity ent1 = null;
            string[] arrayTemp = null;

            PromptMessage(":选择已经构建完成的桩承台边界：");
            ssget = (SelectionSet)LookupValue("", "");
            n = ssget.Count;
            // Up to six entities fill slots 0–5; any further entities in the selection are
            // ignored.
            for (i = 0; i < Math.Min(n, 6); i++)
            {
                stemp = "";
                if (ssget[i].ObjectName != "")
                {
                    currentEntity = ssget[i];
                    stemp = currentEntity.TextString.Trim();
                }
                else
                {
                    ent1 = ssget[i];
                    arrayTemp = ent1.TextString.Split(';');
                    stemp = arrayTemp[arrayTemp.Length - 1];
                }
                if (i > 0)
                {
                    stemp = ComposeFileName(stemp, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
                    stemp = (string)ForwardValue(stemp);
                }
                Wtbjc[i] = stemp;
            }

            PromptMessage("");
            ssget = (SelectionSet)LookupValue("", "");
            zs = 0;
            for (i = 0; i < ssget.Count; i++)
            {
                zs += (int)RoundValue(ReadEntityValue(ssget[i]));
            }
            Wtbjc[6] = zs.ToString();

            PromptMessage("");
            ssget = (SelectionSet)LookupValue("", "");
            zs = 0;
            for (i = 0; i < ssget.Count; i++)
            {
                zs += (int)RoundValue(ReadEntityValue(ssget[i]));
            }
            Wtbjc[7] = zs.ToString();

            PromptMessage("");
            // Third total, for slot 8; each of the three selections is prompted for in turn and
            // summed the same way.
            ssget = (SelectionSet)LookupValue("", "");
            zs = 0;
            for (i = 0; i < ssget.Count; i++)
            {
                zs += (int)RoundValue(ReadEntityValue(ssget[i]));
            }
            Wtbjc[8] = zs.ToString();

            return Wtbjc;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string PickFloorReinforcingBars(string info, string wzmpj, System.Collections.Hashtable has_zdybh)
        {
            string wzslx = "";
            // The hashtable fallback below looks up the composed form assigned to Text next, not
            // this raw pick.
            string Text = PickText(info, GlobalSetup.SegmentCount);
            // Group 1 is the leading count, group 3 the digits after D and group 4 the digits after @. The greedy (.*) makes
            // the last D..@.. in the text the one matched.
            Regex oReg = new Regex(@"(\d+)?(.*)D(\d+)@(\d+)");//钢筋原位标注数量、间距提取正则
            bool flag;
            if (Text.Length > 0)
            {
                Text = ComposeFileName(Text, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
                flag = oReg.IsMatch(Text);
                if (flag)//获取钢筋规格，间距
                {
                    Match oMatch = oReg.Match(Text);
                    string mJ = oMatch.Groups[1].ToString();
                    // Digits after D, digits after @, a colon, then the leading count: a composed
                    // text of 2D12@150 gives "12150:2", and D10@200 without a count gives
                    // "10200:".
                    wzslx = oMatch.Groups[3].ToString() + oMatch.Groups[4] + ":" + mJ;
                }
            }
            else
            {
                // Nothing was picked, so the user is asked with wzmpj as default; the table lookup
                // below is then skipped because Text is empty.
                wzslx = PromptInputString("" + wzmpj + "尚未标注，请输入原位标注:", wzmpj);
            }
            // Reached with an empty result only when a non-empty text failed the pattern; texts of
            // one to five characters are looked up as custom names, and longer ones return "".
            if (wzslx == "" && Text.Length > 0 && Text.Length < 6)
            {
                try
                {
                    // A missing key makes the Hashtable indexer return null, so ToString throws
                    // and the catch asks the user instead; a stored null value ends the same way.
                    wzslx = has_zdybh[Text].ToString();
                }
                catch
                {
                    wzslx = PromptInputString("规格与有效名称不符" + wzmpj, wzmpj);
                }
            }
            return wzslx;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public ArrayList PickReinforcingBarsData(int color)//获取钢筋信息(钢筋数量，钢筋布置方式)
        {
            ArrayList tData = new ArrayList();//钢筋数据
            PromptMessage("");
            // Each selected boundary must carry XIAN_WZSZT extended data with at least six string
            // items; otherwise the indexing or the casts below throw.
            var p = (SelectionSet)LookupValue(">选择钢筋边界", ""); //选择钢筋外包边界
            for (int n = 0; n < p.Count; n++)
            {
                polyLineEntity = p[n];
                List<object> oList = polyLineEntity.GetXData("XIAN_WZSZT");//原位配筋信息(钢筋数量，钢筋布置方式)
                string[] pplcs = new string[6];//[0]"钢筋类型";[1]"钢筋基本属性";[2]"钢筋基本属性";[3]"钢筋数量";[4]"钢筋布置描述";[5]"标准规范及特殊要求"
                pplcs[0] = (string)oList[0];
                pplcs[1] = (string)oList[1];
                pplcs[2] = (string)oList[2];
                pplcs[3] = (string)oList[3];
                pplcs[4] = (string)oList[4];
                pplcs[5] = (string)oList[5];
                double[] data1 = (double[])GetCoordinates(polyLineEntity);
                // The boundary is recolored to the given color as it is read.
                SetEntityColor(polyLineEntity, color);

                ArrayList data = new ArrayList();
                data.AddRange(pplcs);
                data.AddRange(data1);
                // Records are appended flat with no separator: six strings, then that boundary's
                // coordinates, so a caller must know each coordinate count to split the list.
                tData.AddRange(data);
            }

            return tData;
        }
    }
}
