/*
 * Collects lengths, text values and areas from drawing entities that the user picks or selects,
 * and groups filtered text entities into tables for export. PickTool asks for an integer mode,
 * runs one of six branches, appends each result as a string to the returned list, and labels the
 * drawing using the text height bzzg. Liangbianhao_tongji keeps text whose first word passes a
 * prefix test, sorts it into one of two tables with identical columns by its rotation, and hands
 * the non-empty tables to ExportTableEntities, passing the id counter through each call. Both
 * methods leave the last processed entity in the instance fields currentEntity, PolylineEntity,
 * polyLineEntity or auxiliaryEntity.
 */
using System;
using System.Collections.Generic;

//引用命名空间
using ToCAD;
using Microsoft.Win32;
using System.Management;
using System.Threading;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Media;


using System.Windows;

using Microsoft.VisualBasic;
using System.Data;
using System.Speech;
namespace Publics
{
    public partial class Acad : Methods
    {
        // 获取图形长度  
        [MethodImpl(MethodImplOptions.NoInlining)]
        public List<string> PickTool(double hxxk, double bzzg)
        {
            // Results are added in the order they are processed; the list is returned even after
            // an exception, so callers may get a partial list.
            List<string> list = new List<string>();

            try
            {
                // The seven strings are spliced into the GetInteger prompt in the order 1 through
                // 6 and then 0.
                string[] names = new string[]
                {
                    LookupStrings.ResourceStrings.pADXAEF8bD(7370),
                    LookupStrings.ResourceStrings.pADXAEF8bD(7382),
                    LookupStrings.ResourceStrings.pADXAEF8bD(7398),
                    LookupStrings.ResourceStrings.pADXAEF8bD(7414),
                    LookupStrings.ResourceStrings.pADXAEF8bD(7430),
                    LookupStrings.ResourceStrings.pADXAEF8bD(7446),
                    LookupStrings.ResourceStrings.pADXAEF8bD(7466)
                };
                // The mode defaults to 1: if GetInteger throws, the empty catch keeps this value
                // and the text-collection branch runs.
                int jjbh = 1;
                try
                {
                    jjbh = ToCAD.Utility.GetInteger(LookupStrings.ResourceStrings.pADXAEF8bD(7478) + names[1]
                        + LookupStrings.ResourceStrings.pADXAEF8bD(7512) + names[2]
                        + LookupStrings.ResourceStrings.pADXAEF8bD(7518) + names[3]
                        + LookupStrings.ResourceStrings.pADXAEF8bD(7524) + names[4]
                        + LookupStrings.ResourceStrings.pADXAEF8bD(7530) + names[5]
                        + LookupStrings.ResourceStrings.pADXAEF8bD(7536) + names[6]
                        + LookupStrings.ResourceStrings.pADXAEF8bD(7542) + names[0]);
                }
                catch { }
                // The layer is added before any branch runs, so it is created even when the mode
                // matches no branch.
                this.AddLayer(LookupStrings.ResourceStrings.pADXAEF8bD(7548), 3);

                if (jjbh == 1)
                {
                    // In mode 1 every selected entity is read as text, and BoFang is called only
                    // when something was selected.
                    SelectionSet set = SelectWithFilter(LookupStrings.ResourceStrings.pADXAEF8bD(7566), "");

                    if (set.Count > 0)
                    {
                        BoFang(LookupStrings.ResourceStrings.pADXAEF8bD(7578));
                    }
                    for (int k = 0; k < set.Count; k++)
                    {
                        this.currentEntity = set[k];
                        // The trimmed TextString is stored as it is, with no numeric parsing.
                        list.Add(this.currentEntity.TextString.Trim());
                    }
                }

                else if (jjbh == 2)
                {
                    // In mode 2 the user picks up to 100 point pairs, and each pair gets its own
                    // result, label and line. The first exception, such as a failed pick, leaves
                    // the loop through break and keeps earlier results.
                    for (int i = 0; i < 100; i++)
                    {
                        try
                        {
                            double[] prompt1 = ToCAD.Utility.GetPoint(LookupStrings.ResourceStrings.pADXAEF8bD(7590));
                            // The second pick uses the first point as its base point and has an
                            // empty prompt.
                            double[] prompt2 = ToCAD.Utility.GetPoint(prompt1, "");
                            double dx = Math.Abs(prompt1[0] - prompt2[0]);
                            double dy = Math.Abs(prompt1[1] - prompt2[1]);
                            // Planar distance only. For picks at (0,0) and (30,40), dx=30 and
                            // dy=40, giving sqrt(900+1600)=50, which is then passed to
                            // RoundToMultiple with 5.
                            double number = RoundToMultiple(Math.Sqrt((dx * dx) + (dy * dy)), 5);
                            list.Add(number.ToString());
                            this.DrawLabelBetweenPoints(Convert.ToString(number), prompt1, prompt2, bzzg);
                            this.PolylineEntity = ToCAD.Document.AddLine(prompt1, prompt2);
                        }
                        catch
                        {
                            break;
                        }
                    }
                }

                else if (jjbh == 3)
                {
                    // In mode 3 the points form a chain; list2 stores them flattened as x,y,x,y so
                    // they can become polyline vertices later.
                    List<double> list2 = new List<double>();
                    double[] pt = null;
                    try
                    {
                        pt = ToCAD.Utility.GetPoint(LookupStrings.ResourceStrings.pADXAEF8bD(7612));
                        list2.Add(pt[0]);
                        list2.Add(pt[1]);
                        BoFang(LookupStrings.ResourceStrings.pADXAEF8bD(7634));
                        // Each pass measures from the previous point, so the labels show segment
                        // lengths, not a running total. An exception from any GetPoint jumps to
                        // the catch outside the loop, which ends the chain.
                        for (int k = 0; k < 100; k++)
                        {
                            double[] prompt2 = ToCAD.Utility.GetPoint(pt, LookupStrings.ResourceStrings.pADXAEF8bD(7646));
                            BoFang(LookupStrings.ResourceStrings.pADXAEF8bD(7668));
                            //计算坐标的数据
                            double dx = Math.Abs(pt[0] - prompt2[0]);
                            double dy = Math.Abs(pt[1] - prompt2[1]);
                            double number = RoundToMultiple(Math.Sqrt((dx * dx) + (dy * dy)), 5);
                            list.Add(number.ToString());
                            this.DrawLabelBetweenPoints(Convert.ToString(number), pt, prompt2, bzzg);

                            // Moving pt forward makes the next pick start from the point just
                            // chosen.
                            pt = prompt2;
                            //记录坐标集
                            list2.Add(pt[0]);
                            list2.Add(pt[1]);
                        }
                    }

                    catch
                    {

                    }

                    // More than three coordinates means at least two points. Picking A, B and C
                    // gives six values and a three-vertex polyline; a single point draws nothing.
                    if (list2.Count > 3)
                    {
                        double[] vertices = new double[list2.Count];
                        list2.CopyTo(vertices);
                        this.polyLineEntity = ToCAD.Document.AddLightWeightPolyline(vertices);
                        // The polyline width comes from hxxk, which only this branch uses.
                        this.polyLineEntity.ConstantWidth = hxxk;
                    }


                }

                else if (jjbh == 4)
                {
                    // The point buffers are reused for every entity; only x and y are written, so
                    // z stays 0.
                    double[] first = new double[3];
                    double[] second = new double[3];
                    double[] pt3 = new double[3];
                    SelectionSet set = SelectWithFilter(LookupStrings.ResourceStrings.pADXAEF8bD(7680), "");
                    BoFang(LookupStrings.ResourceStrings.pADXAEF8bD(7722));
                    for (int j = 0; j < set.Count; j++)
                    {
                        // Each entity's ObjectName is compared with three names, and an entity
                        // that matches none adds no result.
                        if (set[j].ObjectName == LookupStrings.ResourceStrings.pADXAEF8bD(7734))
                        {
                            this.PolylineEntity = set[j];
                            // The length is rounded, and the label is placed between the start
                            // point and end point.
                            double number = RoundToMultiple(this.PolylineEntity.Length, 5);
                            first[0] = this.PolylineEntity.StartPoint[0];
                            first[1] = this.PolylineEntity.StartPoint[1];
                            second[0] = this.PolylineEntity.EndPoint[0];
                            second[1] = this.PolylineEntity.EndPoint[1];

                            list.Add(number.ToString());
                            this.DrawLabelBetweenPoints(Convert.ToString(number), first, second, bzzg);
                        }

                        else if (set[j].ObjectName == LookupStrings.ResourceStrings.pADXAEF8bD(7754))
                        {
                            // This branch reads ArcLength instead of Length and asks the user
                            // where to place the text, so each matching entity needs one pick.
                            this.auxiliaryEntity = set[j];
                            double number = RoundToMultiple(this.auxiliaryEntity.ArcLength, 5);
                            first[0] = this.auxiliaryEntity.StartPoint[0];
                            first[1] = this.auxiliaryEntity.StartPoint[1];
                            second[0] = this.auxiliaryEntity.EndPoint[0];
                            second[1] = this.auxiliaryEntity.EndPoint[1];
                            list.Add(number.ToString());
                            pt3 = ToCAD.Utility.GetPoint(LookupStrings.ResourceStrings.pADXAEF8bD(7772));
                            ToCAD.Document.AddText(LookupStrings.ResourceStrings.pADXAEF8bD(7792) +
                                Convert.ToString(number), pt3, bzzg);
                        }

                        else if (set[j].ObjectName == LookupStrings.ResourceStrings.pADXAEF8bD(7800))
                        {
                            this.polyLineEntity = set[j];
                            first[0] = this.polyLineEntity.get_Coordinate(0)[0];
                            first[1] = this.polyLineEntity.get_Coordinate(0)[1];
                            // Coordinates holds two values per vertex, so Length/2 - 1 is the last
                            // vertex index. For example, 8 values give 4 vertices and index 3.
                            second[0] = this.polyLineEntity.get_Coordinate(this.polyLineEntity.Coordinates.Length / 2 - 1)[0];
                            second[1] = this.polyLineEntity.get_Coordinate(this.polyLineEntity.Coordinates.Length / 2 - 1)[1];

                            double number = RoundToMultiple(this.polyLineEntity.Length, 5);
                            list.Add(number.ToString());
                            this.DrawLabelBetweenPoints(Convert.ToString(number), first, second, bzzg);
                        }
                    }
                }

                else if (jjbh == 5)
                {

                    // In mode 5 no labels are drawn; values are only collected.
                    SelectionSet set = SelectWithFilter(LookupStrings.ResourceStrings.pADXAEF8bD(7828), "");
                    BoFang(LookupStrings.ResourceStrings.pADXAEF8bD(7872));
                    for (int j = 0; j < set.Count; j++)
                    {
                        if (set[j].ObjectName == LookupStrings.ResourceStrings.pADXAEF8bD(7884))
                        {

                            this.currentEntity = set[j];
                            list.Add(this.currentEntity.TextString.Trim());
                        }
                        else if (set[j].ObjectName == LookupStrings.ResourceStrings.pADXAEF8bD(7904))
                        {
                            ToCAD.Entity mtext = set[j];
                            string str2 = mtext.TextString;
                            //分隔符直后边的数 列入集合中
                            string[] texto = str2.Split(';');
                            // Keeps the text after the last ';'. For "a;b;123" this is "123";
                            // without a ';' the whole string is kept untrimmed.
                            list.Add(texto[texto.Length - 1]);

                        }

                        else
                        {
                            ToCAD.Entity dimension = set[j];
                            // Any entity not matching the two text names is read through
                            // Measurement().
                            list.Add(dimension.Measurement().ToString());
                        }
                    }
                }
                else if (jjbh == 6)
                {
                    double[] pt3 = new double[3];
                    SelectionSet set = SelectWithFilter(LookupStrings.ResourceStrings.pADXAEF8bD(7926), "");
                    BoFang(LookupStrings.ResourceStrings.pADXAEF8bD(7950));
                    for (int j = 0; j < set.Count; j++)
                    {
                        this.polyLineEntity = set[j];
                        // The area is divided by 1,000,000 and rounded to three decimals. An area
                        // of 2,500,000 becomes "2.5".
                        string area = Math.Round(this.polyLineEntity.Area / 1000000, 3).ToString();
                        // The user picks a text location for every selected entity, so the number
                        // of picks equals the selection count.
                        pt3 = ToCAD.Utility.GetPoint(LookupStrings.ResourceStrings.pADXAEF8bD(7962));
                        this.currentEntity = ToCAD.Document.AddText(area + LookupStrings.ResourceStrings.pADXAEF8bD(7974), pt3, bzzg);
                        list.Add(area);

                    }
                    // Pauses for two seconds after all area labels are placed.
                    System.Threading.Thread.Sleep(2000);
                }
            }
            catch (Exception exception2)
            {
                // Exceptions from any branch end up here: SetWindow(1) runs before the message
                // box, and the list gathered so far is still returned.
                this.SetWindow(1);
                System.Windows.Forms.MessageBox.Show(exception2.Message, LookupStrings.ResourceStrings.pADXAEF8bD(7984), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            return list;
        }

        /// <summary>
        /// Returns the updated id counter, or the unchanged id when nothing was selected or nothing
        /// was exported.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int Liangbianhao_tongji(string xdzf, string bhsx,
            int id, int bzzg)
        {
            SelectionSet setS = null;
            // 排除的前缀
            string exclude = null;
            DataTable table = null, table2 = null;
            DataRow row = null;
            double round = 0.0;
            double[] point = null;
            string bianhao = null;
            string[] nameShu2 = null;

            TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(7996));
            setS = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(8016), "");
            // A null selection ends the method before any table or text style work.
            if (setS == null)
            {
                return id;
            }

