/*
 * Runs the program's main window through the Window helper. Window builds a temporary template
 * folder, opens the form, answers message boxes, and cleans up when its using block ends. Tests
 * act through toolbar buttons, the tree's context menu and the label editor. They then check the
 * tree, the grid, the files on disk and the captions of the answered boxes. Some tests set static
 * settings on MB_Setup or write a print config file beside the program. That is why the class sits
 * in the WinForms collection, and why the print test deletes that file afterwards only if it did
 * not exist before.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using EvvaNor;
using Xunit;

namespace Tests.EvvaNor
{
    [Collection("WinForms")]
    public class WindowTests
    {
        [Fact]
        public void OpensOnTheTemplateFolderLoadsATemplateAndSavesItsEdits()
        {
            using (Window w = new Window())
            {
                // The tree lists both buildings of the template folder, and with no template open
                // the grid starts disabled.
                Assert.Equal(new[] { "1号楼", "2号楼" }, w.Form.Tree.Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(s => s));
                Assert.False(w.Form.Grid.Enabled);
                // With no template open, the layer count has nothing to save.
                w.Form.Tree.textBox_xtcs.Text = "2";
                Assert.False(w.Button("保存").Enabled);

                // The label names the template to reopen; its leading separator stands for the one
                // the template folder's hidden name ends with.
                w.Form.Tree.label_lbmc.Text = @"\1号楼\一区\基础";
                // RefreshTreeView reopens the template the label names, which enables the grid and
                // fills it from 基础.xml.
                w.Form.Tree.RefreshTreeView();
                GridTemplate g = w.Form.Grid;
                Assert.True(g.Enabled);
                // Cells come back as strings, so the count saved as 2 reads as "2".
                Assert.Equal(new object[] { "梁", "2", "0.3*0.6*5" }, new[] { g[0, 0].Value, g[1, 0].Value, g[2, 0].Value });
                // A freshly loaded template has no edits, so save stays off until a cell changes.
                Assert.False(w.Button("保存").Enabled);

                g[1, 0].Value = "3";
                Assert.True(w.Button("保存").Enabled);
                // Clicking save writes the file and turns the button off again.
                w.Button("保存").PerformClick();
                Assert.False(w.Button("保存").Enabled);
                // 3 beams of 0.9 m3 and 10.5 m2 on 1 layer.
                float[] sums = g.XmlToNum(w.Root + "/1号楼/一区/基础.xml");
                // 3 x 0.3 x 0.6 x 5 = 2.7 and 3 x (0.3 + 0.6 x 2) x 5 = 22.5. The third sum is 0
                // and the fourth is 1, for the one layer, each rounded to three places.
                Assert.Equal(new[] { 2.7f, 22.5f, 0f, 1f }, sums.Select(v => (float)Math.Round(v, 3)));
            }
        }

        [Fact]
        public void AddsNumberedBuildingsAtTheTopFromTheToolbar()
        {
            using (Window w = new Window())
            {
                w.Button("新增栋号").PerformClick();
                // Two clicks add two buildings numbered 1 and 2 after the hidden command name.
                w.Button("新增栋号").PerformClick();
                // Named after the command (hidden: "#3264") and numbered; the folder goes right
                // after the template folder's hidden name, as the tree joins it.
                Assert.Equal(new[] { "#32641", "#32642" }, w.Form.Tree.Nodes.Cast<TreeNode>().Select(n => n.Text).Where(t => t.StartsWith("#")));
                // The building added last is left selected.
                Assert.Equal("#32642", w.Form.Tree.SelectedNode.Text);
                // The folder is Root and the node name joined with no separator between them.
                Assert.True(Directory.Exists(w.Root + "#32641") && Directory.Exists(w.Root + "#32642"));
            }
        }

        [Fact]
        public void TheMenuDeletesABuildingAfterAskingFirst()
        {
            // OK is given so that the delete confirmation is answered and the delete goes ahead.
            using (Window w = new Window("OK"))
            {
                w.Button("新增栋号").PerformClick();
                w.Button("新增栋号").PerformClick();
                w.Form.Tree.SelectedNode = w.Form.Tree.Nodes.Cast<TreeNode>().First(n => n.Text == "#32641");
                w.Menu("删除文件");
                // 删除文件 raises one confirmation titled 提示, and once it is answered the folder is
                // removed.
                Assert.Equal(new[] { "提示" }, w.Replies.Captions);
                Assert.False(Directory.Exists(w.Root + "#32641"));
                // Ordinal order puts the name starting with # ahead of the names starting with a
                // digit.
                Assert.Equal(new[] { "#32642", "1号楼", "2号楼" }, w.Form.Tree.Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(s => s, StringComparer.Ordinal));
                Assert.Equal("#32642", w.Form.Tree.SelectedNode.Text);
                // Selection moves to the remaining added building, and the grid stays disabled
                // because no template is open.
                Assert.False(w.Form.Grid.Enabled);
            }
        }

        [Fact]
        public void TheMenuPastesACopiedSectionIntoABuilding()
        {
            using (Window w = new Window())
            {
                TreeNode from = w.Form.Tree.Nodes.Cast<TreeNode>().First(n => n.Text == "1号楼"), to = w.Form.Tree.Nodes.Cast<TreeNode>().First(n => n.Text == "2号楼");
                // A section as the tree shows it, on the folder its path names: with the stand-in the
                // template folder's hidden name ends with no separator.
                from.Nodes.Add("一区");
                Directory.CreateDirectory(w.Root + "1号楼/一区");
                w.Form.Tree.SelectedNode = from.Nodes[0];
                // 刷新文件 is clicked with the section selected, then 新建文件 with the empty 2号楼
                // selected, and the copy lands under 2号楼.
                w.Menu("刷新文件");
                w.Form.Tree.SelectedNode = to;
                w.Menu("新建文件");
                // The copy's name takes the hidden suffix ("#3470").
                Assert.Equal(new[] { "一区#3470" }, to.Nodes.Cast<TreeNode>().Select(n => n.Text));
                // No message box opens along the way.
                Assert.Empty(w.Replies.Captions);
            }
        }

        [Fact]
        public void TheMenuTurnsCheckBoxesOnAndOff()
        {
            using (Window w = new Window())
            {
                w.Menu("设置子级全选");
                Assert.True(w.Form.Tree.CheckBoxes && MB_Setup.bool_checked);
                // The same item toggles. The first click turns on both the tree's check boxes and
                // the static flag, and the second turns both off.
                w.Menu("设置子级全选");
                Assert.False(w.Form.Tree.CheckBoxes || MB_Setup.bool_checked);
            }
        }

        [Fact]
        public void ARenameToAnEmptyOrInvalidNameKeepsTheOldOne()
        {
            using (Window w = new Window())
            {
                TreeNode n = w.Form.Tree.Nodes.Cast<TreeNode>().First(x => x.Text == "2号楼");
                w.Form.Tree.SelectedNode = n;
                foreach (string name in new[] { "", "2 号楼" })
                {
                    w.Menu("修改文件名");
                    // Neither the empty name nor the name with a space replaces 2号楼.
                    Window.EndEdit(w.Form.Tree, name);
                    Assert.Equal("2号楼", n.Text);
                }
                Assert.True(Directory.Exists(w.Root + "/2号楼"));
                // Across the two tries the folder keeps its name, and only one 命名出错 box appears.
                Assert.Equal(new[] { "命名出错" }, w.Replies.Captions);
            }
        }

        [Fact]
        public void PrintSettingsAreSavedOnCloseAndShownWhenReopened()
        {
            string file = Application.StartupPath + Global.SysConfig.Path_RPConfig.Replace('\\', '/');
            // had records whether the settings file already existed, so the test deletes only a
            // file it created itself.
            bool had = File.Exists(file);
            using (Window w = new Window())
            {
                // Xstysj is set before the dialog opens. Afterwards the grid's last two columns
                // are expected to be hidden.
                MB_Setup.Xstysj = true;
                int seen = -1;
                // OnDialog runs when the settings dialog shows. It fills the title and margin,
                // unticks the time box, and records PWidth as the dialog sees it. It then closes
                // the dialog, and closing saves the settings.
                Tests.BasePlate.Ui.OnDialog(f =>
                {
                    DataTables.Ui.Field<TextBox>(f, "txt_BT").Text = "二层模板";
                    DataTables.Ui.Field<TextBox>(f, "txt_YMZ").Text = "25";
                    DataTables.Ui.Field<CheckBox>(f, "chk_SysTime").Checked = false;
                    seen = MB_Setup.PWidth;
                    f.Close();
                });
                w.Button("打印设置").PerformClick();

                // The time option hides the grid's last two columns at once.
                Assert.False(w.Form.Grid.Columns["Column_5"].Visible || w.Form.Grid.Columns["Column_6"].Visible);
                // The width the dialog saw equals the sum of the first four column widths.
                Assert.Equal(w.Form.Grid.Columns.Cast<DataGridViewColumn>().Take(4).Sum(c => c.Width), seen);
                MB_Setup.Lb_bt = "";
                MB_Setup.Lb_ymsbj = 0;
                // The static fields are blanked and then read back from the saved file, so the
                // values checked next come from disk.
                MB_Setup.XmlDeserialize(file);
                Assert.Equal("二层模板", MB_Setup.Lb_bt);
                Assert.Equal(25, MB_Setup.Lb_ymsbj);

                SetupForm again = new SetupForm { dgv1 = w.Form.Grid };
                again.Show();
                // A new dialog on the same grid loads the saved title and the unticked time box.
                Assert.Equal("二层模板", DataTables.Ui.Field<TextBox>(again, "txt_BT").Text);
                Assert.False(DataTables.Ui.Field<CheckBox>(again, "chk_SysTime").Checked);

                // An emptied margin keeps its saved value.
                DataTables.Ui.Field<TextBox>(again, "txt_YMZ").Text = "";
                // The closing handler is called directly, as a real close would run it.
                DataTables.Ui.Call(again, "SetupForm_FormClosing", again, new FormClosingEventArgs(CloseReason.UserClosing, false));
                Assert.Equal(25, MB_Setup.Lb_ymsbj);
            }
            if (!had) File.Delete(file);
        }

        [Fact]
        public void TheStairsFormAddsAStairRowOfQuantitiesToTheGrid()
        {
            using (Window w = new Window())
            {
                w.Button("楼梯计算").PerformClick();
                // Open returns the StairsForm opened last, and DoEvents lets it finish showing.
                StairsForm f = w.Open<StairsForm>();
                Application.DoEvents();
                DataTables.Ui.Field<TextBox>(f, "NameBox").Text = "TB2";
                DataTables.Ui.Field<TextBox>(f, "CountBox").Text = "2";
                DataTables.Ui.Field<TextBox>(f, "ResultBox").Text = "260/10";
                DataTables.Ui.Call(f, "ResultBox_Validating", f, new System.ComponentModel.CancelEventArgs());
                // Validating "260/10" copies the part before the slash into the width box.
                Assert.Equal("260", DataTables.Ui.Field<TextBox>(f, "WidthBox").Text);
                // Calculate adds a row to the main grid: the name, the count, and three formula
                // cells.
                DataTables.Ui.Field<Button>(f, "CalculateButton").PerformClick();

                GridTemplate g = w.Form.Grid;
                Assert.Equal(new object[] { "TB2", 2 }, new[] { g[0, 0].Value, g[1, 0].Value });
                DataTable calc = new DataTable();
                // Each formula cell holds text. DataTable.Compute evaluates it, and the result is
                // rounded to four places.
                Func<int, double> value = c => Math.Round(Convert.ToDouble(calc.Compute(g[c, 0].Value + "", "")), 4);
                // Length 300, width 260, height 120, rise 160, 10 steps: slope length 0.397 m.
                Assert.Equal(Math.Round(0.12 * 0.16 * 3.97 + (0.3 * 0.12 + 0.039) * 10 + 0.244 * 0.12, 4), value(2));
                Assert.Equal(Math.Round(0.12 * 3.97 * 0.16 + 0.009 * 10, 4), value(3));
                // 0.26 x 10 x 0.12 = 0.312.
                Assert.Equal(Math.Round(0.26 * 10 * 0.12, 4), value(4));

                // A step entry that is not "width/steps" is pointed out.
                DataTables.Ui.Field<TextBox>(f, "ResultBox").Text = "260";
                DataTables.Ui.Call(f, "ResultBox_Validating", f, new System.ComponentModel.CancelEventArgs());
                Application.DoEvents();
                // An entry without a slash raises one 提示 box.
                Assert.Equal(new[] { "提示" }, w.Replies.Captions);
                // It is also rejected: the entry stays in its box and the width is not overwritten.
                var leave = new System.ComponentModel.CancelEventArgs();
                DataTables.Ui.Field<TextBox>(f, "ResultBox").Text = "2b0/10";
                DataTables.Ui.Call(f, "ResultBox_Validating", f, leave);
                // A letter in the width sets Cancel, which keeps focus in the box.
                Assert.True(leave.Cancel);
                Assert.Equal("260", DataTables.Ui.Field<TextBox>(f, "WidthBox").Text);
                // Put right, so the form can close.
                DataTables.Ui.Field<TextBox>(f, "ResultBox").Text = "260/10";
                // An empty box is pointed out too, and no row is added.
                int rows = g.RowCount;
                DataTables.Ui.Field<TextBox>(f, "HeightBox").Text = "";
                DataTables.Ui.Field<Button>(f, "CalculateButton").PerformClick();
                Application.DoEvents();
                // The empty height raises the third 提示, after one from each of the two bad step
                // entries.
                Assert.Equal(new[] { "提示", "提示", "提示" }, w.Replies.Captions);
                Assert.Equal(rows, g.RowCount);
            }
        }

        [Fact]
        public void TheStatisticsFormShowsItsRecordsAndExportsThem()
        {
            DataTable t = new DataTable();
            t.Columns.Add("部位");
            t.Columns.Add("模板量");
            t.Rows.Add("1号楼", "");
            t.Rows.Add("一区\\基础", "10.5");
            NumForm f = new NumForm { Records = t };
            f.Show();
            Application.DoEvents();
            // Row 1, column 1 of the form's grid shows the record's 10.5.
            Assert.Equal("10.5", DataTables.Ui.Field<TongYongBiao>(f, "dataTongYongBiao")[1, 1].Value);

            // The export's folder and file names are hidden: the stand-in's "#" names join up
            // beside the program's folder.
            string folder = Application.StartupPath + "#1088", file = folder + "#1110#1120#1150";
            try
            {
                // Opening the folder afterwards finds no backslash in the hidden name.
                Assert.Throws<ArgumentOutOfRangeException>(() => DataTables.Ui.Field<Button>(f, "buttonExport").PerformClick());
                NPOI.SS.UserModel.ISheet sheet = new NPOI.HSSF.UserModel.HSSFWorkbook(File.OpenRead(file)).GetSheet("#1200");
                // The second record, 10.5, lands on row index 4 of the exported sheet.
                Assert.Equal("10.5", sheet.GetRow(4).GetCell(1).ToString());
            }
            finally
            {
                // This runs even when an assert fails: it closes the form, then deletes the
                // exported file and then its folder.
                f.Close();
                File.Delete(file);
                Directory.Delete(folder);
            }
        }
    }
}
