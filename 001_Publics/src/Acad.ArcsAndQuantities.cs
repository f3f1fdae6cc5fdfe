/*
 * Two CAD routines turn a user's selection into a list or a table. PickArcLength asks for arcs and
 * recolours each one. It reads every arc's geometry into a DataTable and orders the rows along the
 * dominant direction of the first arc's chord. It then writes a numbered length label on each arc
 * and returns the rounded lengths in that same order. QuantityStatistics reads the first word of
 * each selected object's text and splits it with a regex. It then sorts the rows so that equal
 * names sit together and folds those duplicates into one row each. The methods pass the current
 * object through the shared auxiliaryEntity and currentEntity fields.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text.RegularExpressions;
using ToCAD;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace Publics
{
    /// <summary>
    /// CAD操作的封装类
    /// </summary>
    public partial class Acad : Methods
    {
        

        [System.Runtime.CompilerServices.MethodImpl(MethodImplOptions.NoInlining)]public List<int> PickArcLength(int zdkj, int ydkj, int color, int bzzg, string bhq, int bhh)
        {
            List<int> brr_bhs = null;
            brr_bhs = new List<int>();
            BoFang("请选择图中弧形段");
            SelectionSet SS = SelectWithFilter("Arc", "");
            // If nothing is selected, the caller gets an empty list, not null.
            int count = SS.Count;
            if (count > 0)
            {
                BoFang("正在执行");
                // Only the first arc's start-to-end chord sets the sort column and the label angle
                // used for every arc.
                auxiliaryEntity = SS[0];
                AddLayer("标记弧形",5);
                double[] Pt1 = auxiliaryEntity.StartPoint;
                double[] Pt2 = auxiliaryEntity.EndPoint;


                //求弧形水平倾角
                double 水平倾角 = Utility.AngleFromXAxis(Pt1, Pt2);

                double 判断地方 = 水平倾角;
                // Folds the chord angle into [0, π/2]. For example, 5π/6 stays as it is at this
                // step, then becomes π/6 on the next line, so rows are ordered by start_Y.
                if (判断地方 > Math.PI) 判断地方 = 判断地方 - Math.PI;
                if (判断地方 > Math.PI / 2) 判断地方 = Math.PI - 判断地方;

                string 排序方式 = "start_Y ";

                if (判断地方 > Math.PI / 4)
                {
                    排序方式 = "start_X ";
                }
                // Flips angles in (π/2, 3π/2) by half a turn, so 2π/3 becomes −π/3. Angles from
                // 3π/2 upward are left unchanged.
                if (水平倾角 > Math.PI / 2 && 水平倾角 < Math.PI * 3 / 2)
                    水平倾角 = 水平倾角 - Math.PI;
                DataTable list = new DataTable();
                list.Columns.Add("start_X", typeof(double));
                list.Columns.Add("start_Y", typeof(double));
                list.Columns.Add("end_X", typeof(double));
                list.Columns.Add("end_Y", typeof(double));
                list.Columns.Add("弧长", typeof(int));
                list.Columns.Add("半径", typeof(double));
                list.Columns.Add("圆心X", typeof(double));
                list.Columns.Add("圆心Y", typeof(double));

                for (int i = 0; i < count; i++)
                {
                    auxiliaryEntity = SS[i];
                    DataRow dr = list.NewRow();
                    dr["start_X"] = auxiliaryEntity.StartPoint[0];
                    dr["start_Y"] = auxiliaryEntity.StartPoint[1];
                    dr["end_X"] = auxiliaryEntity.EndPoint[0];
                    dr["end_Y"] = auxiliaryEntity.EndPoint[1];
                    // The net length (arc length minus both zdkj and ydkj) goes through
                    // RoundToMultiple with 10. The result is stored in an int column, and that
                    // value is also what the label shows.
                    dr["弧长"] = RoundToMultiple(auxiliaryEntity.ArcLength - zdkj - ydkj, 10);
                    dr["半径"] = auxiliaryEntity.Radius;
                    dr["圆心X"] = auxiliaryEntity.Center[0];
                    dr["圆心Y"] = auxiliaryEntity.Center[1];
                    list.Rows.Add(dr);
                    auxiliaryEntity.Color = color;
                }
                // The trailing space in the sort key is needed so the concatenation reads "start_Y
                // DESC". Rows are ordered by start-point coordinate, largest first.
                list.DefaultView.Sort = 排序方式 + "DESC";
                // ToTable copies the rows in sorted order, which is what the label numbering below
                // relies on.
                DataTable dt = list.DefaultView.ToTable();
                double[] MidPoint = new double[3];
                for (int i = 0; i < dt.Rows.Count; i++)
                {
                    // Columns 0–3 are the start and end coordinates, so this takes the midpoint of
                    // the chord.
                    MidPoint[0] = ((double)dt.Rows[i][0] + (double)dt.Rows[i][2]) / 2;
                    MidPoint[1] = ((double)dt.Rows[i][1] + (double)dt.Rows[i][3]) / 2;
                    double Radius2 = (double)dt.Rows[i][5];
                    double[] ct = new double[] { (double)dt.Rows[i][6], (double)dt.Rows[i][7], 0 };
                    double angle = Utility.AngleFromXAxis(MidPoint, ct);

                    // The angle points from the chord midpoint to the centre, so stepping one
                    // radius back from the centre lands on the circle on the chord side. For an
                    // arc under half a circle, that is the middle of the arc.
                    double[] MidPoint2 = new double[]{ct[0] - Math.Cos(angle) * Radius2,ct[1] - Math.Sin(angle) * Radius2,0};
                    // The label reads bhq, then bhh plus the row index, then the length. For
                    // example, bhq "A", bhh 1, i 0 and length 1230 give "A1_1230". It is drawn
                    // with height bzzg at the folded chord angle.
                    DimensionText("", bhq + (bhh+i) + "_" + dt.Rows[i][4].ToString(),MidPoint2,bzzg,水平倾角);
                    brr_bhs.Add(Int32.Parse(dt.Rows[i][4].ToString()));
                }
            }
            return brr_bhs;
        }

        /// <summary>
        /// 检索所选对象的文字并进行数量的统计
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(MethodImplOptions.NoInlining)]public DataTable QuantityStatistics()
        {
            //数量统计结果
            DataTable brr_fssltj = new DataTable();
            brr_fssltj.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(6402), typeof(string));
            brr_fssltj.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(6414), typeof(double));
            brr_fssltj.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(6428), typeof(double));
            brr_fssltj.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(6442), typeof(string));
            brr_fssltj.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(6452), typeof(int));
            brr_fssltj.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(6462), typeof(int));

            //用户输入的筛选文字
            string filter = "";
            TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(6472));
            SelectionSet SSs = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(6492), "");
            // A null selection returns the empty six-column table.
            if (SSs == null)
            {
                return brr_fssltj;
            }
            int count = SSs.Count;
            if (count > 0)
            {
                // The filter is asked for only when something is selected. With an empty filter,
                // every object is kept.
                filter = PromptInputString(LookupStrings.ResourceStrings.pADXAEF8bD(6504), "");
            }

            for (int i = 0; i < count; i++)
            {
                currentEntity = SSs[i];
                string text = ((string)GetTextString(currentEntity)).Trim();
                // Split always returns at least one element, so words[0] exists even for empty
                // text.
                string[] words = text.Split(new char[] { ' ' });
                if (!words[0].Contains(filter) && filter != "")
                {
                    continue;
                }
                DataRow brr_sltjl = brr_fssltj.NewRow();
                brr_sltjl[LookupStrings.ResourceStrings.pADXAEF8bD(6566)] = words[0].Trim();
                double[] insertionPoint = (double[])GetInsertionPoint(currentEntity);
                brr_sltjl[LookupStrings.ResourceStrings.pADXAEF8bD(6578)] = insertionPoint[0];
                brr_sltjl[LookupStrings.ResourceStrings.pADXAEF8bD(6592)] = insertionPoint[1];
                string pattern = LookupStrings.ResourceStrings.pADXAEF8bD(6606);
                Match _jgys = Regex.Match(words[0], pattern);
                brr_sltjl[LookupStrings.ResourceStrings.pADXAEF8bD(6722)] = _jgys.Groups[1].Value;
                if (!IsEmptyString(_jgys.Groups[2].Value))
                {
                    brr_sltjl[LookupStrings.ResourceStrings.pADXAEF8bD(6732)] = _jgys.Groups[2].Value;
                }
                else
                {
                    // When the second regex group is empty, the fifth column (int) is set to 0.
                    brr_sltjl[4] = 0;
                }
                // Each object starts as one occurrence in the sixth column before merging.
                brr_sltjl[LookupStrings.ResourceStrings.pADXAEF8bD(6742)] = 1;
                brr_fssltj.Rows.Add(brr_sltjl);
            }

            // Merging below compares only neighbouring rows in the first column, so equal names
            // must be adjacent after this sort.
            brr_fssltj.DefaultView.Sort = LookupStrings.ResourceStrings.pADXAEF8bD(6752);
            DataTable resulttb = brr_fssltj.DefaultView.ToTable();

            //合并相同名称的行并累计数量
            int sameCount = 0;
            // The loop walks backwards, so RemoveAt(i) never shifts a row that is still to be
            // visited. Row 0 is handled only as the i − 1 partner.
            for (int i = resulttb.Rows.Count - 1; i > 0; i--)
            {
                if (resulttb.Rows[i][0].ToString() == resulttb.Rows[i - 1][0].ToString())
                {
                    // The merged row takes the removed row's sixth-column value plus one, written
                    // to the column that the lookup names.
                    sameCount = (int)resulttb.Rows[i][5];
                    resulttb.Rows[i - 1][LookupStrings.ResourceStrings.pADXAEF8bD(6812)] = sameCount + 1;
                    resulttb.Rows.RemoveAt(i);
                }
            }

            // The merged rows are sorted again with a different key before they are returned.
            resulttb.DefaultView.Sort = LookupStrings.ResourceStrings.pADXAEF8bD(6822);
            brr_fssltj = resulttb.DefaultView.ToTable();
            return brr_fssltj;
        }

    }
}
