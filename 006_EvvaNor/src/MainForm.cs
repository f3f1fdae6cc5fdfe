using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DataTables;
using Publics;

namespace EvvaNor
{
    /// <summary>
    /// The program's main window: the template tree on the left; the open template's name, layer
    /// count and grid on the right; a tool strip with the commands. The print settings saved by
    /// earlier runs are read first.
    /// </summary>
    public class MainForm : Form
    {
        public readonly TreeViews_mb Tree = new TreeViews_mb();
        public readonly GridTemplate Grid = new GridTemplate { Dock = DockStyle.Fill };
        public readonly ToolStrip Bar = new ToolStrip();
        readonly Label name = new Label { AutoSize = true, Location = new Point(8, 9) };
        readonly TextBox layers = new TextBox { Text = "1", Width = 50, Location = new Point(360, 5) };
        readonly ToolStripButton save = new ToolStripButton("保存") { Enabled = false };

        public MainForm()
        {
            MB_Setup.XmlDeserialize(Application.StartupPath + Global.SysConfig.Path_RPConfig);
            Text = "EvvaNor";
            Size = new Size(1100, 700);
            StartPosition = FormStartPosition.CenterScreen;

            Tree.Dock = DockStyle.Fill;
            Tree.TemplateGrid = Grid;
            Tree.label_lbmc = name;
            Tree.textBox_xtcs = layers;
            Tree.save = save;
            Grid.Layers = layers;
            Grid.CellValueChanged += (s, e) => save.Enabled = TableSetup.bool_save;
            Grid.RowsAdded += (s, e) => save.Enabled = TableSetup.bool_save;
            Grid.RowsRemoved += (s, e) => save.Enabled = TableSetup.bool_save;
            // Only an open template (the tree enables the grid for one) has layers to save.
            layers.TextChanged += (s, e) => { if (Grid.Enabled) save.Enabled = TableSetup.bool_save = true; };
            save.Click += (s, e) =>
            {
                Tree.SaveDataGridTable(Grid, Grid, "");
                Grid.SaveTemp();
                save.Enabled = TableSetup.bool_save = false;
            };

            Bar.Items.Add("新增栋号", null, (s, e) => Tree.FormAdds(StringTable.StringTable.f1E52Jtgp3(3264)));
            Bar.Items.Add("新增区段", null, (s, e) => Tree.FormAdds(StringTable.StringTable.f1E52Jtgp3(3312)));
            Bar.Items.Add("新增模板", null, (s, e) => Tree.FormAdds(StringTable.StringTable.f1E52Jtgp3(3324)));
            Bar.Items.Add(save);
            Bar.Items.Add("楼梯计算", null, (s, e) => new StairsForm { dgv = Grid }.Show(this));
            Bar.Items.Add("打印设置", null, (s, e) => new SetupForm { dgv1 = Grid }.ShowDialog(this));
            Bar.Items.Add("导出Excel", null, (s, e) =>
            {
                // As the tree's menu does for the same command.
                try { Tree.ToExcel(); }
                catch (Exception ex) { MessageBox.Show(ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk); }
            });

            Panel head = new Panel { Dock = DockStyle.Top, Height = 32 };
            head.Controls.Add(name);
            head.Controls.Add(new Label { Text = "层数", AutoSize = true, Location = new Point(320, 9) });
            head.Controls.Add(layers);
            SplitContainer split = new SplitContainer { Dock = DockStyle.Fill };
            split.Panel1.Controls.Add(Tree);
            split.Panel2.Controls.Add(Grid);
            split.Panel2.Controls.Add(head);
            Controls.Add(split);
            Controls.Add(Bar);
            split.SplitterDistance = 260;

            // The tree's folder is made on the first run.
            Directory.CreateDirectory(EssInfo.userPath + StringTable.StringTable.GetString(1932));
            Tree.RefreshTreeView();
        }
    }
}
