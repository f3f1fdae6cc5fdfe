/*
 * Numbers selected text entities in a drawing and reads a drawing scale from one picked entity.
 * BuildEntityTable gathers matching text entities into a DataTable and sorts it through the
 * table's default view. It then places consecutive number labels beside each entity in that sorted
 * order. GetScale either takes a linear scale factor directly or reads a value through
 * ReadEntityValue and divides it by a measured length. Both paths overwrite the inherited
 * currentEntity field, and column, layer and type names all come from the resource string lookup.
 */
using System;
using System.Data;
using System.Data.OleDb;
using ToCAD;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace Publics
{
    /// <summary>
    /// 绘图模块
    /// </summary>
    public partial class Acad : Methods
    {
        #region 制图编号
        /// <summary>
        /// Asks for a selection, then for a string split on '+': the first part filters texts, the
        /// second sets the first number and the third is passed to AddText with every label. It
        /// returns at once if the selection lookup yields null.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void BuildEntityTable() //制图编号
        {
            // Seven columns: a string key first, then six doubles filled from each entity below.
            DataTable dt_zbh = new DataTable();
            AddColumn(GetTableColumns(dt_zbh), LookupStrings.ResourceStrings.pADXAEF8bD(8462), typeof(string));
            AddColumn(GetTableColumns(dt_zbh), LookupStrings.ResourceStrings.pADXAEF8bD(8474), typeof(double));
            AddColumn(GetTableColumns(dt_zbh), LookupStrings.ResourceStrings.pADXAEF8bD(8488), typeof(double));
            AddColumn(GetTableColumns(dt_zbh), LookupStrings.ResourceStrings.pADXAEF8bD(8502), typeof(double));
            AddColumn(GetTableColumns(dt_zbh), LookupStrings.ResourceStrings.pADXAEF8bD(8518), typeof(double));
            AddColumn(GetTableColumns(dt_zbh), LookupStrings.ResourceStrings.pADXAEF8bD(8532), typeof(double));
            AddColumn(GetTableColumns(dt_zbh), LookupStrings.ResourceStrings.pADXAEF8bD(8546), typeof(double));
            TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(8560));
            ToCAD.SelectionSet num_node = (ToCAD.SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(8580), "");
            if (null == num_node) return;
            string _string = PromptInputString(LookupStrings.ResourceStrings.pADXAEF8bD(8592), LookupStrings.ResourceStrings.pADXAEF8bD(8684));
            char[] sArray = new char[1];
            sArray[0] = '+';
            string[] sArray1 = (string[])SplitString(_string, sArray);
            string s1 = sArray1[0];
            string s2 = LookupStrings.ResourceStrings.pADXAEF8bD(8704);
            // Two specific first tokens replace both the text that must appear (s1) and the text
            // that must not appear (s2). Any other first token is used as typed, and s2 keeps its
            // default.
            if (AreStringsEqual(s1, LookupStrings.ResourceStrings.pADXAEF8bD(8710)))
            {
                s1 = LookupStrings.ResourceStrings.pADXAEF8bD(8718);
                s2 = LookupStrings.ResourceStrings.pADXAEF8bD(8724);
            }
            else if (AreStringsEqual(s1, LookupStrings.ResourceStrings.pADXAEF8bD(8732)))
            {
                s1 = LookupStrings.ResourceStrings.pADXAEF8bD(8740);
                s2 = LookupStrings.ResourceStrings.pADXAEF8bD(8746);
            }
            // Missing parts keep these defaults. With three parts such as "A+5+300", numbering
            // starts at 5 and 300 goes to AddText.
            int Sheetno = 1;
            int Sheetang = 500;
            if (sArray1.Length > 1)
            {
                Sheetno = ParseLeadingInt(sArray1[1]);
            }
            if (sArray1.Length > 2)
            {
                Sheetang = ParseLeadingInt(sArray1[2]);
            }
            AddLayer(LookupStrings.ResourceStrings.pADXAEF8bD(8754), 3);
            int count = GetSelectionCount(num_node);
            for (int rsp = 0; rsp < count; rsp++)
            {
                // Reuses the shared currentEntity field, so after the loop it holds the last
                // selected item.
                currentEntity = (ToCAD.Entity)GetSelectionItem(num_node, rsp);
                string name = (string)TrimString(GetTextString(currentEntity));
                char[] String_Lib = new char[1];
                String_Lib[0] = ' ';
                string[] _Libstr = (string[])SplitString(name, String_Lib);
                // Only the first space-separated word of the text is tested. It must contain s1
                // and must not contain s2, and anything else is skipped.
                if (!StringContains(_Libstr[0], s1) || StringContains(_Libstr[0], s2)) continue;
                DataRow dr_data = (DataRow)NewTableRow(dt_zbh);
                SetRowValue(dr_data, LookupStrings.ResourceStrings.pADXAEF8bD(8766), TrimString(_Libstr[0]));
                double[] point = (double[])GetInsertionPoint(currentEntity);
                SetRowValue(dr_data, LookupStrings.ResourceStrings.pADXAEF8bD(8778), point[0]);
                SetRowValue(dr_data, LookupStrings.ResourceStrings.pADXAEF8bD(8792), point[1]);
                SetRowValue(dr_data, LookupStrings.ResourceStrings.pADXAEF8bD(8806), GetRotation(currentEntity));
                SetRowValue(dr_data, LookupStrings.ResourceStrings.pADXAEF8bD(8822), GetEntityHeight(currentEntity));
                // Coarse cells of 1000 units, truncated by the int cast: x = 12345.6 gives 12, and
                // x = -500 gives 0.
                SetRowValue(dr_data, LookupStrings.ResourceStrings.pADXAEF8bD(8836), (int)(point[0] / 1000d));
                SetRowValue(dr_data, LookupStrings.ResourceStrings.pADXAEF8bD(8850), (int)(point[1] / 1000d));
                AddRow(GetTableRows(dt_zbh), dr_data);
            }
            // ToTable2 copies the rows in the view's sorted order, so index i5 below follows that
            // sort and not selection order.
            SetViewSort(GetDefaultView(dt_zbh), LookupStrings.ResourceStrings.pADXAEF8bD(8864));
            DataTable dt_sort = (DataTable)ToTable2(GetDefaultView(dt_zbh));
            double[] decide_coordinate = new double[3];
            TextTypy(LookupStrings.ResourceStrings.pADXAEF8bD(8906), 0.8f);
            for (int i5 = 0; i5 < GetCollectionCount(GetTableRows(dt_sort)); i5++)
            {
                double X_SB62 = (double)GetRowValue(GetRowAt(GetTableRows(dt_sort), i5), LookupStrings.ResourceStrings.pADXAEF8bD(8914));
                double Y_SB63 = (double)GetRowValue(GetRowAt(GetTableRows(dt_sort), i5), LookupStrings.ResourceStrings.pADXAEF8bD(8928));
                double AngA = (double)GetRowValue(GetRowAt(GetTableRows(dt_sort), i5), LookupStrings.ResourceStrings.pADXAEF8bD(8942));
                // Always read from row 0, so every label uses the first sorted row's value for its
                // offset distance. An empty table skips the loop entirely.
                double SheetDIA = (double)GetRowValue(GetRowAt(GetTableRows(dt_sort), 0), LookupStrings.ResourceStrings.pADXAEF8bD(8958));
                // Angles from just over π/2 up to 3π/2 are folded back by π, and then π/2 is added
                // to get the offset direction. For example, AngA = π becomes 0 and then π/2,
                // placing the label 1.3 × SheetDIA straight up in y.
                bool Biancx = AngA - 0.01 > 1.5707963267948966 && AngA <= 4.71238898038469;
                if (Biancx)
                {
                    AngA -= Math.PI;
                }
                AngA += 1.5707963267948966;
                decide_coordinate[0] = X_SB62 + Math.Cos(AngA) * SheetDIA * 1.3;
                decide_coordinate[1] = Y_SB63 + Math.Sin(AngA) * SheetDIA * 1.3;
                // The label is Sheetno + i5 joined with a looked-up suffix, so numbers run
                // consecutively in sorted order. Its rotation is then set to the row's stored
                // angle, not the folded AngA.
                currentEntity = (ToCAD.Entity)AddText(ConcatObjects2(Sheetno + i5, LookupStrings.ResourceStrings.pADXAEF8bD(8972)), decide_coordinate, Sheetang);
                SetRotation(currentEntity, (double)GetRowValue(GetRowAt(GetTableRows(dt_sort), i5), LookupStrings.ResourceStrings.pADXAEF8bD(8978)));
                SetEntityColor(currentEntity, 6);
            }
        }

        #endregion

        #region 制表单元格
        /// <summary>
        /// 快捷制表定位单元格
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void CadDataTableToExcel()     //制表单元格
        {
        }
        #endregion

        #region 比例
        /// <summary>
        /// Starts at 1.0 and looks only at the first selected item. Any exception is swallowed, so
        /// the caller gets 1.0 or whatever value was reached before the failure.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public float GetScale() //获取比例
        {
            float s_scale = 1.0f;
            try
            {
                ToCAD.SelectionSet SelectionSet = (ToCAD.SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(8994), "");
                ToCAD.Entity scale_ent;
                // The first two object types give their linear scale factor directly. The other
                // two go through ReadEntityValue and a division.
                if (AreStringsEqual(GetObjectName(GetSelectionItem(SelectionSet, 0)), LookupStrings.ResourceStrings.pADXAEF8bD(9038)))
                {
                    scale_ent = (ToCAD.Entity)GetSelectionItem(SelectionSet, 0);
                    s_scale = (float)GetLinearScaleFactor(scale_ent);
                }
                else if (AreStringsEqual(GetObjectName(GetSelectionItem(SelectionSet, 0)), LookupStrings.ResourceStrings.pADXAEF8bD(9082)))
                {
                    scale_ent = (ToCAD.Entity)GetSelectionItem(SelectionSet, 0);
                    s_scale = (float)GetLinearScaleFactor(scale_ent);
                }
                else if (AreStringsEqual(GetObjectName(GetSelectionItem(SelectionSet, 0)), LookupStrings.ResourceStrings.pADXAEF8bD(9126)) || AreStringsEqual(GetObjectName(GetSelectionItem(SelectionSet, 0)), LookupStrings.ResourceStrings.pADXAEF8bD(9146)))
                {
                    float scale = ReadEntityValue((ToCAD.Entity)GetSelectionItem(SelectionSet, 0));
                    // Only a positive read value is divided; 0 leaves 1.0. For example, a value of
                    // 100 and a measured length of 50 give 2.
                    if (scale > 0)
                    {
                        s_scale = scale / MeasuringLength1(LookupStrings.ResourceStrings.pADXAEF8bD(9168), false);
                    }
                }
            }
            catch
            {
            }
            return s_scale;
        }
        /// <summary>
        /// Returns 0 for any object type not matched below. That 0 is what makes GetScale keep its
        /// default.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private float ReadEntityValue(ToCAD.Entity e) //得到比例
        {
            float s_scale = 0f;
            string scale = "";
            if (AreStringsEqual(GetObjectName(e), LookupStrings.ResourceStrings.pADXAEF8bD(9184)))
            {
                scale = (string)GetTextOverride(e);
                // A non-empty override text that matches the pattern is parsed. Otherwise the
                // entity's measured value is used.
                if (IsNotEqualText(scale, "") && RegexIsMatch(scale, LookupStrings.ResourceStrings.pADXAEF8bD(9228)))
                {
                    s_scale = ParseInt2(scale);
                }
                else
                {
                    s_scale = (float)GetMeasurement(e);
                }
            }
            else if (AreStringsEqual(GetObjectName(e), LookupStrings.ResourceStrings.pADXAEF8bD(9248)))
            {
                scale = (string)GetTextOverride(e);
                if (IsNotEqualText(scale, "") && RegexIsMatch(scale, LookupStrings.ResourceStrings.pADXAEF8bD(9292)))
                {
                    s_scale = ParseInt2(scale);
                }
                else
                {
                    s_scale = (float)GetMeasurement(e);
                }
            }
            else if (AreStringsEqual(GetObjectName(e), LookupStrings.ResourceStrings.pADXAEF8bD(9312)))
            {
                // Also overwrites the shared currentEntity field, as BuildEntityTable does.
                currentEntity = e;
                scale = (string)TrimString(GetTextString(currentEntity));
                s_scale = ParseLeadingInt(scale);
            }
            else if (AreStringsEqual(GetObjectName(e), LookupStrings.ResourceStrings.pADXAEF8bD(9332)))
            {
                // The text is split on ';' and only its last segment is parsed, so "a;b;250" gives
                // 250.
                char[] sArray = new char[1];
                sArray[0] = ';';
                string[] parts = (string[])SplitString(GetTextString(e), sArray);
                s_scale = ParseLeadingInt(parts[parts.Length - 1]);
            }
            return s_scale;
        }
        #endregion
    }
}
