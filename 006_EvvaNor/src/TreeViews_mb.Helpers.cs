/*
 * Supplies the tree's node icons, the rename handler that moves template folders and .xml files on
 * disk, the Excel export, and one-line wrappers over WinForms, string and file calls used by the
 * other partial files. Icons sit in pairs so that a depth d uses image d*2 when closed and d*2+1
 * when selected, with the file icons at 6 and 7. Renames and the export both rebuild currentPath
 * through AppendNodeNames, so a node's path is read from its place in the tree. The export reads
 * the grid's headers and widths before walking nodes, and it writes through ExcelHelp.
 */
using System;
using System.Collections;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Microsoft.VisualBasic.FileIO;

namespace EvvaNor
{
    /// <summary>The tree's one-line helpers, its icons, renaming on disk and the Excel export.</summary>
    public partial class TreeViews_mb : TreeView
    {
        /// <summary>The node icons in pairs, closed then open: building, section, floor, template.</summary>
        void InitializeLayout(TreeView n)
        {
            // Assigning a new ImageList drops any earlier one. Images are added in array order, so
            // if one resource is null, every later image moves down one index and the pairs shift.
            n.ImageList = new ImageList();
            foreach (Image i in new Image[] { Resources.栋号0, Resources.栋号1, Resources.区段0, Resources.区段1, Resources.楼层0, Resources.楼层1, Resources.表0, Resources.表1 })
                if (i != null) n.ImageList.Images.Add(i);
        }

