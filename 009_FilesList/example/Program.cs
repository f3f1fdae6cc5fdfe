using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DataTables;
using FilesList;

namespace FilesListExample
{
    /// <summary>
    /// Hosts the sheet tree on the data folder beside the program (数据表\), made on the first run
    /// with one building, one section and two formwork sheets: the tree on the left, the open
    /// sheet's name, layer count and grid on the right, buttons to add and save. Right-click a node
    /// for its menu.
    /// </summary>
    public class ExampleForm : Form
    {
        public readonly TreeViews Tree = new TreeViews { Dock = DockStyle.Left, Width = 260 };
        public readonly MoBan Grid = new MoBan { Dock = DockStyle.Fill };
        public readonly MB_Setup Setup = new MB_Setup { Open_path = "1号楼\\一区\\基础" };

        public ExampleForm()
        {
            Text = "FilesList";
            Size = new Size(900, 600);
            Label name = new Label { AutoSize = true, Location = new Point(8, 9) };
            TextBox layers = new TextBox { Text = "1", Width = 50, Location = new Point(360, 5) };
            ToolStripButton save = new ToolStripButton("保存");
            Grid.Layers = layers;
            if (!Directory.Exists(Application.StartupPath + "\\数据表"))
            {
                Directory.CreateDirectory(Application.StartupPath + "\\数据表\\1号楼\\一区");
                Grid.Rows.Add("基础梁", 4, "(0.3+0.6*2)*6", "0.3*0.6*6", "");
                Grid.SaveTable(Grid, "1号楼\\一区\\基础", "");
                Grid.Rows.Clear();
                Grid.Rows.Add("柱", 12, "0.5*4*3.6", "0.5*0.5*3.6", "");
                layers.Text = "3";
                Grid.SaveTable(Grid, "1号楼\\一区\\柱", "");
            }
            Tree.m_setup = Setup;
            Tree.dgv1 = Grid;
            Tree.label_lbmc = name;
            Tree.textBox_xtcs = layers;
            Tree.save = save;
            Grid.CellValueChanged += (s, e) => save.Enabled = TableSetup.bool_save;
            save.Click += (s, e) =>
            {
                Grid.SaveTable(Grid, Setup.Open_path, "");
                Grid.SaveTemp();
                save.Enabled = TableSetup.bool_save = false;
            };

            ToolStrip bar = new ToolStrip();
            foreach (string add in new[] { "新增栋号", "新增区段", "新增数据表" })
                bar.Items.Add(add, null, (s, e) => Tree.FormAdds(add));
            bar.Items.Add(save);
            Panel head = new Panel { Dock = DockStyle.Top, Height = 32 };
            head.Controls.Add(name);
            head.Controls.Add(new Label { Text = "层数", AutoSize = true, Location = new Point(320, 9) });
            head.Controls.Add(layers);
            Controls.Add(Grid);
            Controls.Add(head);
            Controls.Add(Tree);
            Controls.Add(bar);
            Tree.RefreshTreeView();
            Tree.ExpandAll();
        }

        [STAThread]
        private static void Main()
        {
            Application.Run(new ExampleForm());
        }
    }
}
