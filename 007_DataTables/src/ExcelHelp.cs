using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace DataTables
{
    /// <summary>The template programs' Excel exports, on EJ_NPOI's.</summary>
    public class ExcelHelp : EJ_NPOI
    {
        /// <summary>The grid as one sheet named biaoming; the remark line is beizhu, then riqi when given.</summary>
        public void DataGridViewToExcel(string fileName, DataGridView dgv, string biaoming, string biaoti, string beizhu, string ziti, string riqi, bool landscape)
        {
            DataGridViewToExcel(fileName, dgv, biaoti, (beizhu + " " + riqi).Trim(), biaoming, ziti, landscape);
        }

        /// <summary>
        /// One sheet a table of arrL, each an ArrayList [kind, DataTable, headers, widths, row height,
        /// title, remark, path, sheet name, ...].
        /// </summary>
        public void MoBanToExcel(string fileName, ArrayList arrL)
        {
            List<DataTable> tables = new List<DataTable>();
            List<string[]> heads = new List<string[]>();
            List<int[]> widths = new List<int[]>();
            List<int> heights = new List<int>();
            List<string> titles = new List<string>(), remarks = new List<string>(), names = new List<string>(), styles = new List<string>();
            List<bool> landscape = new List<bool>();
            foreach (ArrayList a in arrL)
            {
                tables.Add((DataTable)a[1]);
                heads.Add((string[])a[2]);
                widths.Add((int[])a[3]);
                heights.Add((int)a[4]);
                titles.Add(a[5] + "");
                remarks.Add(a[6] + "");
                names.Add(a[8] + "");
                styles.Add("普通12");
                landscape.Add(false);
            }
            sDataTableToExcel(fileName, tables, heads, widths, heights, titles, remarks, names, styles, landscape);
        }
    }
}