        /// <summary>
        /// A rename moves the folder or template file on disk; an empty, invalid or taken name keeps
        /// the old one. The open template follows its file.
        /// </summary>
        void HandleAfterLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            // A null label means the edit ended without a change. Cancelling keeps the node's old
            // text.
            if (string.IsNullOrEmpty(e.Label))
            {
                e.CancelEdit = true;
                return;
            }
            // Besides the usual path characters, this also rejects the full-width colon, square
            // brackets and a space.
            if (e.Label.IndexOfAny(new char[] { '\\', '/', ':', '*', '?', '"', '>', '<', '|', '：', '[', ']', ' ' }) != -1)
            {
                e.CancelEdit = true;
                MessageBox.Show("无效的名称，无效的字符：\\ / : * ? \" > < | [ ] 或空格", "命名出错", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            currentPath = "";
            AppendNodeNames(this, e.Node);
            string from = rootPath + currentPath;
            // Drops as many trailing characters as the node's text has, then appends the new
            // label. For example, currentPath "A\B\C" with text "C" and label "D" gives "A\B\D".
            string name = currentPath.Substring(0, currentPath.Length - e.Node.Text.Length) + e.Label;
            // Template file nodes carry a "." in their Name; folder nodes do not.
            bool file = e.Node.Name.Contains(".");
            // A file clash is checked with the .xml extension, because the node paths themselves
            // have none.
            if (file ? File.Exists(rootPath + name + ".xml") : Directory.Exists(rootPath + name))
            {
                e.CancelEdit = true;
                MessageBox.Show("名称不能相同！ ", "命名出错", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // Only the disk is changed here. The node's text takes the new label when the edit is
            // not cancelled.
            if (file) File.Move(from + ".xml", rootPath + name + ".xml");
            else Directory.Move(from, rootPath + name);
            // OpenTemplate and from are both full paths without an extension, so this test matches
            // only when the renamed file is the one shown in the grid.
            if (file && OpenTemplate == from)
                label_lbmc.Text = name.Replace(StringTable.StringTable.f1E52Jtgp3(2044), StringTable.StringTable.f1E52Jtgp3(2050));
        }

        /// <summary>
        /// The statistics and every template below the selected node (or the checked buildings) as
        /// one workbook in StartupPath\导出Excel\, named after the first building and the time.
        /// </summary>
        public void ToExcel()
        {
            ExportCheckedNodes();
            // A table with one row or none is taken as having nothing to export.
            if (TemplateTable.Rows.Count <= 1)
                return;
            // Unsaved grid edits are written to the open template first, so the export reads
            // current data.
            if (TableSetup.bool_save)
                SaveDataGridTable(TemplateGrid, TemplateGrid, "");
            // NodeList is replaced on every export. The statistics sheet goes in first, and
            // BuildRowData appends one entry per template after it.
            NodeList = new ArrayList();
            NodeList.Add(new ArrayList { "标准表", TemplateTable, TemplateTable.Columns.Cast<DataColumn>().Select(c => c.ColumnName).ToArray(),
                new int[] { 200, 100, 100, 100, 100 }, 30, "工程量统计表", "日期:" + DateTime.Now.ToString(" yyyy年MM月dd日"), "", "统计表" });
            // The header texts and widths are taken from the grid once and used for every template
            // sheet.
            string[] heads = TemplateGrid.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText).ToArray();
            int[] widths = TemplateGrid.Columns.Cast<DataGridViewColumn>().Select(c => c.Width).ToArray();
            // In checkbox mode, only checked top-level nodes are exported, each with its subtree.
            // Otherwise only the selected node's subtree is exported.
            if (MB_Setup.bool_checked)
            {
                foreach (TreeNode n in Nodes)
                    if (n.Checked)
                        BuildRowData(n, n.Name, heads, widths);
            }
            else
                BuildRowData(SelectedNode, SelectedNode.Name, heads, widths);
            string path = Application.StartupPath + "\\导出Excel\\";
            // CreateDirectory does nothing when the folder already exists.
            Directory.CreateDirectory(path);
            // The name is the first cell of the statistics table plus the time to the minute. Two
            // exports of the same building in one minute get the same file name.
            new ExcelHelp().MoBanToExcel(path + TemplateTable.Rows[0][0] + "-" + DateTime.Now.ToString("yyyyMMdd-HHmm") + ".xls", NodeList);
        }

        MB_Table OpenTableView(GridTemplate n, GridTemplate o, string path) => n.OpenTable(o, path);
        /// <summary>The open template: the one the label names, full path without extension.</summary>
        string OpenTemplate => rootPath + label_lbmc.Text.Replace(StringTable.StringTable.GetString(1986), StringTable.StringTable.GetString(1992));
        /// <summary>
        /// Saves always go to the template the label names, so the label must be kept in step with
        /// the grid.
        /// </summary>
        internal void SaveDataGridTable(GridTemplate n, GridTemplate o, string ext) => n.SaveTable(o, OpenTemplate, ext);
        void DeleteTempData(GridTemplate n) => n.DeleteTemp();
        void SaveTempData(GridTemplate n) => n.SaveTemp();
        DataTable XmlToDataTable(GridTemplate n, string file) => n.XmlToDataTable_mb(file);
        float[] XmlToNumber(GridTemplate n, string file) => n.XmlToNum(file);
        int TextToInt(string s) => DataGridViewHelper.TextToInt(s);

        Image GetCopyCommand() => Resources.复制;
        Image GetPasteCommand() => Resources.粘贴;
        Image GetDeleteCommand() => Resources.删除;
        Image GetDefaultCommand() => Resources.新建;
        Image GetAddBuildingCommand() => Resources.新增栋号;
        Image GetStatisticsCommand() => Resources.统计;
        static void SetItemImage(ToolStripItem n, Image o) => n.Image = o;

        static ToolStripItem GetClickedItem(ToolStripItemClickedEventArgs e) => e.ClickedItem;
        static string GetItemText(ToolStripItem n) => n.Text;
        static void CloseDropDown(ContextMenuStrip n) => n.Close();
        static void SetItemEnabled(ToolStripItem n, bool o) => n.Enabled = o;
        static void SetControlText(Control n, string o) => n.Text = o;
        static string GetControlText(Control n) => n.Text;
        static void SetEnabled(Control n, bool o) => n.Enabled = o;
        static DataGridViewRowCollection GetGridRows(DataGridView n) => n.Rows;
        static void ClearGridRows(DataGridViewRowCollection n) => n.Clear();
        static int GetGridRowCount(DataGridView n) => n.RowCount;

        static TreeNode GetSelectedNode(TreeView n) => n.SelectedNode;
        static void SetSelectedNode(TreeView n, TreeNode o) => n.SelectedNode = o;
        static TreeNodeCollection GetTreeNodes(TreeView n) => n.Nodes;
        static bool GetCheckBoxes(TreeView n) => n.CheckBoxes;
        static void SetCheckBoxes(TreeView n, bool o) => n.CheckBoxes = o;
        static TreeNodeCollection GetNodes(TreeNode n) => n.Nodes;
        static TreeNode GetNodeAtIndex(TreeNodeCollection n, int i) => n[i];
        static void AddNode(TreeNodeCollection n, TreeNode o) => n.Add(o);
        // As TreeNodeCollection.Remove does on Windows, the node leaves whichever collection holds it.
        static void RemoveNode(TreeNodeCollection n, TreeNode o) => o.Remove();
        static TreeNode GetNodeParent(TreeNode n) => n.Parent;
        static int GetNodeLevel(TreeNode n) => n.Level;
        static string GetNodeName(TreeNode n) => n.Name;
        static string GetNodeText(TreeNode n) => n.Text;
        static int GetVisibleNodeCount(TreeNode n, bool o) => n.GetNodeCount(o);
        static void SetNodeText(TreeNode n, string o) => n.Text = o;
        static void SetNodeName(TreeNode n, string o) => n.Name = o;
        static void SetToolTipText(TreeNode n, string o) => n.ToolTipText = o;
        static void SetImageIndex(TreeNode n, int o) => n.ImageIndex = o;
        static void SetSelectedImageIndex(TreeNode n, int o) => n.SelectedImageIndex = o;
        static void BeginNodeEdit(TreeNode n) => n.BeginEdit();
        static void ExpandNode(TreeNode n) => n.Expand();

        /// <summary>
        /// This is ordinal string equality, so case and width differences count.
        /// </summary>
        static bool StringEquals(string n, string o) => n == o;
        static bool StringNotEquals(string n, string o) => n != o;
        static bool StringContains(string n, string o) => n.Contains(o);
        static bool EndsWithText(string n, string o) => n.EndsWith(o);
        static int LastIndexOfText(string n, string o) => n.LastIndexOf(o);
        static string ReplaceString(string n, string o, string a) => n.Replace(o, a);
        static string SubstringFrom(string n, int o) => n.Substring(o);
        /// <summary>
        /// The second argument is a length, not an end index. BuildNodes passes separatorIndex + 1
        /// from 0, so the result keeps the separator.
        /// </summary>
        static string SubstringRange(string n, int o, int a) => n.Substring(o, a);
        static string TrimString(string n) => n.Trim();
        static string ToLowerCase(string n) => n.ToLower();
        static int GetStringLength(string n) => n.Length;
        /// <summary>
        /// A null argument gives an empty string, not an exception.
        /// </summary>
        static string ConcatOne(object n) => n + "";
        static string ConcatTwo(object n, object o) => string.Concat(n, o);
        static string ConcatThree(object n, object o, object a) => string.Concat(n, o, a);
        static string ConcatStrings(params string[] n) => string.Concat(n);
        /// <summary>
        /// Null parts concatenate as empty strings.
        /// </summary>
        static string ConcatThreeStrings(string n, string o, string a) => n + o + a;
        static string ConcatArray(object[] n) => string.Concat(n);

        static bool FileExists(string n) => File.Exists(n);
        static bool DirectoryExists(string n) => Directory.Exists(n);
        static void CreateDirectory(string n) => Directory.CreateDirectory(n);
        /// <summary>
        /// Without the overwrite flag, File.Copy throws if the target exists. CopyTemplateFiles
        /// checks first and asks before it calls the overwriting variant.
        /// </summary>
        static void CopyFile(string n, string o) => File.Copy(n, o);
        static void CopyFileOverwrite(string n, string o, bool a) => File.Copy(n, o, a);
        /// <summary>
        /// Entries come back prefixed with the given path, so callers split on the last backslash
        /// to get each name.
        /// </summary>
        static string[] GetFileSystemEntries(string n) => Directory.GetFileSystemEntries(n);
        static DirectoryInfo[] GetSubDirectories(DirectoryInfo n) => n.GetDirectories();
        /// <summary>
        /// The second argument is a search pattern, matched by Directory's wildcard rules.
        /// </summary>
        static FileInfo[] GetDirectoryFiles(DirectoryInfo n, string o) => n.GetFiles(o);
        static string GetName(FileSystemInfo n) => n.Name;
        static string GetFullName(FileSystemInfo n) => n.FullName;
        /// <summary>
        /// These Visual Basic calls can send items to the recycle bin instead of deleting them
        /// outright, as chosen by the options passed in.
        /// </summary>
        static void DeleteFileToRecycle(string n, UIOption o, RecycleOption a) => FileSystem.DeleteFile(n, o, a);
        static void DeleteDirectoryToRecycle(string n, UIOption o, RecycleOption a) => FileSystem.DeleteDirectory(n, o, a);
        static void StartProcess(string n) => Process.Start(n);

        static DialogResult ShowMessageWithButtons(string n, string o, MessageBoxButtons a, MessageBoxIcon b) => MessageBox.Show(n, o, a, b);
        static void ShowMessage(string n) => MessageBox.Show(n);
        static string GetExceptionMessage(Exception n) => n.Message;
    }
}
