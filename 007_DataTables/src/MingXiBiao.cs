using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Ediagram;
using Publics;

namespace DataTables
{
    /// <summary>
    /// The detail list (明细表) helpers: weights from lengths, the saved column order and widths, the
    /// label's machine data and its Code 39 bar code.
    /// </summary>
    public static class MingXiBiao
    {
        /// <summary>
        /// Weight in kg of count bars of the diameter in grade ("C12" gives 12) and length (in the list's
        /// unit, Lb_cddwxs mm each), from the unit weights of TableSetup.Has_gjzl; null when unknown.
        /// </summary>
        static string Weight(string grade, string length, string count)
        {
            string d = DataGridViewHelper.TextToNum(new string((grade ?? "").SkipWhile(c => !char.IsDigit(c)).ToArray())) + "";
            object unit = TableSetup.Has_gjzl[d];
            if (unit == null) return null;
            double kg = DataGridViewHelper.TextToNum(length) * TableSetup.Lb_cddwxs / 1000.0 * DataGridViewHelper.TextToNum(count)
                * double.Parse(unit + "", CultureInfo.InvariantCulture);
            return Math.Round(kg, 2).ToString("0.00", CultureInfo.InvariantCulture);
        }

        /// <summary>Recomputes the weight (zhongliang) of the grid rows from to to, both included.</summary>
        public static void Length_WeightCompute(DataGridView dgv, int from, int to)
        {
            for (int i = Math.Max(from, 0); i <= to && i < dgv.RowCount; i++)
            {
                DataGridViewRow r = dgv.Rows[i];
                string w = Weight(r.Cells["jibiezhijing"].Value + "", r.Cells["长度"].Value + "", r.Cells["zonggenshu"].Value + "");
                if (w != null) r.Cells["zhongliang"].Value = w;
            }
        }

        /// <summary>Recomputes the weights of a saved list: name is its file path without the "DT_" of its file name.</summary>
        public static void Length_WeightCompute(string name)
        {
            string file = Path.Combine(Path.GetDirectoryName(name), "DT_" + Path.GetFileName(name));
            DataTable dt = new DataTable();
            dt.ReadXml(file);
            foreach (DataRow r in dt.Rows)
            {
                string w = Weight(r["jibiezhijing"] + "", r["长度"] + "", r["zonggenshu"] + "");
                if (w != null) r["zhongliang"] = w;
            }
            dt.WriteXml(file, XmlWriteMode.WriteSchema);
        }

        /// <summary>Puts the grid's columns in the saved order (GlobalSetup.ColumnNames) with the saved widths.</summary>
        public static void zhidingliexu_liekuan(DataGridView dgv)
        {
            int at = 0;
            for (int i = 0; i < GlobalSetup.ColumnNames.Count; i++)
            {
                DataGridViewColumn c = dgv.Columns[GlobalSetup.ColumnNames[i]];
                if (c == null) continue;
                c.DisplayIndex = at++;
                if (i < GlobalSetup.ColumnWidths.Count) c.Width = GlobalSetup.ColumnWidths[i];
            }
        }

        /// <summary>The bending data of a sketch: its stroke lengths joined by ','.</summary>
        public static string bianjiaoshuju(List_diagram lis, string text, string grade, string size, byte[] gjjt)
        {
            return string.Join(",", lis.Lines.Where(l => !string.IsNullOrEmpty(l.Text)).Select(l => l.Text));
        }

        /// <summary>The data in the management format: ZL (straight) or WL (bent), the bending data, size and width.</summary>
        public static string ToGLDData(string xuhao, string data, string size, string width)
        {
            return (data.Contains(",") ? "WL" : "ZL") + data + "*" + size + "*" + width;
        }

        /// <summary>Adds the count of extra cuts to straight-bar data.</summary>
        public static string jisuansuochi1(string data, int suochi)
        {
            return suochi > 0 ? data + "-" + suochi : data;
        }

        /// <summary>Draws text as a Code 39 bar code h high with its top-left corner at (x, y).</summary>
        public static void DrawCode39(Graphics g, string text, int x, int y, int h)
        {
            ZXing.BarcodeWriter w = new ZXing.BarcodeWriter
            {
                Format = ZXing.BarcodeFormat.CODE_39,
                Options = new ZXing.Common.EncodingOptions { Height = h, Margin = 0, PureBarcode = true }
            };
            using (Bitmap b = w.Write(text))
                g.DrawImage(b, x, y, b.Width, h);
        }
    }
}