            exclude = LookupStrings.ResourceStrings.pADXAEF8bD(8028);
            // When xdzf equals one particular value, both the required prefix and the excluded
            // prefix are replaced together.
            if (AreStringsEqual(xdzf, LookupStrings.ResourceStrings.pADXAEF8bD(8034)))
            {
                xdzf = LookupStrings.ResourceStrings.pADXAEF8bD(8042);
                exclude = LookupStrings.ResourceStrings.pADXAEF8bD(8048);
            }
            TextTypy(LookupStrings.ResourceStrings.pADXAEF8bD(8056), 0.8f);

            // 建立统计表的列
            table = new DataTable();
            // Rows are filled by column index, so this column order (name, x, y, rotation, x/1000,
            // y/1000, then two fixed values) must stay in step with the SetRowValueAt calls below.
            AddColumn(GetTableColumns(table), LookupStrings.ResourceStrings.pADXAEF8bD(8064), GetTypeFromHandle(lxreZNALvRicoMMOVhm(16777219)));
            AddColumn(GetTableColumns(table), LookupStrings.ResourceStrings.pADXAEF8bD(8076), GetTypeFromHandle(lxreZNALvRicoMMOVhm(16777328)));
            AddColumn(GetTableColumns(table), LookupStrings.ResourceStrings.pADXAEF8bD(8090), GetTypeFromHandle(lxreZNALvRicoMMOVhm(16777328)));
            AddColumn(GetTableColumns(table), LookupStrings.ResourceStrings.pADXAEF8bD(8104), GetTypeFromHandle(lxreZNALvRicoMMOVhm(16777328)));
            AddColumn(GetTableColumns(table), LookupStrings.ResourceStrings.pADXAEF8bD(8120), GetTypeFromHandle(lxreZNALvRicoMMOVhm(16777328)));
            AddColumn(GetTableColumns(table), LookupStrings.ResourceStrings.pADXAEF8bD(8134), GetTypeFromHandle(lxreZNALvRicoMMOVhm(16777328)));
            AddColumn(GetTableColumns(table), LookupStrings.ResourceStrings.pADXAEF8bD(8148), GetTypeFromHandle(lxreZNALvRicoMMOVhm(16777226)));
            AddColumn(GetTableColumns(table), LookupStrings.ResourceStrings.pADXAEF8bD(8156), GetTypeFromHandle(lxreZNALvRicoMMOVhm(16777226)));
            // table2 is cloned from table, so it has the same schema and a row built for either
            // table fits both.
            table2 = (DataTable)CloneTable(table);

