using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using DataTables;
using Ediagram;
using Publics;

namespace DataTablesExample
{
    /// <summary>
    /// A rebar list as the list settings dialog expects it: the detail grid (one row a bar, its
    /// sketch as JSON, the label printer's columns too) over its summary by diameter, read from
    /// the saved list Doc\Building\示例工程\DT_钢筋料表.xml beside the program, where the settings
    /// (Doc\config), the work orders (Doc\Building) and the Excel files (Excel) go too. The bar
    /// starts the library's jobs on it: the settings dialog, the work-order Excel export and the
    /// two imports, the cutting optimiser on the stock lengths typed beside it, label and cover
    /// preview and printing.
    /// </summary>
    public class ExampleForm : Form
    {
        public const string Lbmc = "示例工程》1号楼》基础";
        public readonly DataGridView List = new DataGridView { Dock = DockStyle.Fill };
        public readonly DataGridView Summary = new DataGridView { Dock = DockStyle.Bottom, Height = 130, ReadOnly = true };
        public readonly ToolStrip Bar = new ToolStrip();
        public readonly ToolStripTextBox Stock = new ToolStripTextBox { Text = "9000", Width = 80, ToolTipText = "6000/9000: 两种定尺" };

        public ExampleForm()
        {
            Text = "DataTables  " + Lbmc;
            Size = new Size(1100, 600);
            string dir = AppDomain.CurrentDomain.BaseDirectory, sep = Path.DirectorySeparatorChar + "";
            EssInfo.confPath = EssInfo.dqszPath = Path.Combine(dir, "Doc", "config") + sep;
            EssInfo.gjbPath = Path.Combine(dir, "Doc", "Building") + sep;
            TableSetup.XmlDeserialize(EssInfo.dqszPath + "tableSetup.xml");
            TableSetup.gangjinzhongliang(new JavaScriptSerializer().Deserialize<List<string[]>>(TableSetup.Llzl));
            TableSetup.ExcelPath = Path.Combine(dir, "Excel") + sep;

            DataTable t = new DataTable();
            t.ReadXml(Path.Combine(EssInfo.gjbPath, "示例工程", "DT_钢筋料表.xml"));
            foreach (DataColumn c in t.Columns)
                List.Columns.Add(c.ColumnName, c.Caption);
            // The sketch as the label printer and the export read it: its bytes.
            List.Columns.Add("gjjt", "简图数据");
            List.Columns["gjjt"].Visible = false;
            foreach (DataRow r in t.Rows)
                List.Rows.Add(r.ItemArray.Concat(new[] { List_diagram.ExWrite(List_diagram.ExceltoJiantu(r["gangjinjiantu"] + "")) }).ToArray());
            foreach (string c in new[] { "jibiezhijing", "zonggenshu", "zhongliang" })
                Summary.Columns.Add(c, List.Columns[c].HeaderText);
            Sum();

            Job("料表设置", () =>
            {
                TableSetupForm f = new TableSetupForm(List, Summary) { lbmc = Lbmc };
                f.FormClosed += (s, e) => Sum();
                f.Show(this);
            });
            Job("导出Excel", Export);
            Job("导入工单", () => EJ_NPOI.GetTableFromExcel(Lbmc));
            Job("导入附录", () => EJ_NPOI.GetGfyExcel(EssInfo.gjbPath));
            Bar.Items.Add(new ToolStripLabel("定尺"));
            Bar.Items.Add(Stock);
            Job("下料优化", Cut);
            Job("料牌预览", () => new Print_Card3 { dgvPrint = List }.Preview());
            Job("打印料牌", () => new Print_Card3 { dgvPrint = List }.Prepare().Print());
            Job("封面预览", () => new Print_Cover { dgv3 = Summary }.Preview());
            Job("打印封面", () => new Print_Cover { dgv3 = Summary }.Prepare().Print());
            Controls.Add(List);
            Controls.Add(Summary);
            Controls.Add(Bar);
        }

        /// <summary>A bar button running a job; what the job throws is shown.</summary>
        void Job(string text, Action run)
        {
            Bar.Items.Add(text, null, (s, e) =>
            {
                try { run(); }
                catch (Exception ex) { MessageBox.Show(ex.Message, text); }
            });
        }

        IEnumerable<DataGridViewRow> Rows()
        {
            return List.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow);
        }

        /// <summary>The summary: the bars and their weight by grade and diameter.</summary>
        void Sum()
        {
            Summary.Rows.Clear();
            foreach (var g in Rows().GroupBy(r => r.Cells["jibiezhijing"].Value + ""))
                Summary.Rows.Add(g.Key, g.Sum(r => DataGridViewHelper.TextToInt(r.Cells["zonggenshu"].Value + "")),
                    g.Sum(r => DataGridViewHelper.TextToNum(r.Cells["zhongliang"].Value + "")).ToString("0.00"));
        }

        /// <summary>The list as a work order of one sheet (ID, description, unit, weight, the sketch in the ID cell), saved under the Excel folder.</summary>
        void Export()
        {
            List<string> cols = new List<string> { "ID", "DSCP", "DSUOM", "Quantity", "Pupr", "quanW", "Prmny", "Laupr", "LaumnyA", "LaumnyB", "T0", "GD" };
            List<string> heads = new List<string> { "序号ID&uid:1&bianhao:1", "名称DSCP", "单位DSUOM", "重量Quantity", "单价Pupr", "总重quanW",
                "金额Prmny", "人工单价Laupr", "人工费LaumnyA", "机械费LaumnyB", "T0", "GD" };
            DataTable order = new DataTable();
            foreach (string c in cols) order.Columns.Add(c);
            order.Columns.Add("Aproperty", typeof(object));
            foreach (DataGridViewRow r in Rows())
                order.Rows.Add(r.Cells["xuhao"].Value, r.Cells["goujianmingcheng"].Value + " " + r.Cells["jibiezhijing"].Value, "kg",
                    r.Cells["zhongliang"].Value, "", "", "", "", "", "", "", "", r.Cells["gjjt"].Value);
            new EJ_NPOI().gangjinmingxibiao(new List<DataTable> { order }, new List<string> { Lbmc.Replace('》', '\\') }, cols, heads,
                new List<int> { 60, 120, 40, 60, 50, 50, 50, 50, 50, 50, 30, 30 });
        }

        /// <summary>The cutting plan of each diameter's bars from the stock lengths typed ("9000", or two as "6000/9000"), shown in a window.</summary>
        void Cut()
        {
            DataTable plan = null;
            foreach (var g in Rows().GroupBy(r => r.Cells["jibiezhijing"].Value + ""))
            {
                DataTable pieces = new DataTable();
                pieces.Columns.Add("长度");
                pieces.Columns.Add("数量");
                foreach (DataGridViewRow r in g)
                    pieces.Rows.Add(r.Cells["长度"].Value, r.Cells["zonggenshu"].Value);
                DataTable cut = new Comp().LastFunction(pieces, Stock.Text, "短料相同");
                cut.Columns.Add("级别直径").SetOrdinal(0);
                foreach (DataRow r in cut.Rows) r[0] = g.Key;
                if (plan == null) plan = cut.Clone();
                plan.Merge(cut);
            }
            Form f = new Form { Text = "下料优化 " + Stock.Text, Size = new Size(700, 400) };
            f.Controls.Add(new DataGridView { Dock = DockStyle.Fill, DataSource = plan, ReadOnly = true, AllowUserToAddRows = false });
            f.Show(this);
        }

        [STAThread]
        private static void Main()
        {
            Application.Run(new ExampleForm());
        }
    }
}
