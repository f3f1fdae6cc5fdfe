/*
 * Edits a label style file as grid rows and previews it. The constructor loads the file into the
 * width and height boxes and the grid. Members turns each filled row into a LaPaiMember, and both
 * the preview and SaveStyle go through it. Saving writes the size line and one line per item to
 * the file and to its .lpys twin.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using liaopai;

namespace DataTables
{
    /// <summary>
    /// The label style editor: the items of a style file in a grid (kind, corners, font size, text),
    /// the label size, a preview, and 保存, which writes the file and its .lpys twin that the label
    /// printer reads.
    /// </summary>
    public class CoverForm : Form
    {
        readonly string path;
        public DataGridView Items = new DataGridView { Dock = DockStyle.Fill };
        public TextBox LabelWidth = new TextBox { Text = "400", Width = 60 }, LabelHeight = new TextBox { Text = "250", Width = 60 };
        public Button Save = new Button { Text = "保存" };
        Panel preview = new Panel { Dock = DockStyle.Right, Width = 420, BackColor = Color.White };

        public CoverForm(string file, string title, float bili)
        {
            path = file;
            Text = title;
            Size = new Size(900, 500);
            foreach (string c in new[] { "类型", "X1", "Y1", "X2", "Y2", "字号", "文字" })
                Items.Columns.Add(c, c);
            FlowLayoutPanel bar = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 32 };
            bar.Controls.AddRange(new Control[] { new Label { Text = "宽", AutoSize = true }, LabelWidth, new Label { Text = "高", AutoSize = true }, LabelHeight, Save });
            Controls.Add(Items);
            Controls.Add(preview);
            Controls.Add(bar);
            if (File.Exists(path))
                foreach (string line in File.ReadAllLines(path).Where(l => l.Trim() != "" && !l.StartsWith("#")))
                {
                    // The split is capped at 7 parts so the text may hold commas:
                    // "S,10,20,100,40,9,a,b" gives the text "a,b".
                    string[] s = line.Split(new[] { ',' }, 7);
                    if (s[0] == "size") { LabelWidth.Text = s[1]; LabelHeight.Text = s[2]; }
                    else Items.Rows.Add(s.Cast<object>().ToArray());
                }
            Save.Click += (o, e) => SaveStyle();
            // The preview repaints only when a grid edit ends; typing in the width or height box
            // does not repaint it.
            Items.CellEndEdit += (o, e) => preview.Invalidate();
            preview.Paint += (o, e) => Draw(e.Graphics);
        }

        LaPaiMember[] Members()
        {
            // Adding "" turns a null cell into "", so rows with no kind are skipped.
            return Items.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow && r.Cells[0].Value + "" != "")
                .Select(r => LaPaiMember.Parse(string.Join(",", r.Cells.Cast<DataGridViewCell>().Select(c => c.Value + "")))).ToArray();
        }

        void Draw(Graphics g)
        {
            try
            {
                // A width or height that is not a number throws FormatException. The catch below
                // then stops the drawing there.
                g.DrawRectangle(Pens.Gray, 0, 0, float.Parse(LabelWidth.Text, CultureInfo.InvariantCulture), float.Parse(LabelHeight.Text, CultureInfo.InvariantCulture));
                foreach (LaPaiMember m in Members())
                {
                    // Lines run corner to corner. Other kinds are drawn as boxes: rectangles in
                    // black, texts and images in light gray.
                    if (m is LaPai_Line) g.DrawLine(Pens.Black, m.Spoint, m.Epoint);
                    else g.DrawRectangle(m is LaPai_Rectangle ? Pens.Black : Pens.LightGray, m.Spoint.X, m.Spoint.Y, m.Width, m.Heigth);
                    // Texts are drawn at their start corner in the form's font, whatever their
                    // size.
                    if (m is LaPai_String || m is LaPai_String1) g.DrawString(m.Text, Font, Brushes.Black, m.Spoint);
                }
            }
            catch (FormatException) { }
        }

        /// <summary>Writes the style to the file and to its .lpys twin.</summary>
        public void SaveStyle()
        {
            // The size line goes first, and loading reads it back into the width and height boxes.
            string[] lines = new[] { "size," + LabelWidth.Text + "," + LabelHeight.Text }.Concat(Members().Select(m => m.ToLine())).ToArray();
            File.WriteAllLines(path, lines);
            File.WriteAllLines(Path.ChangeExtension(path, ".lpys"), lines);
        }
    }
}