            round = 0.0;
            for (int j = 0; j < GetSelectionCount(setS); j++)
            {
                currentEntity = (ToCAD.Entity)GetSelectionItem(setS, j);
                bianhao = (string)TrimString(GetTextString(currentEntity));
                // 切割数据
                nameShu2 = (string[])SplitString(bianhao, new char[] { ' ' });
                // Only the first space-separated word is tested: it must contain xdzf and must not
                // contain exclude, or the entity is skipped.
                if (!StringContains(nameShu2[0], xdzf) || StringContains(nameShu2[0], exclude))
                {
                    continue;
                }

                double rotation = GetRotation(currentEntity);
                // Both bounds are inclusive: a rotation of 0.5 is out of range, and 1.0 is in
                // range.
                bool inRange = rotation >= 0.7854 && rotation <= 5.5;
                DataTable target;
                // Out-of-range text goes to table only for one pair of bhsx values, and in-range
                // text goes to table2 only for another pair. Any other combination skips the
                // entity.
                if ((AreStringsEqual(bhsx, LookupStrings.ResourceStrings.pADXAEF8bD(8166))
                    || AreStringsEqual(bhsx, LookupStrings.ResourceStrings.pADXAEF8bD(8174))) && !inRange)
                {
                    target = table;
                }
                else if ((AreStringsEqual(bhsx, LookupStrings.ResourceStrings.pADXAEF8bD(8182))
                    || AreStringsEqual(bhsx, LookupStrings.ResourceStrings.pADXAEF8bD(8190))) && inRange)
                {
                    target = table2;
                }
                else
                {
                    continue;
                }

                // 添加一行
                row = (DataRow)NewTableRow(target);
                SetRowValueAt(row, 0, TrimString(nameShu2[0]));
                point = (double[])GetInsertionPoint(currentEntity);
                SetRowValueAt(row, 1, point[0]);
                SetRowValueAt(row, 2, point[1]);
                SetRowValueAt(row, 3, rotation);
                // The integer casts truncate toward zero: x = 2500.7 gives 2, and x = -1500 gives
                // -1.
                SetRowValueAt(row, 4, (int)(point[0] / 1000.0));
                SetRowValueAt(row, 5, (int)(point[1] / 1000.0));
                SetRowValueAt(row, 6, 0);
                SetRowValueAt(row, 7, 1);
                AddRow(GetTableRows(target), row);

                // The height of the first kept entity becomes the value passed to every export
                // call; later entities do not change it.
                if (round == 0.0)
                {
                    round = GetEntityHeight(currentEntity);
                }
            }

