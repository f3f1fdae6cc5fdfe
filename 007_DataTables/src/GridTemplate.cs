using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace DataTables
{
    /// <summary>A template sheet as read from its file: the grid's rows, and its layer count in ExtendedProperties["Layers"].</summary>
    public class MB_Table : DataTable
    {
    }

    /// <summary>
    /// The template (quantity) sheet grid: a row a member, with its name, count, quantity expressions
    /// such as "(0.3*0.12)*11" and a remark. A sheet is saved as DataTable XML with the number of
    /// layers it stands for; the snapshot taken when a sheet opens tells whether it has been changed
    /// since (TableSetup.bool_save).
    /// </summary>
    public class GridTemplate : DataGridView
    {
        /// <summary>The folder that the paths given to SaveTable are under ("" for full paths).</summary>
        protected string Folder = "";
        public string Extension = ".xml";
        /// <summary>The host's layer-count box, saved and read with the sheet.</summary>
        public TextBox Layers;
        string temp;

        public GridTemplate() : this("砼量(m3)", "模板量(m2)", "面积(m2)")
        {
        }

        protected GridTemplate(params string[] quantities)
        {
            string[] heads = new[] { "名称", "数量" }.Concat(quantities).Concat(new[] { "备注" }).ToArray();
            for (int i = 0; i < heads.Length; i++)
                Columns.Add("Column_" + (i + 1), heads[i]);
        }

        /// <summary>Appends a row (or inserts it at the current row), the quantities as expressions.</summary>
        public static void DataToDataGridView(DataGridView dgv, bool insert, string name, int count, string q1, string q2, string q3, string remark)
        {
            object[] row = { name, count, q1, q2, q3, remark };
            if (insert && dgv.CurrentRow != null && !dgv.CurrentRow.IsNewRow) dgv.Rows.Insert(dgv.CurrentRow.Index, row);
            else dgv.Rows.Add(row);
        }

        /// <summary>Loads path + Extension into g; null when there is no such sheet.</summary>
        public MB_Table OpenTable(GridTemplate g, string path)
        {
            if (!File.Exists(path + g.Extension)) return null;
            MB_Table t = XmlToDataTable_mb(path + g.Extension);
            g.Rows.Clear();
            foreach (DataRow r in t.Rows)
            {
                DataGridViewRow row = g.Rows[g.Rows.Add()];
                foreach (DataColumn c in t.Columns)
                    if (g.Columns.Contains(c.ColumnName)) row.Cells[c.ColumnName].Value = r[c];
            }
            if (g.Layers != null) g.Layers.Text = t.ExtendedProperties["Layers"] + "";
            return t;
        }

        /// <summary>Saves g's rows and layer count as Folder + path + the extension (ext, or Extension when "").</summary>
        public void SaveTable(GridTemplate g, string path, string ext)
        {
            MB_Table t = new MB_Table { TableName = "MoBan" };
            foreach (DataGridViewColumn c in g.Columns) t.Columns.Add(c.Name);
            foreach (DataGridViewRow r in g.Rows)
                if (!r.IsNewRow) t.Rows.Add(r.Cells.Cast<DataGridViewCell>().Select(c => c.Value ?? "").ToArray());
            t.ExtendedProperties["Layers"] = g.Layers == null ? "1" : g.Layers.Text;
            t.WriteXml(g.Folder + path + (ext == "" ? g.Extension : ext), XmlWriteMode.WriteSchema);
        }

        /// <summary>Takes the snapshot that later edits are compared with.</summary>
        public void SaveTemp()
        {
            temp = Snapshot();
        }

        public void DeleteTemp()
        {
            temp = null;
        }

        public MB_Table XmlToDataTable_mb(string file)
        {
            MB_Table t = new MB_Table();
            t.ReadXml(file);
            return t;
        }

        /// <summary>
        /// The totals of a sheet file's quantity columns (each row's expression times its count, times
        /// the layers), then the layer count.
        /// </summary>
        public float[] XmlToNum(string file)
        {
            MB_Table t = XmlToDataTable_mb(file);
            float layers = DataGridViewHelper.TextToNum(t.ExtendedProperties["Layers"] + "");
            float[] sums = new float[t.Columns.Count - 2];
            sums[sums.Length - 1] = layers;
            DataTable calc = new DataTable();
            foreach (DataRow r in t.Rows)
                for (int i = 0; i < sums.Length - 1; i++)
                {
                    string expr = r[i + 2] + "";
                    if (expr.Trim() != "")
                        sums[i] += System.Convert.ToSingle(calc.Compute(expr, "")) * DataGridViewHelper.TextToNum(r[1] + "") * layers;
                }
            return sums;
        }

        public int TextToInt(string s)
        {
            return DataGridViewHelper.TextToInt(s);
        }

        string Snapshot()
        {
            return string.Join("\n", Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow)
                .Select(r => string.Join("\t", r.Cells.Cast<DataGridViewCell>().Select(c => c.Value + ""))));
        }

        void Changed()
        {
            TableSetup.bool_save = Snapshot() != (temp ?? "");
        }

        protected override void OnCellValueChanged(DataGridViewCellEventArgs e)
        {
            Changed();
            base.OnCellValueChanged(e);
        }

        protected override void OnRowsAdded(DataGridViewRowsAddedEventArgs e)
        {
            Changed();
            base.OnRowsAdded(e);
        }

        protected override void OnRowsRemoved(DataGridViewRowsRemovedEventArgs e)
        {
            Changed();
            base.OnRowsRemoved(e);
        }
    }

    /// <summary>The formwork sheet of the sheet tree: formwork and concrete expressions, saved as .emb under the data folder.</summary>
    public class MoBan : GridTemplate
    {
        public MoBan() : base("模板量(m2)", "砼量(m3)")
        {
            Folder = Application.StartupPath + "\\数据表\\";
            Extension = ".emb";
        }
    }
}
