/*
 * Exercises the sheet tree inside the example form, on the data folder the form builds beside the
 * program. The constructor deletes any old data folder and clears TableSetup's static flags before
 * making the form, so each test starts from freshly built data. Dispose closes every open form,
 * stops answering message boxes, and deletes the data and export folders. Node walks a backslash
 * path from the root nodes. Menu selects a node and fires a context-menu item by its text. Click
 * raises a left click on a node. Together they drive the tree as a user would.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DataTables;
using EvvaNor;
using FilesListExample;
using NPOI.HSSF.UserModel;
using Xunit;

namespace Tests.EvvaNor
{
    /// <summary>The sheet tree as its example hosts it, on the data folder the example makes beside the program.</summary>
    [Collection("WinForms")]
    public class FilesListTests : IDisposable
    {
        /// <summary>
        /// Both folders sit under the program's startup folder, so every test uses the same paths.
        /// The WinForms collection keeps those tests from running at the same time.
        /// </summary>
        static readonly string Data = Application.StartupPath + "/数据表", Export = Application.StartupPath + "/导出Excel";
        readonly ExampleForm form;
        /// <summary>
        /// Message boxes are answered with Yes or OK where one is offered, and their captions are
        /// kept for the asserts.
        /// </summary>
        readonly Answers replies = new Answers("Yes", "OK");

        public FilesListTests()
        {
            if (Directory.Exists(Data)) Directory.Delete(Data, true);
            // These flags are static, so they are reset before each form is made.
            TableSetup.bool_save = TableSetup.bool_checked = false;
            form = new ExampleForm();
            form.Show();
            Application.DoEvents();
        }

        public void Dispose()
        {
            // OpenForms is copied to a list first, because closing a form changes that collection
            // while it is being walked.
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Close();
            replies.Dispose();
            Directory.Delete(Data, true);
            if (Directory.Exists(Export)) Directory.Delete(Export, true);
        }

        TreeNode Node(string path)
        {
            TreeNodeCollection c = form.Tree.Nodes;
            TreeNode n = null;
            foreach (string part in path.Split('\\'))
            {
                // Single fails the test if a level has no node with that text, or has two.
                n = c.Cast<TreeNode>().Single(x => x.Text == part);
                c = n.Nodes;
            }
            return n;
        }

        void Menu(string node, string item)
        {
            form.Tree.SelectedNode = Node(node);
            ContextMenuStrip menu = form.Tree.contextMenuStrip2;
            ToolStripItem i = menu.Items.Add(item);
            // The item is added to the real menu and the click is raised through ToolStrip's
            // non-public OnItemClicked. The tree's own ItemClicked handler then decides what to do
            // from the item text.
            typeof(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(menu, new object[] { new ToolStripItemClickedEventArgs(i) });
        }

        void Click(string node)
        {
            // Calls OnNodeMouseClick directly with a left click, so the tree's click handling runs
            // without a real mouse.
            DataTables.Ui.Call(form.Tree, "OnNodeMouseClick", new TreeNodeMouseClickEventArgs(Node(node), MouseButtons.Left, 1, 0, 0));
        }

        [Fact]
        public void TheExampleOpensItsSheetAndClickingAnotherOffersToSaveTheEdits()
        {
            Assert.Equal(new[] { "基础", "柱" }, Node("1号楼\\一区").Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(s => s));
            // On load the form opens the sheet 基础. The label shows its path joined with 》, and the
            // grid holds its first row.
            Assert.Equal("1号楼》一区》基础", form.Tree.label_lbmc.Text);
            Assert.Same(Node("1号楼\\一区\\基础"), form.Tree.SelectedNode);
            Assert.Equal("基础梁", form.Grid[0, 0].Value);

            form.Grid[1, 0].Value = "5";
            Click("1号楼\\一区\\柱");
            // Editing a cell and then clicking another sheet must raise exactly one message box,
            // the 保存提示 save prompt, which the replies answer.
            Assert.Equal(new[] { "保存提示" }, replies.Captions);
            Assert.Equal("1号楼》一区》柱", form.Tree.label_lbmc.Text);
            Assert.Equal(new object[] { "柱", "3" }, new[] { form.Grid[0, 0].Value, form.Tree.textBox_xtcs.Text });
            // The saved 基础 file is read back. Its first sum is now the edited count of 5 times 9
            // m2, that is 45.
            Assert.Equal(5 * 9f, form.Grid.XmlToNum(Data + "/1号楼/一区/基础.emb")[0], 3);
        }

        [Fact]
        public void AddsCopiesPastesRenamesAndDeletes()
        {
            form.Tree.SelectedNode = Node("1号楼\\一区");
            form.Tree.FormAdds("新增数据表");
            // Adds put a 1 after the base name, so the first new sheet is 新增数据表1 and the first new
            // section folder is 新增区段1.
            Assert.True(File.Exists(Data + "/1号楼/一区/新增数据表1.emb"));
            Menu("1号楼", "新增区段");
            Assert.True(Directory.Exists(Data + "/1号楼/新增区段1"));

            Menu("1号楼\\一区\\柱", "复制");
            Menu("1号楼\\新增区段1", "粘贴");
            // A pasted copy takes the -复件 suffix in its name.
            Assert.True(File.Exists(Data + "/1号楼/新增区段1/柱-复件.emb"));

            Menu("1号楼\\一区\\基础", "重命名");
            // EndEdit types into the label editor that the rename opened and presses Enter, which
            // commits the new name to disk.
            Window.EndEdit(form.Tree, "承台");
            Assert.True(File.Exists(Data + "/1号楼/一区/承台.emb") && !File.Exists(Data + "/1号楼/一区/基础.emb"));
            // The open sheet stays the one opened last.
            Assert.Equal("1号楼》一区》新增数据表1", form.Tree.label_lbmc.Text);

            Menu("1号楼\\一区\\柱", "删除");
            Assert.False(File.Exists(Data + "/1号楼/一区/柱.emb"));
            Assert.Equal(new[] { "承台", "新增数据表1" }, Node("1号楼\\一区").Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(s => s));

            // A building pasted beside itself gets its sections directly under its copy.
            Menu("1号楼", "复制");
            Menu("1号楼", "粘贴");
            Assert.True(File.Exists(Data + "/1号楼-复件/一区/承台.emb"));
            Assert.Equal(new[] { "一区", "新增区段1" }, Node("1号楼-复件").Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(s => s));

            // A section pasted onto its building goes inside it, on disk and in the tree.
            Menu("1号楼\\一区", "复制");
            Menu("1号楼", "粘贴");
            Assert.True(File.Exists(Data + "/1号楼/一区-复件/承台.emb"));
            Assert.Equal(new[] { "一区", "一区-复件", "新增区段1" }, Node("1号楼").Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(s => s));

            // Deleting a section leaves the open sheet, and its grid, open.
            string open = form.Tree.label_lbmc.Text;
            form.Grid.Rows.Add("梁", 2, "1", "1", "");
            Menu("1号楼\\新增区段1", "删除");
            Assert.Equal(new object[] { open, "梁" }, new[] { form.Tree.label_lbmc.Text, form.Grid[0, 0].Value });

            // Renaming the section that holds the open sheet takes the open sheet along.
            Menu("1号楼\\一区", "重命名");
            Window.EndEdit(form.Tree, "二区");
            // Open_path keeps backslashes while the label uses 》. Both follow the renamed section.
            Assert.Equal(new[] { "1号楼》二区》新增数据表1", "1号楼\\二区\\新增数据表1" }, new[] { form.Tree.label_lbmc.Text, form.Tree.m_setup.Open_path });

            // Statistics head a new or a pasted building with its own name.
            Menu("1号楼", "新增栋号");
            foreach (string building in new[] { "新增栋号1", "1号楼-复件" })
            {
                Menu(building, "统计");
                // Earlier statistics forms stay open, so Last picks the one just opened. The bw of
                // its first row is the building name.
                Assert.Equal(building, Application.OpenForms.OfType<NumForm>().Last().Records.Rows[0]["bw"]);
            }
        }

        [Fact]
        public void AReorderIsSavedAndComesBackOnRefresh()
        {
            // Sheets reads the section's children again on each call, so it shows the tree as it
            // is after each change.
            string[] Sheets() => Node("1号楼\\一区").Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray();
            TreeNode moving = Node("1号楼\\一区\\" + Sheets()[1]), target = Node("1号楼\\一区\\" + Sheets()[0]);
            string[] expected = { moving.Text, target.Text };
            // The drop point is two pixels inside the target node, converted to screen coordinates
            // because DragEventArgs carries screen positions.
            var at = form.Tree.PointToScreen(new System.Drawing.Point(target.Bounds.X + 2, target.Bounds.Y + 2));
            DataObject data = new DataObject(moving);
            // Dropping the second sheet onto the first moves it ahead, and the order is saved to
            // 文件管理顺序.sz.
            DataTables.Ui.Call(form.Tree, "OnDragDrop", new DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.Move, DragDropEffects.Move));
            Assert.Equal(expected, Sheets());
            Assert.True(File.Exists(Data + "/文件管理顺序.sz"));

            Menu("1号楼", "新增区段");
            form.Tree.RefreshTreeView();
            form.Tree.ExpandAll();
            // After a new section is added and the tree is rebuilt, the saved order still puts the
            // moved sheet first.
            Assert.Equal(expected, Sheets());

            // An empty section, as the order file rebuilds it, keeps its own row in the order.
            DataTable order = new DataTable();
            foreach (string c in new[] { "DH", "FD", "GJ" }) order.Columns.Add(c);
            form.Tree.NodeToTable(form.Tree.Nodes, order);
            // NodeToTable writes one row per node path into the three columns. The empty new
            // section still appears, with DBNull in its third column.
            Assert.Contains(order.Rows.Cast<DataRow>(), r => r[1].Equals("新增区段1") && r[2] is DBNull);

            // Refreshing offers the open sheet's edits for saving before it reloads the sheet.
            form.Grid[1, 0].Value = "7";
            Menu("1号楼", "刷新");
            Assert.Contains("保存提示", replies.Captions);
            // With Yes answered, the grid reloaded after the refresh shows the saved 7.
            Assert.Equal("7", form.Grid[1, 0].Value + "");
        }

        [Fact]
        public void StatisticsAndTheExcelExportSumEachSheetTimesItsLayers()
        {
            // The tree is read from the folders (no order file yet).
            Menu("1号楼", "统计");
            NumForm f = Application.OpenForms.OfType<NumForm>().Single();
            DataTable t = f.Records;
            Assert.Equal("1号楼", t.Rows[0]["bw"]);
            // 基础: 4 x 9 m2 and 4 x 1.08 m3; 柱: 12 x 7.2 m2 and 12 x 0.9 m3 on 3 layers.
            DataRow basis = t.Rows.Cast<DataRow>().Single(r => r["bw"] + "" == "一区\\基础");
            // 36 is 4 x 9 and 4.32 is 4 x 1.08. A sheet on one layer gets no note in bz.
            Assert.Equal(new object[] { "36", "4.32", DBNull.Value }, new[] { basis["mbl"], basis["tl"], basis["bz"] });
            DataRow total = t.Rows[t.Rows.Count - 1];
            // 36 + 12 x 7.2 x 3 = 36 + 259.2 = 295.2 m2, and 4.32 + 12 x 0.9 x 3 = 4.32 + 32.4 =
            // 36.72 m3.
            Assert.Equal(new[] { "295.2", "36.72" }, new[] { total["mbl"] + "", total["tl"] + "" });
            // 柱 is counted on three layers, and its note reads 相同 3 层.
            Assert.Equal("相同 3 层", t.Rows.Cast<DataRow>().First(r => (r["bw"] + "").EndsWith("柱"))["bz"]);

            Menu("1号楼", "导出Excel");
            string file = Directory.GetFiles(Export).Single();
            // The exported file's name starts with the building name and a dash.
            Assert.StartsWith("1号楼-", Path.GetFileName(file));
            HSSFWorkbook book = new HSSFWorkbook(File.OpenRead(file));
            // The workbook has one sheet per tree sheet, named section_sheet, plus the 统计表
            // summary.
            Assert.Equal(new[] { "一区_基础", "一区_柱", "统计表" }, Enumerable.Range(0, book.NumberOfSheets).Select(i => book.GetSheetName(i)).OrderBy(n => n));
            // Records start at row index 3 of the summary, so the last record, the total, is at 3
            // + count - 1 with 295.2 in its second cell.
            Assert.Equal("295.2", book.GetSheet("统计表").GetRow(3 + t.Rows.Count - 1).GetCell(1).ToString());
        }
    }
}