            // bhsx decides which tables are exported, and an empty table is never exported.
            if (AreStringsEqual(bhsx, LookupStrings.ResourceStrings.pADXAEF8bD(8198)))
            {
                if (GetCollectionCount(GetTableRows(table)) > 0)
                    id = ExportTableEntities(table, LookupStrings.ResourceStrings.pADXAEF8bD(8206), id, bzzg, round);
            }
            else if (AreStringsEqual(bhsx, LookupStrings.ResourceStrings.pADXAEF8bD(8214)))
            {
                if (GetCollectionCount(GetTableRows(table2)) > 0)
                    id = ExportTableEntities(table2, LookupStrings.ResourceStrings.pADXAEF8bD(8222), id, bzzg, round);
            }
            else if (AreStringsEqual(bhsx, LookupStrings.ResourceStrings.pADXAEF8bD(8230)))
            {
                // When both tables are exported, the second call starts from the id returned by
                // the first, so the numbering continues across both tables.
                if (GetCollectionCount(GetTableRows(table)) > 0)
                    id = ExportTableEntities(table, LookupStrings.ResourceStrings.pADXAEF8bD(8238), id, bzzg, round);
                if (GetCollectionCount(GetTableRows(table2)) > 0)
                    id = ExportTableEntities(table2, LookupStrings.ResourceStrings.pADXAEF8bD(8246), id, bzzg, round);
            }
            // The caller receives the last id produced, and can pass it back in to continue the
            // sequence.
            return id;
        }
    }
}
