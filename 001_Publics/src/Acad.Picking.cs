/*
 * Interactive picking helpers on the drawing, used to gather layer names from selection sets, read
 * and recolor picked text, turn picked reinforcement text into a normalized string, pick points,
 * and measure between two picked points. The text pickers store each picked entity in the shared
 * currentEntity field, and both reinforcement pickers build on the single-entity PickText, falling
 * back to PromptInputString when picking yields nothing. After each pick, TryPlay is called with a
 * prompt resource or an empty string.
 */
using DLL.Exam.Properties;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using ToCAD;
namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// X：名称
        /// </summary>
        /// <param name="entity">实体名称</param>
        /// <param name="original">原实体名称</param>
        /// <returns>图层名列表</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string[] GetLayerName(string entity, string original)
        {
            // Stays null, so callers get null rather than an empty array when the selection is
            // missing or holds no entities.
            string[] filter = null;
            SelectionSet ss = (SelectionSet)LookupValue(entity, "");
            int ssLen;
            if (ss != null) ssLen = ss.Count;
            else return filter;
            if (ssLen <= 0) return filter;
            // The HashSet merges the given names with the selection's layers and drops duplicates,
            // so each name appears once in the result.
            HashSet<string> arr = new HashSet<string>();
            // A null or empty original adds nothing; otherwise it is split on commas without
            // trimming, so "A" and " A" count as different names.
            if (!(original == "" || original == null))
            {
                string[] array1 = original.Split(',');
                for (int i = 0; i < array1.Length; i++) arr.Add(array1[i]);
            }
            for (int i = 0; i < ssLen; i++) arr.Add(ss[i].Layer.ToString());
            filter = new string[arr.Count];
            arr.CopyTo(filter);
            // Sorted with the default string comparer, e.g. original "B,A" plus selected layers A
            // and C gives {B, A, C} and returns [A, B, C].
            Array.Sort(filter);
            return filter;
        }
        /// <summary>
        /// X：名称
        /// </summary>
        /// <returns>图层名列表</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string[] GetLayerName()
        {
            string[] filter = null;
            // Same merge-and-sort as the overload above, but from a newly created selection set
            // and with no original list.
            SelectionSet ss = CreateSelectionSet();
            int ssLen = ss.Count;
            if (ssLen <= 0) return filter;
            HashSet<string> arr = new HashSet<string>();
            for (int i = 0; i < ssLen; i++) arr.Add(ss[i].Layer.ToString());
            filter = new string[arr.Count];
            arr.CopyTo(filter);
            Array.Sort(filter);
            return filter;
        }
        /// <summary>
        /// X：单击选择一个实体
        /// </summary>
        /// <param name="info">提示内容</param>
        /// <param name="sqhwzys">颜色</param>
        /// <returns>文本内容</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string PickText(string info, int sqhwzys = -1)
        {            
            string str;
            try
            {
                // Overwrites the shared currentEntity field, which keeps the last picked entity
                // after the method returns.
                currentEntity = (Entity)GetEntityByName(info);
                // A negative color, the default -1, leaves the entity's color unchanged; any other
                // value recolors it to mark it as picked.
                bool flag = sqhwzys < 0;                
                if (!flag)
                {
                    currentEntity.Color = sqhwzys;
                }
                TryPlay("");
                str = (currentEntity.TextString);
                return str;
            }
            catch
            {
                // Any failure, such as a cancelled pick or an entity without text, is caught here
                // and turns into an empty result.
                TryPlay(homeCustomization.TZJDDWSSB);
                str = "";
            }
            return str;
        }
        /// <summary>
        /// X: 循环选择实体
        /// </summary>
        /// <param name="color">刷新颜色</param>
        /// <returns>文本内容列表</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string[] PickText(int color)
        {
            // Takes a whole selection set from one prompt instead of a single pick.
            SelectionSet ss = (SelectionSet)LookupValue(DLL.Exam.Properties.homeCustomization.QJXZYXZFXST, "");
            TryPlay(homeCustomization.TZJDDWSSB);
            int ssLen = ss.Count;
            // One slot per selected entity in selection order; unlike the single pick, each text
            // is trimmed.
            string[] filter = new string[ssLen];
            for (int i = 0; i < ssLen; i++)
            {
                // After the loop currentEntity holds the last entity of the selection.
                this.currentEntity = ss[i];
                filter[i] = (currentEntity.TextString).Trim();
                this.currentEntity.Color = color;
            }
            return filter;
        }
        /// <summary>
        /// X：选择配筋信息
        /// </summary>
        /// <param name="info">提示信息</param>
        /// <param name="wzmpj">文字名配筋</param>
        /// <returns>配筋信息</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string PickReinforcingBars(string info, string wzmpj)
        {
            string str; string str2; string format;
            Match match;
            str = "";
            // GlobalSetup.SegmentCount is passed as the color, so the picked text is recolored
            // with that value.
            str2 = PickText(info, GlobalSetup.SegmentCount);
            // An empty result from a failed pick falls back to typed input, with wzmpj offered as
            // the default.
            if (string.IsNullOrEmpty(str2))
            {
                str = PromptInputString(string.Concat(homeCustomization.WZhPJGSBZQ, wzmpj), wzmpj);
                return str;
            }
            // The text is run through ComposeFileName with the four level marks before it is
            // tested against the pattern.
            str2 = ComposeFileName(str2, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
            format = homeCustomization.WZhPJGS;
            if (!Regex.IsMatch(str2, format))
            {
                // On a failed match this returns the empty string without prompting, unlike
                // PickWallReinforcingBars.
                return str;
            }
            match = Regex.Match(str2, format);
            // The result is the three group values joined with no separator.
            str = string.Concat(match.Groups[""].Value, match.Groups[""].Value, match.Groups[""].Value);
            return str;
        }
        /// <summary>
        /// X：选择墙-内外侧钢筋信息
        /// </summary>
        /// <param name="info">提示信息</param>
        /// <param name="wzmpj">名</param>
        /// <returns>返回钢筋信息</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string PickWallReinforcingBars(string info, string wzmpj)
        {
            string str;
            string str2;
            string pattern;
            Match match;
            str2 = "";
            str = PickText(info, GlobalSetup.SegmentCount);
            if (string.IsNullOrEmpty(str))
            {
                str2 = PromptInputString(string.Concat(homeCustomization.NQWZ, wzmpj), wzmpj);
                return str2;
            }
            str = ComposeFileName(str, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
            pattern = homeCustomization.WZhPJGS;
            // Only a matching text yields a value; otherwise str2 stays empty.
            if (Regex.IsMatch(str, pattern))
            {
                match = Regex.Match(str, pattern);
                str2 = string.Concat(match.Groups[""].Value, match.Groups[""].Value, "", match.Groups[""].Value);
            }
            // Prompts both when the match failed and when the joined groups came out empty.
            if (string.IsNullOrEmpty(str2))
            {
                str2 = PromptInputString(string.Concat(homeCustomization.NQWZ, wzmpj), wzmpj);
            }
            return str2;
        }
        /// <summary>
        /// X：单击选择一个点
        /// </summary>
        /// <param name="info">提示内容</param>
        /// <returns>点的坐标</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public double[] ClickSelectPoint(string info)
        {
            double[] coordinate = (double[])GetPointFromString(info);
            // Plays the prompt resource after every pick, whether or not a point was returned.
            TryPlay(DLL.Exam.Properties.homeCustomization.JDQXDYDDJ);
            return coordinate;
        }
        /// <summary>
        /// X：单击选择一个点
        /// </summary>
        /// <param name="pt">基础点</param>
        ///<param name="info">提示内容</param>        
        ///<returns>点的坐标</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public double[] ClickSelectPoint(double[] pt,string info)
        {
            double[] coordinate = (double[])GetPointWithPrompt(pt, info);
            TryPlay(homeCustomization.QXDYDDJ);
            // The empty-string TryPlay runs only when a point was actually returned.
            if (coordinate != null)
            {
                TryPlay("");
            }
            return coordinate;
        }
        /// <summary>
        /// X：单击测量长度
        /// </summary>
        /// <param name="info">提示内容</param>
        /// <param name="fzjb">角半真</param>        
        /// <returns>长度</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int MeasuringLength1(string info,bool fzjb)            
        {
            int pzjzn;
            double[] coordinate;
            double[] zbzb;
            double x;
            double y;
            coordinate = (double[])GetPointFromString(info);
            TryPlay(homeCustomization.QXDYDDJ);
            // The second point is prompted with the first as its base point.
            zbzb = (double[])GetPointWithPrompt(coordinate, "");
            TryPlay(homeCustomization.QXDYDDJ);
            // Only absolute X and Y differences are used, so the order of the two picks does not
            // matter.
            x = AbsoluteValue(coordinate[0] - zbzb[0]);
            y = AbsoluteValue(coordinate[1] - zbzb[1]);
            if (fzjb)
            {
                // True gives the straight-line distance, with 0.05 added inside the square root
                // before truncation: x=3, y=4 gives sqrt(25.05)≈5.005, so 5.
                pzjzn = (int)SquareRoot(x * x + (y * y) + 0.05);
            }
            else
            {
                // False gives the larger axis difference plus 0.05, truncated: x=2.96, y=1 gives
                // 3.01, so 3, while x=2.94 gives 2.99, so 2.
                pzjzn = (int)Math.Max(x + 0.05, y + 0.05);
            }
            return pzjzn;
        }
        /// <summary>
        /// X：单击测量长度
        /// </summary>
        /// <param name="info">输入信息</param>
        /// <param name="fzjb">正角半</param>
        /// <returns>长宽角半</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public double[] MeasuringLength(string info,bool fzjb)
        {
            double[] cdkj;
            double[] coordinate;
            double[] zbzb;
            double x;
            double y;
            // Layout is [0] length, [1] angle, [2] and [3] the first point's X and Y.
            cdkj = new double[4];
            coordinate = (double[])GetPointFromString(info);
            TryPlay(homeCustomization.QXDYDDJ);
            zbzb = (double[])GetPointWithPrompt(coordinate, "");
            TryPlay(homeCustomization.QXDYDDJ);
            x = AbsoluteValue(coordinate[0] - zbzb[0]);
            y = AbsoluteValue(coordinate[1] - zbzb[1]);
            if (fzjb)
            {  
                cdkj[0] = SquareRoot(x * x + (y * y));
                // Angle comes from AngleBetweenVectors over the two picked point arrays.
                cdkj[1] = AngleBetweenVectors(coordinate, zbzb);
            }
            else
            {
                cdkj[0] = Math.Max(x, y);
                // Returns 0 when the X difference dominates and 1.571 otherwise, so ties get
                // 1.571.
                cdkj[1] = x > y ? 0 : 1.571;
            }
            // The first picked point is returned, not the second.
            cdkj[2] = coordinate[0];
            cdkj[3] = coordinate[1];
            return cdkj;
        }

    }
}
