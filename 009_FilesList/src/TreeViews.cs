using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic.FileIO;
using DataTables;

namespace FilesList
{
    /// <summary>
    /// 左侧文件管理窗体
    /// </summary>
    public class TreeViews : TreeView
    {
        /// <summary>
        /// Open_path holds the open sheet's path relative to the data folder, without the .emb
        /// extension; for example "A\B\s" maps to the file gjbPath + "A\B\s.emb".
        /// </summary>
        public MB_Setup m_setup;
        /// <summary>
        /// Grid that shows the open sheet; this class loads and saves sheets through its OpenTable
        /// and SaveTable, and its columns supply the headers for the export.
        /// </summary>
        public MoBan dgv1;
        /// <summary>
        /// Shows Open_path with "》" in place of each backslash, so "A\B\s" reads "A》B》s".
        /// </summary>
        public Label label_lbmc; //栋号显示
        public TextBox textBox_xtcs; //层数
        public ToolStripButton save; //保存按钮

        /// <summary>
        /// Rebuilt on every right click, and a single ItemClicked handler dispatches on the clicked
        /// item's text, so the menu texts double as command names.
        /// </summary>
        public ContextMenuStrip contextMenuStrip2 = new ContextMenuStrip();
        private Document doc = new Document();
        //数据文件目录
        string gjbPath = Application.StartupPath + "\\数据表\\";
        /// <summary>
        /// Saved node order, written as DataTable XML by BinarySerialize; whether it exists decides
        /// which build ShowTreeView uses.
        /// </summary>
        private string path_table = Application.StartupPath + "\\数据表\\文件管理顺序.sz"; //目录顺序文件

        /// <summary>
        /// The builders prepend to these strings, so each caller sets them to "" first; otherwise
        /// the old path stays glued to the end of the new one.
        /// </summary>
        private string nodePath, nodeParentPath;

        /// <summary>
        /// Pending copy: [0] the source level as text, [1] the full source path without extension,
        /// [2] the node text, [3] ".emb" for a sheet or "" for a folder; an empty [1] means there
        /// is nothing to paste.
        /// </summary>
        private string[] cop = { "", "", "", "" }; //复制

        // 构件数导出
        private ArrayList arrL; //统计
        /// <summary>
        /// Statistics rows with string columns bw, mbl, tl and bz, rebuilt from scratch by
        /// GetNumTable on each statistics or export run.
        /// </summary>
        private DataTable Num_table; //统计表
        /// <summary>
        /// Running totals over the sheets of one top-level node; tongji writes them into the total
        /// row and then resets them to zero.
        /// </summary>
        private float mbl_hj = 0; //平法统计值
        private float tl_hj = 0;
        /// <summary>
        /// Re-entry guard: setting a child's Checked inside AfterCheck raises AfterCheck again, and
        /// this flag makes those nested calls return at once.
        /// </summary>
        private bool tv_ok = true; //文件列表中的复选框不影响构件中的
        /// <summary>
        /// Only sets appearance and wires events; no nodes are loaded until the host calls
        /// RefreshTreeView.
        /// </summary>
        public TreeViews()
        {
            // Needed for DragEnter and DragDrop to fire, which the sibling reordering depends on.
            this.AllowDrop = true;
            this.Anchor = ((AnchorStyles) (((AnchorStyles.Top | AnchorStyles.Bottom) |
                                           AnchorStyles.Left) | AnchorStyles.Right));
            // Owner drawing is switched on, but treeView_DrawNode sets DrawDefault, so the system
            // still draws every node.
            this.DrawMode = TreeViewDrawMode.OwnerDrawAll; //状态处理方式，颜色，线条,全部
            this.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular,
                System.Drawing.GraphicsUnit.Point, ((byte) (134)));
            // Keeps the selected node highlighted while focus is in the grid, so the user can see
            // which sheet is open.
            this.HideSelection = false;
            this.ItemHeight = 22;
            // Lets the user rename in place; treeView1_AfterLabelEdit then renames the folder or
            // file on disk to match.
            this.LabelEdit = true; //可编辑  ,选中节点上写字
            // 事件
            this.AfterCheck += this.treeView1_AfterCheck;
            this.AfterCollapse +=
                new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterCollapse); //收缩更改图标事件
            this.DrawNode +=
                new System.Windows.Forms.DrawTreeNodeEventHandler(this.treeView_DrawNode); //重画 Node 事件
            this.ItemDrag +=
                new System.Windows.Forms.ItemDragEventHandler(this.treeView1_ItemDrag); //左键按下时事件
            this.DragDrop +=
                new System.Windows.Forms.DragEventHandler(this.treeView1_DragDrop);
            this.DragEnter +=
                new System.Windows.Forms.DragEventHandler(this.treeView1_DragEnter);
            this.MouseDown +=
                new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseDown);
            this.NodeMouseClick +=
                new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.treeView1_NodeMouseClick);
            this.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.treeView1_AfterLabelEdit);
            //
            this.contextMenuStrip2.ItemClicked +=
                new System.Windows.Forms.ToolStripItemClickedEventHandler(this.contextMenuStrip2_ItemClicked);
        }
        #region 事件

        //刷新，展开
        public void RefreshTreeView()
        {
            // Order of steps: rebuild the nodes, load the sheet named by Open_path, then select
            // that sheet's node. If OpenTable returns null, OpenTableOK is skipped and the label
            // and save state stay as they were.
            ShowTreeView();
            //打开缺省料表
            MB_Table dt = dgv1.OpenTable(dgv1, this.gjbPath + this.m_setup.Open_path);
            if (dt != null) OpenTableOK(m_setup.Open_path, dt);
            this.ExpandNode(this.m_setup.Open_path);
        }

        /// <summary>
        /// Either build clears Nodes first, so calling it again never duplicates nodes.
        /// </summary>
        private void ShowTreeView()
        {
            // With a saved order the order-merged build is used; without one, the folders are
            // listed in the order the file system returns them.
            if (File.Exists(path_table))
            {
                Nodes.Clear(); //有则清空
                ToTreeView(); //转为树目录
                return;
            }

            DirectoryInfo dir = new DirectoryInfo(this.gjbPath);
            Nodes.Clear(); //有则清空
            //添加顶级目录进入树视图控件中
            TreeNode TN;
            // Only subfolders of the data folder become top-level nodes; .emb files lying directly
            // in the data folder get no node in this build.
            foreach (DirectoryInfo d in dir.GetDirectories())
            {
                TN = new TreeNode();
                TN.Text = d.Name;
                TN.Name = d.Name; //构件完整文件名
                TN.ToolTipText = d.Name;
                TN.ImageIndex = 0;
                // Icons come in closed/open pairs by level: 0/1 for top level, 2/3 and 4/5 for the
                // next folder levels, and 6/7 for sheets, as TraversingCatalog's level*2+2 also
                // gives.
                TN.SelectedImageIndex = 1; //填项目有发散状图标    
                Nodes.Add(TN);

                //再遍历子目录，添加
                TraversingCatalog(TN, this.gjbPath + TN.Text);
            }

            TN = null;
        }

        /// <summary>
        /// Selects a node by walking keys one level at a time; for "A\B\s" it looks up Nodes["A"],
        /// then "A\B", then "A\B\s" or "A\B\s.emb" among the children. A key missing at some level
        /// leaves TN where it was and the walk goes on, and any exception is swallowed, leaving the
        /// selection unchanged.
        /// </summary>
        private void ExpandNode(string path)
        {
            try
            {
                // Accepts full paths as well: the data folder prefix is stripped, so the keys
                // compared below are relative.
                path = path.Replace(gjbPath, "");
                //展开目录节点
                String[] sList = path.Split('\\');
                string s1 = sList[0];
                TreeNode TN = this.Nodes[s1];
                // An unknown top-level name selects nothing.
                if (TN == null) return;
                for (int j = 1; j < sList.Length; j++)
                {
                    s1 += "\\" + sList[j];
                    if (TN.Nodes[s1] != null)
                        TN = TN.Nodes[s1];
                    else if (TN.Nodes[s1 + ".emb"] != null)
                        TN = TN.Nodes[s1 + ".emb"];
                }

                this.SelectedNode = TN;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Runs only after a successful load: it records the new path and label, takes a fresh
        /// snapshot of the grid for later change detection, and clears the dirty flag and the save
        /// button, in that order.
        /// </summary>
        private void OpenTableOK(string open_path, MB_Table table)
        {
            this.label_lbmc.Text = open_path.Replace("\\", "》");
            m_setup.Open_path = open_path;
            this.dgv1.DeleteTemp();
            this.dgv1.SaveTemp(); //缓存，用于是否被修改参照
            TableSetup.bool_save = false;
            save.Enabled = false;
        }

        //左键拖动节点，右键菜单
        private void treeView1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Handles right clicks only on empty space, giving a short menu; clicks that land on a
            // node are handled by treeView1_NodeMouseClick instead.
            TreeNode tmpNode = new TreeNode();
            Point p = new Point();
            p.X = e.X;
            p.Y = e.Y;
            // GetNodeAt returns null when the point hits no node, which is the only case acted on
            // here.
            tmpNode = this.GetNodeAt(p);
            if (tmpNode == null)
                if (e.Button == MouseButtons.Right)
                {
                    this.contextMenuStrip2.Items.Clear();
                    // "多选项" toggles the check boxes used by export and statistics, and "刷新" saves
                    // the order and rebuilds the tree.
                    string[] clicks = { "打开文件位置", "新增栋号", "多选项", "刷新" };
                    foreach (string click in clicks)
                    {
                        ToolStripMenuItem b = new ToolStripMenuItem();
                        b.Text = click;
                        this.contextMenuStrip2.Items.Add(b);
                    }

                    this.contextMenuStrip2.Show(Control.MousePosition.X, Control.MousePosition.Y);
                }
        }


        //右键菜单：0根目录 1.栋目录 2楼层目录 3构件文件 
        private void treeView1_NodeMouseClick(object sender, System.Windows.Forms.TreeNodeMouseClickEventArgs e)
        {
            // The screen position is taken before any save prompt or load below, and the menu
            // opens there.
            int x = Control.MousePosition.X;
            int y = Control.MousePosition.Y;
            // Selecting the clicked node, on right clicks as well, makes every menu action work on
            // that node through SelectedNode.
            SelectedNode = e.Node;

            // Sheet nodes are recognised by ".emb" in their key; clicking a folder only opens the
            // menu.
            if (e.Node.Name.Contains(".emb"))
            {
                nodePath = "";
                // Builds the text path, for example "A\B\s" for sheet s under B under A, the same
                // form as Open_path.
                selectNodePath(this, e.Node);
                // Clicking the sheet that is already open does nothing, so its edits stay in the
                // grid.
                if (m_setup.Open_path != nodePath)
                {
                    // The prompt appears only when the grid is dirty and the open sheet's file
                    // still exists; answering No drops the edits, because the new sheet replaces
                    // the grid.
                    if (TableSetup.bool_save)
                        if (File.Exists(Application.StartupPath + "\\数据表\\" + m_setup.Open_path + ".emb"))
                        {
                            DialogResult result = MessageBox.Show(label_lbmc.Text + " 已修改是否保存？  ", "保存提示",
                                MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                            if (result == DialogResult.Yes) dgv1.SaveTable(dgv1, m_setup.Open_path, "");
                        }

                    // Icons are switched from the old path to the new one before the load, by
                    // matching node texts.
                    gengxinjiediantupian(m_setup.Open_path, nodePath);
                    // On a null result OpenTableOK is skipped, so Open_path and the label still
                    // name the previous sheet.
                    MB_Table dt = dgv1.OpenTable(dgv1, this.gjbPath + nodePath);
                    if (dt != null) OpenTableOK(nodePath, dt);
                }
            }

            // Menu contents depend on depth: top-level nodes get every item, second-level nodes
            // lose 新增栋号, 导出Excel and 统计, and third-level nodes also lose 新增区段.
            if (e.Button == MouseButtons.Right)
            {
                contextMenuStrip2.Items.Clear();
                string[] clicks = null;
                if (e.Node.Level == 0) //根
                {
                    // Export and statistics are offered only on top-level nodes, which
                    // TraversalFile treats as the 栋 whose subtree is collected.
                    string[] clicks2 = { "打开文件位置", "新增栋号", "新增区段", "新增数据表", "复制", "粘贴", "删除", "重命名", "导出Excel", "统计" };
                    clicks = clicks2;
                }
                else if (e.Node.Level == 1) //栋
                {
                    string[] clicks2 = { "打开文件位置", "新增区段", "新增数据表", "复制", "粘贴", "删除", "重命名" };
                    clicks = clicks2;
                }
                else if (e.Node.Level == 2) //层
                {
                    string[] clicks2 = { "打开文件位置", "新增数据表", "复制", "粘贴", "删除", "重命名" };
                    clicks = clicks2;
                }

                foreach (string click in clicks)
                    if (click.Length > 1)
                    {
                        ToolStripMenuItem b = new ToolStripMenuItem();
                        // Only some commands get an icon from the resources; the rest are text
                        // only.
                        if (click == "复制") b.Image = Resource1.复制;
                        else if (click == "粘贴") b.Image = Resource1.粘贴;
                        else if (click == "删除") b.Image = Resource1.删除;
                        else if (click == "新增数据表") b.Image = Resource1.新建;
                        else if (click == "新增栋号") b.Image = Resource1.新增栋号;
                        else if (click == "统计") b.Image = Resource1.统计;
                        b.Text = click;
                        this.contextMenuStrip2.Items.Add(b);
                    }

                contextMenuStrip2.Show(x, y);
            }
        }

        //收缩关闭
        private void treeView1_AfterCollapse(object sender, TreeViewEventArgs e)
        {
            // Restores the closed icon on collapse for the first two levels; deeper nodes keep the
            // icon they have.
            if (e.Node.Level == 0)
                e.Node.ImageIndex = 0;
            else if (e.Node.Level == 1)
                e.Node.ImageIndex = 2;
        }

        //输入名字回应
        private void treeView1_AfterLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
        {
            // A null label means the edit ended with no new text, so nothing is renamed; the
            // message shows only if the node's own text is blank.
            if (e.Label == null || e.Label.Length == 0)
            {
                e.CancelEdit = true; //取消
                if (e.Node.Text.Trim() == "") MessageBox.Show("名称不能为空", "命名出错", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            else if (e.Label.IndexOfAny(new char[] { '\\', '/', ':', '*', '?', '"', '>', '<', '|', '：', '[', ']', ' ' }) ==
                     -1)
            {
                e.Node.EndEdit(false);

                //改路径
                nodePath = "";
                // Inside AfterLabelEdit the node still carries its old Text, so nodePath is the
                // old path; renaming B under A to C gives nodePath "A\B", nodeParentPath "A\" and
                // newpath gjbPath + "A\C".
                selectNodePath(this, e.Node);
                nodeParentPath = "";
                selectNodeParentPath(this, e.Node);
                string newpath = gjbPath + nodeParentPath + e.Label;
                // Folders and sheets part here, because a sheet's file name needs the .emb
                // extension added on both sides of the move.
                if (!e.Node.Name.Contains(".emb"))
                {
                    // An existing folder with the new name cancels the edit, so the label never
                    // differs from the folder on disk.
                    if (!Directory.Exists(newpath))
                    {
                        Directory.Move(gjbPath + nodePath, newpath);
                        // The node's key, and the open sheet when it lies inside, follow the folder.
                        e.Node.Name = nodeParentPath + e.Label;
                        // The trailing backslash in the test keeps "A\B" from matching a sheet
                        // under "A\BB"; with the rename above, Open_path "A\B\s" becomes "A\C\s".
                        if (m_setup.Open_path.StartsWith(nodePath + "\\"))
                        {
                            m_setup.Open_path = e.Node.Name + m_setup.Open_path.Substring(nodePath.Length);
                            label_lbmc.Text = m_setup.Open_path.Replace("\\", "》");
                        }
                    }
                    else
                    {
                        MessageBox.Show("名称不能相同！ ", "命名出错", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        e.CancelEdit = true; //取消更改
                    }
                }
                else //料表重命名
                {
                    // The clash test and the move both add .emb; for example "A\s" renamed to t
                    // moves gjbPath + "A\s.emb" to gjbPath + "A\t.emb".
                    if (!File.Exists(newpath + ".emb"))
                    {
                        File.Move(gjbPath + nodePath + ".emb", newpath + ".emb");

                        // The open sheet follows its file; renaming another leaves it open.
                        if (m_setup.Open_path == nodePath)
                        {
                            label_lbmc.Text = nodeParentPath.Replace("\\", "》") + e.Label;
                            m_setup.Open_path = nodeParentPath + e.Label;
                        }
                    }
                    else
                    {
                        MessageBox.Show("构件名称不能相同！ ", "命名出错", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        e.CancelEdit = true; //取消更改
                    }
                }
            }
            else
            {
                // Any other bad character cancels the edit and lists the forbidden characters.
                e.CancelEdit = true;
                MessageBox.Show("无效的名称，无效的字符：\\ / : * ? \" > < | [ ] 或空格", "命名出错", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        //设置菜单项点击事件
        private void contextMenuStrip2_ItemClicked(object sender, System.Windows.Forms.ToolStripItemClickedEventArgs e)
        {
            // Dispatches on the clicked item's text; an exception from any command is shown in a
            // message box and leaves the tree as that command left it.
            try
            {
                // The menu is closed first, so the label edit and dialogs started below do not
                // open underneath it.
                contextMenuStrip2.Close();
                if (e.ClickedItem.Text == "重命名")
                {
                    // Only starts the edit; treeView1_AfterLabelEdit checks the name and renames
                    // on disk when the edit ends.
                    SelectedNode.BeginEdit();
                }
                else if (e.ClickedItem.Text == "多选项") //实现复选，不影响删除
                {
                    // The state is mirrored into TableSetup.bool_checked, which export and
                    // statistics read to choose between the checked nodes and the selected node.
                    if (CheckBoxes)
                        CheckBoxes = false;
                    else
                        CheckBoxes = true;
                    TableSetup.bool_checked = CheckBoxes;
                }
                else if (e.ClickedItem.Text == "打开文件位置")
                {
                    dakaiwenjianweizhi(SelectedNode);
                }
                else if (e.ClickedItem.Text == "刷新")
                {
                    // The current order is saved before the rebuild, so the rebuild keeps it,
                    // including nodes added since the last save. The open sheet is reloaded, so
                    // its edits are offered for saving first.
                    ToDatatable();
                    // Short-circuit evaluation means the prompt appears only when the grid is
                    // dirty.
                    if (TableSetup.bool_save && MessageBox.Show(label_lbmc.Text + " 已修改是否保存？  ", "保存提示",
                            MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) == DialogResult.Yes)
                        dgv1.SaveTable(dgv1, m_setup.Open_path, "");
                    RefreshTreeView();
                }
                else if (e.ClickedItem.Text.Contains("新增"))
                {
                    // Every "新增…" text is routed here; Adds has branches only for 新增栋号, 新增区段 and
                    // 新增数据表.
                    Adds(SelectedNode, e.ClickedItem.Text);
                }
                else if (e.ClickedItem.Text == "复制")
                    Copys(SelectedNode);
                else if (e.ClickedItem.Text == "粘贴" && cop[1] != "") Pastes(SelectedNode);
                else if (e.ClickedItem.Text == "删除")
                {
                    //先删除文件
                    Delete(SelectedNode); //删物理目录

                    // SelectedNode is read again after the removal. If it names an existing sheet
                    // file, that sheet is opened; otherwise, once the open sheet's file is gone
                    // too, the grid is emptied and the label asks for a sheet.
                    nodePath = "";
                    selectNodePath(this, SelectedNode); //取path
                    if (!File.Exists(gjbPath + nodePath + ".emb"))
                    {
                        // If the open sheet's file survived the deletion, the grid keeps showing
                        // it.
                        if (File.Exists(gjbPath + m_setup.Open_path + ".emb")) return;
                        label_lbmc.Text = "请打开料表";
                        dgv1.Rows.Clear();
                    }
                    else
                    {
                        MB_Table dt = dgv1.OpenTable(dgv1, this.gjbPath + nodePath);
                        if (dt != null) OpenTableOK(nodePath, dt);
                        m_setup.Open_path = nodePath;
                    }
                }
                else if (e.ClickedItem.Text == "统计")
                {
                    XiangMuTongJi();
                }
                else if (e.ClickedItem.Text == "导出Excel")
                {
                    ToExcel();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        //打开文件位置
        private void dakaiwenjianweizhi(TreeNode SelectedNode)
        {
            // Opens the node's folder in the system shell; a sheet node is replaced by its parent
            // folder, and a null node or a missing folder opens the data folder itself.
            string path = "";
            if (SelectedNode != null)
            {
                if (SelectedNode.Name.Contains(".emb")) SelectedNode = SelectedNode.Parent;
                nodePath = "";
                selectNodePath(this, SelectedNode);
                path = this.gjbPath + nodePath;
            }

            if (path == "" || !Directory.Exists(path))
            {
                System.Diagnostics.Process.Start(this.gjbPath);
            }
            else
                System.Diagnostics.Process.Start(path);
        }

        //右键菜单里的选项
        #region 删除

        private void Delete(TreeNode SelectedNode)
        {
            // The prompt text and the file-or-folder test read the control's SelectedNode, while
            // the path comes from the parameter; the only caller passes SelectedNode, so both name
            // the same node. Cancel changes nothing.
            DialogResult result = MessageBox.Show(
                "确定要删除<" + this.SelectedNode.Text + ">数据吗？此操作不能恢复！ ", "删除数据",
                MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
            if (result == DialogResult.OK)
            {
                nodePath = "";
                selectNodePath(this, SelectedNode);
                if (this.SelectedNode.Name.Contains(".emb"))
                {
                    // The Visual Basic FileSystem helper sends the item to the recycle bin and
                    // shows a dialog only on error.
                    FileSystem.DeleteFile(gjbPath + nodePath + ".emb", UIOption.OnlyErrorDialogs,
                        RecycleOption.SendToRecycleBin);
                }
                else
                {
                    FileSystem.DeleteDirectory(gjbPath + nodePath, UIOption.OnlyErrorDialogs,
                        RecycleOption.SendToRecycleBin);
                }

                // The node leaves its parent's collection, wherever it is (Mono's Nodes.Remove
                // removes only the tree's own top-level nodes).
                SelectedNode.Remove();
            }
        }

        #endregion

        #region 复制粘贴节点

        /// <summary>
        /// 复制文件夹
        /// </summary>
        /// <param name="srcdir">原目录</param>
        /// <param name="desdir">新目录</param>
        /// <param name="Time">时间 = "2006070707"</param>
        /// <returns></returns>
        private bool CopyDirectory(string srcdir = "", string desdir = "", string Time = "")
        {
            // Copies srcdir into desdir recursively and returns true only when the whole call
            // finishes without an exception; an error in a nested call shows a message and returns
            // false to the outer loop, which ignores the result and carries on.
            bool result = false;
            try
            {
                string[] fileOrdirectory;
                string srcfile = "";
                string desfile = "";
                // When desdir already exists, a folder named desdir + Time is created; with the
                // empty Time that recursive calls pass, this re-creates the existing folder, which
                // Directory.CreateDirectory allows.
                if (!Directory.Exists(desdir))
                {
                    Directory.CreateDirectory(desdir.Trim());
                }
                else
                {
                    //新建已存在的目录名后缀+日期
                    Directory.CreateDirectory((desdir + Time).Trim());
                }

                //创建新目录
                fileOrdirectory = Directory.GetFileSystemEntries(srcdir); //返回原目录中的文件名和子文件名
                foreach (string iSrc in fileOrdirectory) //遍历该数组
                {
                    if (Directory.Exists(iSrc)) //判断是不是目录
                    {
                        desfile = desdir + "\\" + Path.GetFileName(iSrc);
                        if (!Directory.Exists(desfile))
                        {
                            Directory.CreateDirectory(desfile);
                        }

                        // Recursion passes no Time; desfile was created just above, so the nested
                        // call takes the existing-folder branch.
                        CopyDirectory(iSrc, desfile); //递归调用
                    }
                    else
                    {
                        srcfile = Path.GetFileName(iSrc);
                        desfile = desdir + "\\" + srcfile;

                        // Every file that already exists at the destination gets its own overwrite
                        // prompt; answering No keeps the destination file.
                        if (File.Exists(desfile))
                        {
                            //删除文件删除
                            if (MessageBox.Show("要复制的文件已经存在,是否覆盖？", "警告",
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) ==
                                DialogResult.Yes)
                                File.Copy(iSrc, desfile, true);
                        }
                        else
                            File.Copy(iSrc, desfile);
                    }
                }

                result = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }

            return result;
        }

        #endregion

        #region 新增只限制栋楼层下级别

        //新建文件夹
        private void xinjianwenjianjia(TreeNode SelectedNode, string itemText, string path0, int imagIndex)
        {
            // Picks the first free number suffix; if 新增栋号1 and 新增栋号2 exist, i is 3 and the folder
            // is 新增栋号3.
            int i = GetPathX(path0 + "\\" + itemText); //文件夹有重名
            string path = path0 + "\\" + itemText + i;
            Directory.CreateDirectory(path);
            TreeNode Node = new TreeNode();
            Node.Text = itemText + i;
            // Keys are relative to the data folder, as the tree built from the folders gives them.
            Node.Name = itemText == "新增栋号" ? Node.Text : SelectedNode.Name + "\\" + Node.Text;
            Node.ImageIndex = imagIndex;
            Node.SelectedImageIndex = imagIndex + 1;
            if (itemText == "新增栋号")
                Nodes.Add(Node);
            else
                SelectedNode.Nodes.Add(Node);
            this.SelectedNode = Node; //选择新节点，确保新节点为空时数据被保存
        } //新增文件夹

        //新建料表
        private void xinjianliaobiao(TreeNode SelectedNode, string itemText)
        {
            // Creates an empty sheet in the target's folder, makes it the open sheet and adds its
            // node; the current edits are offered for saving first because the grid is cleared.
            DialogResult result;
            if (TableSetup.bool_save)
            {
                result = MessageBox.Show(label_lbmc.Text + " 已修改是否保存？  ", "保存提示", MessageBoxButtons.YesNo,
                    MessageBoxIcon.Asterisk);
                if (result == DialogResult.Yes) dgv1.SaveTable(dgv1, m_setup.Open_path, "");
            }

            // A sheet target is replaced by its folder, so the new sheet goes next to it.
            if (SelectedNode.Name.Contains(".emb")) SelectedNode = SelectedNode.Parent;
            // The builder prepends into nodePath without clearing it; Adds sets it to "" before
            // calling this method.
            selectNodePath(this, SelectedNode);
            // First free number: with 新增数据表1.emb present, i is 2.
            int i = GetFileX(gjbPath + nodePath + "\\新增数据表");
            string path = gjbPath + nodePath + "\\新增数据表" + i + ".emb";
            // The grid is emptied only when it holds more than one row.
            if (dgv1.RowCount > 1)
                dgv1.Rows.Clear();
            textBox_xtcs.Text = "1";
            // Saving the emptied grid creates the .emb file, so the new node has a file behind it.
            dgv1.SaveTable(dgv1, nodePath + "\\新增数据表" + i, "");

            dgv1.DeleteTemp();

            TableSetup.bool_save = false;
            save.Enabled = false;
            m_setup.Open_path = nodePath + "\\新增数据表" + i;
            label_lbmc.Text = m_setup.Open_path.Replace("\\", "》");

            TreeNode Node = new TreeNode();
            Node.Text = "新增数据表" + i;
            // The key here is the full file path; its ".emb" is what the click handler uses to
            // treat the node as a sheet.
            Node.Name = path;
            Node.ImageIndex = 6;
            Node.SelectedImageIndex = 7;
            SelectedNode.Nodes.Add(Node);
            this.SelectedNode = Node;
        } //新建料表

        //取文件夹的唯一序号
        private int GetPathX(string path)
        {
            // Returns the smallest i of 1 or more for which path + i is not an existing folder.
            int i = 0;
            string path1 = "";
            do
            {
                i += 1;
                path1 = path + i;
            } while (Directory.Exists(path1));

            return i;
        }

        //取文件的唯一序号
        private int GetFileX(string file)
        {
            // Same search for files: the smallest i of 1 or more for which file + i + ".emb" does
            // not exist.
            int i = 0;
            string path1 = "";
            do
            {
                i += 1;
                path1 = file + i + ".emb";
            } while (File.Exists(path1));

            return i;
        }


        //设置左边窗体菜单，添加新项目
        public void FormAdds(string itemText)
        {
            // Moves the target to the level each command needs before calling Adds, so the toolbar
            // can be used whatever node is selected.
            if (itemText == "新增栋号")
            {
                Adds(null, itemText);
            }
            else
            {
                TreeNode SelectedNode = this.SelectedNode;
                // With nothing selected, a top-level folder is created first, and the new node,
                // which becomes selected, is the target.
                if (SelectedNode == null)
                {
                    Adds(null, "新增栋号");
                    SelectedNode = this.SelectedNode;
                }

                int level = SelectedNode.Level;
                if (itemText == "新增楼层")
                {
                    // "新增楼层" climbs from any depth to the top-level ancestor.
                    if (level == 3) SelectedNode = SelectedNode.Parent.Parent.Parent;
                    else if (level == 2) SelectedNode = SelectedNode.Parent.Parent;
                    else if (level == 1) SelectedNode = SelectedNode.Parent;
                }
                else
                {
                    // A top-level target first gets Adds with "新增楼层", and the selection is read
                    // again afterwards.
                    if (level == 0)
                    {
                        Adds(SelectedNode, "新增楼层");
                        SelectedNode = this.SelectedNode; //上面重新选定
                        level = SelectedNode.Level;
                    }

                    if (itemText == "新增区段")
                    {
                        // A 区段 is added next to the second-level node, so the target climbs to
                        // level 1, and Adds then moves it to the top-level parent.
                        if (level == 3) SelectedNode = SelectedNode.Parent.Parent;
                        else if (level == 2) SelectedNode = SelectedNode.Parent;
                    }
                    else if (itemText == "新增数据表")
                    {
                        // A sheet node at level 3 is replaced by its folder.
                        if (level == 3) SelectedNode = SelectedNode.Parent;
                    }
                }

                Adds(SelectedNode, itemText);
            }
        }

        public void Adds(TreeNode SelectedNode, string itemText)
        {
            // New folders are created under the data folder, or under the target's path for 区段.
            string path0 = gjbPath; //根目录
            int imagIndex = 0;
            // A null target, or 新增栋号 from anywhere, creates a top-level folder with the top-level
            // icon 0.
            if (SelectedNode == null || itemText == "新增栋号")
            {
                xinjianwenjianjia(SelectedNode, itemText, path0, imagIndex);
            }
            else
            {
                // Cleared here for both branches, since xinjianliaobiao prepends into nodePath
                // without clearing it.
                nodePath = "";
                int level = SelectedNode.Level;
                if (itemText == "新增数据表")
                {
                    xinjianliaobiao(SelectedNode, itemText);
                }
                else if (itemText == "新增区段")
                {
                    // From a second-level node the 区段 is created under its top-level parent and
                    // gets the second-level icon 2.
                    if (level == 1) SelectedNode = SelectedNode.Parent;
                    selectNodePath(this, SelectedNode);
                    path0 = path0 + nodePath + "\\";
                    imagIndex = 2;
                    xinjianwenjianjia(SelectedNode, itemText, path0, imagIndex);
                }
            }
        }

        #endregion

        #region 复制粘贴

        /// <summary>
        /// Stores the source in cop, then saves a dirty grid, because the paste copies from disk
        /// and the copy would otherwise lack the unsaved edits of the open sheet.
        /// </summary>
        private void Copys(TreeNode SelectedNode)
        {
            nodePath = "";
            selectNodePath(this, SelectedNode);
            cop[0] = SelectedNode.Level + ""; //级别
            cop[1] = gjbPath + nodePath; //路径
            cop[2] = SelectedNode.Text; //名称
            // Whether the source is a file is decided by an .emb file existing at the node's path,
            // not by the node's key.
            cop[3] = File.Exists(gjbPath + nodePath + ".emb") ? ".emb" : ""; //文件

            if (TableSetup.bool_save)
            {
                dgv1.SaveTable(dgv1, m_setup.Open_path, "");
                TableSetup.bool_save = false;
                save.Enabled = false;
            }
        }

        /// <summary>
        /// Pasting is allowed onto a node of the source's level (as a sibling) or one level up (as
        /// a child); copying a level-1 folder works onto a level-0 node as a child or a level-1
        /// node as a sibling, and is refused onto a level-2 node.
        /// </summary>
        private void Pastes(TreeNode SelectedNode)
        {
            int ji1 = SelectedNode.Level; //复制到节点级
            int ji0 = dgv1.TextToInt(cop[0]); //源级
            if (ji0 < ji1 || ji0 > ji1 + 1)
            {
                MessageBox.Show("复制不成功!");
                return;
            }

            #region 复制

            string name = "", path2 = "";

            nodePath = "";

            if (cop[3] == "")
            {
                selectNodePath(this, SelectedNode);
                // For a sibling paste the last segment is cut and its backslash kept; "A\B"
                // becomes "A\", and a top-level "A" has no backslash, so the Substring gives ""
                // and the copy lands in the data folder.
                if (ji0 == ji1)
                {
                    int index = nodePath.LastIndexOf("\\");
                    nodePath = nodePath.Substring(0, index + 1);
                }
                else nodePath += "\\";

                // At least one "-复件" is always added, even without a clash: "B" becomes "B-复件", or
                // "B-复件-复件" if that already exists.
                name = NoSamePathName(gjbPath + nodePath, cop[2]);
                path2 = gjbPath + nodePath + name;
                CopyDirectory(cop[1], path2);
            }
            else
            {
                // Sheets cannot be pasted onto top-level nodes.
                if (ji1 < 1) return;
                if (SelectedNode.Name.Contains(".emb")) //是修改文件名
                {
                    SelectedNode = SelectedNode.Parent;
                }

                selectNodePath(this, SelectedNode); //路径
                name = NoSameFileName(gjbPath + nodePath + "\\", cop[2], cop[3]);
                path2 = gjbPath + nodePath + "\\" + name + cop[3];
                // No overwrite is needed, because NoSameFileName chose a free name.
                File.Copy(cop[1] + cop[3], path2);
            }

            #endregion

            //复制到树view
            TreeNode Ntv = new TreeNode();
            Ntv.Text = name;
            // Relative key; for a sheet it keeps .emb, as keys from TraversingCatalog do.
            Ntv.Name = path2.Replace(gjbPath, "");
            // The icon pair is the target's level times two, or 6/7 for a sheet; for example, a
            // sibling paste at level 1 gets 2/3.
            int imag = SelectedNode.Level;
            if (cop[3] != "") imag = 3; //文件
            Ntv.ImageIndex = imag * 2;
            Ntv.SelectedImageIndex = imag * 2 + 1;
            // Sibling folder pastes attach to the target's parent, and top-level copies (cop[0]
            // "0") attach to the tree itself.
            if (cop[0] != "0" && ji0 == ji1 && cop[3] == "") SelectedNode = SelectedNode.Parent; //如果同级粘贴区段等，则父节点
            if (cop[0] == "0")
            {
                Nodes.Add(Ntv);
            }
            else
            {
                SelectedNode.Nodes.Add(Ntv);
            }

            if (cop[3] == "") //复制新文件生成树目录
            {
                // A pasted folder gets its child nodes from the copy on disk.
                TraversingCatalog(Ntv, path2);
            }

            cop[1] = "";
        }

        /// <summary>
        /// Appends "-复件" until no folder with the name exists and returns the new name.
        /// </summary>
        private string NoSamePathName(string path, string name)
        {
            do
            {
                name += "-复件";
            } while (Directory.Exists(path + name));

            return name;
        }

        /// <summary>
        /// Same as NoSamePathName, with the suffix suf added for the existence test but not to the
        /// returned name.
        /// </summary>
        private string NoSameFileName(string path, string name, string suf)
        {
            do
            {
                name += "-复件";
            } while (File.Exists(path + name + suf));

            return name;
        }

        #endregion

        //遍历构件文件目录
        private bool TraversingCatalog(TreeNode tn, string path)
        {
            // Adds child nodes for path under tn and returns false when the folder is missing or
            // holds neither subfolders nor .emb files; subfolders come first, then sheets.
            if (!Directory.Exists(path))
            {
                //空目录            
                return false;
            }

            DirectoryInfo dir = new DirectoryInfo(path);
            if (dir.GetDirectories().Length + dir.GetFiles("*.emb").Length == 0)
            {
                return false; //目录为空需要跳入下一个
            }

            //然后遍历 dir 下面的所有文件目录

            int level = tn.Level;
            int i = -1;
            foreach (DirectoryInfo d in dir.GetDirectories())
            {
                i++;
                TreeNode Node = new TreeNode();
                Node.Text = d.Name;
                // tn.Name is already relative, so the Replace leaves this key relative, such as
                // "A\B".
                Node.Name = (tn.Name + "\\" + d.Name).Replace(this.gjbPath, "");
                Node.ToolTipText = d.Name;
                Node.ImageIndex = level * 2 + 2;
                Node.SelectedImageIndex = level * 2 + 3;
                tn.Nodes.Add(Node);
                // tn.Nodes[i] is the node just added, because i counts folders only and all
                // folders are added before any sheet.
                TraversingCatalog(tn.Nodes[i], path + "/" + d.Name);
            }

            FileInfo[] fs = dir.GetFiles("*.emb"); //加载构件
            foreach (FileInfo f in fs)
            {
                // GetFiles with a three-character extension pattern can also match longer
                // extensions, so this keeps only names that end in .emb, ignoring case.
                if (f.Name.ToLower().EndsWith(".emb"))
                {
                    TreeNode Node = new TreeNode();
                    // Removes the four characters of ".emb" from the shown text, while the key
                    // below keeps them.
                    Node.Text = f.Name.Substring(0, f.Name.Length - 4);
                    Node.Name = (tn.Name + "\\" + f.Name).Replace(this.gjbPath, "");
                    Node.ToolTipText = Node.Text;
                    Node.Expand();
                    Node.ImageIndex = 6;
                    Node.SelectedImageIndex = 7;
                    tn.Nodes.Add(Node);
                }
            }

            return true;
        }

        //更新目录树 
        private void gengxinjiediantupian(string path1, string path2)
        {
            //图标更新,并不影响index

            #region 先更新前

            String[] sList = path1.Split('\\');
            // Sets closed icons along the old path and open icons along the new one, matching by
            // node text on the first two levels only. Old "A\B\s" closes A (0) and B (2); new
            // "C\t" opens C (1) and marks t with 6 because its key holds .emb.
            int[] ss = new int[sList.Length];
            try
            {
                // The last segment of the old path is skipped, so the old sheet node's own icon is
                // left as it is.
                for (int i = 0; i < sList.Length - 1; i++)
                {
                    if (i == 0)
                    {
                        ss[i] = -1;
                        for (int j = 0; j < Nodes.Count; j++)
                        {
                            if (Nodes[j].Text == sList[i])
                            {
                                Nodes[j].ImageIndex = 0;
                                ss[i] = j;
                                break;
                            }
                        }
                    }
                    else if (i == 1 && ss[0] > -1)
                    {
                        ss[i] = -1;
                        for (int j = 0; j < Nodes[ss[0]].Nodes.Count; j++)
                        {
                            if (Nodes[ss[0]].Nodes[j].Text == sList[i])
                            {
                                Nodes[ss[0]].Nodes[j].ImageIndex = 2;
                                ss[i] = j;
                                break;
                            }
                        }
                    }
                }
            }
            catch
            {
            }

            #endregion

            #region 再更新后

            String[] sList2 = path2.Split('\\');
            int[] ss2 = new int[sList2.Length];
            // Here the loop runs over every segment, so a sheet directly under a top-level node
            // gets icon 6, while a second-level folder gets 3.
            for (int i = 0; i < sList2.Length; i++)
            {
                if (i == 0)
                {
                    for (int j = 0; j < Nodes.Count; j++)
                    {
                        if (Nodes[j].Text == sList2[i])
                        {
                            Nodes[j].ImageIndex = 1;
                            ss2[i] = j;
                            break;
                        }
                    }
                }
                else if (i == 1 && ss2[0] > -1)
                {
                    for (int j = 0; j < Nodes[ss2[0]].Nodes.Count; j++)
                    {
                        if (Nodes[ss2[0]].Nodes[j].Text == sList2[i])
                        {
                            string name = Nodes[ss2[0]].Nodes[j].Name;
                            Nodes[ss2[0]].Nodes[j].ImageIndex = name.Contains(".emb") ? 6 : 3;
                            ss2[i] = j;
                            break;
                        }
                    }
                }
            }

            #endregion
        }

        #region 获取 节点路径+parent

        /// <summary>
        /// Prepends node texts up to the root, joined by backslashes; sheet s under B under A gives
        /// "A\B\s", with no extension because texts omit it.
        /// </summary>
        private void selectNodePath(TreeView treview, TreeNode node1)
        {
            TreeNode parentnode = new TreeNode();
            parentnode = node1.Parent;
            if (parentnode == null)
            {
                nodePath = nodePath.Insert(0, node1.Text);
            }
            else
            {
                nodePath = nodePath.Insert(0, "\\" + node1.Text);
                selectNodePath(treview, parentnode); //递归
            }
        }

        /// <summary>
        /// Prepends each ancestor's text with a trailing backslash, giving "A\B\" for sheet s under
        /// B under A; a top-level node adds nothing.
        /// </summary>
        private void selectNodeParentPath(TreeView treview, TreeNode node1)
        {
            TreeNode parentnode = new TreeNode();
            parentnode = node1.Parent;
            if (parentnode != null)
            {
                nodeParentPath = nodeParentPath.Insert(0, parentnode.Text + "\\");
                selectNodeParentPath(treview, parentnode); //递归
            }
        }

        #endregion

        #region 导出Excel

        /// <summary>
        /// Builds arrL with a summary descriptor from Num_table first, then one descriptor per
        /// non-empty sheet, and hands the list to ExcelHelp.MoBanToExcel.
        /// </summary>
        public void ToExcel()
        {
            this.arrL = new ArrayList();

            //获取料表dt
            this.GetNumTable();
            // tongji adds a heading row and a total row for each node it counts, so more than one
            // row means at least one node was counted; in check mode with nothing checked the
            // table is empty and nothing is written.
            if (Num_table.Rows.Count > 1) //至少一个构件
            {
                // The grid is saved before the sheet files are read for the per-sheet tabs.
                if (TableSetup.bool_save)
                {
                    dgv1.SaveTable(dgv1, this.m_setup.Open_path, "");
                }

                #region 准备合表的表头

                string[] table_gcl_front =
                {
                    "构 件 名 称", "模 板 量\n(m2)", "砼 量\n(m3)", "备 注"
                };
                int[] table_gcl_size = { 200, 100, 100, 100 };
                // The list positions follow the order used here: kind, data, headers, widths, row
                // height, title, subtitle, an empty entry, and the worksheet name.
                ArrayList gclb = new ArrayList();
                gclb.Add("标准表");
                gclb.Add(Num_table);
                gclb.Add(table_gcl_front);
                gclb.Add(table_gcl_size);
                gclb.Add(30); //表格TABLE
                gclb.Add("工程量统计表");
                gclb.Add("日期:" + DateTime.Now.ToString(" yyyy年MM月dd日"));
                gclb.Add("");
                gclb.Add("统计表");
                this.arrL.Add(gclb);

                #endregion

                #region 加载料表

                // Every sheet tab reuses the grid's current column headers and widths.
                string[] H_text = new string[dgv1.ColumnCount];
                int[] widths = new int[dgv1.ColumnCount];
                for (int i = 0; i < dgv1.ColumnCount; i++)
                {
                    H_text[i] = dgv1.Columns[i].HeaderText;
                    widths[i] = dgv1.Columns[i].Width;
                }

                // In check mode every checked top-level node is exported; otherwise only the
                // selected node, which the menu offers only at the top level.
                if (TableSetup.bool_checked)
                {
                    foreach (TreeNode node in Nodes)
                    {
                        if (node.Checked)
                        {
                            TraversalFile(node, node.Name, H_text, widths); //将整个栋放入集合 
                        }
                    }
                }
                else
                {
                    TraversalFile(SelectedNode, SelectedNode.Name, H_text, widths); //当前栋节点
                }

                #endregion

                #region 输出excel表格

                ExcelHelp excel = new ExcelHelp();
                string path = Application.StartupPath
                              + "\\导出Excel\\"; //已经有斜杠
                if (!Directory.Exists(path)) Directory.CreateDirectory(path);
                // The file name is the first cell of the summary, which is the first counted
                // node's key, followed by a yyyyMMdd-HHmm timestamp and .xls.
                path += Num_table.Rows[0][0] + "-" + DateTime.Now.ToString("yyyyMMdd-HHmm") + ".xls";
                excel.MoBanToExcel(path, arrL);

                #endregion
            }
        }

        //遍历料表 导出Excel用--料表统计
        private void TraversalFile(TreeNode node, string tnName, string[] H_text, int[] widths)
        {
            // Walks depth-first; in check mode only checked children are entered, and every sheet
            // that holds rows adds one descriptor.
            for (int n = 0; n < node.Nodes.Count; n++) //所有子树
            {
                if (TableSetup.bool_checked == false || node.Nodes[n].Checked == true)
                {
                    if (node.Nodes[n].Name.Contains(".emb"))
                    {
                        nodePath = "";
                        selectNodePath(this, node.Nodes[n]);
                        // Each sheet is read from its .emb file on disk, not from the grid.
                        DataTable dt = dgv1.XmlToDataTable_mb(gjbPath + nodePath + ".emb");
                        if (dt.Rows.Count > 0)
                        {
                            //导出设置表
                            ArrayList mbtable = new ArrayList();
                            mbtable.Add("模板");
                            mbtable.Add(dt); //数据
                            mbtable.Add(H_text); //表头
                            mbtable.Add(widths); //宽度
                            mbtable.Add(30); //行高度
                            mbtable.Add(MB_Setup.Lb_bt);
                            mbtable.Add(tnName); //栋号
                            // The sheet path without the 栋 part, with underscores: "A\B\s" under
                            // tnName "A" gives "B_s", used as both the path text and the worksheet
                            // name.
                            string lbbh = nodePath.Replace(tnName + "\\", "");
                            lbbh = lbbh.Replace("\\", "_");
                            mbtable.Add(lbbh); //料表路径
                            mbtable.Add(lbbh); //工作表名
                            mbtable.Add(MB_Setup.Hxdy); //行选跳跃
                            arrL.Add(mbtable);
                        }
                    }
                    else
                        TraversalFile(node.Nodes[n], tnName, H_text, widths);
                }
            }
        }

        //遍历料表 导出Excel用--工程量统计
        private void TraversalFile(TreeNode node, string tnName)
        {
            // Adds one statistics row per visited sheet and adds its values to mbl_hj and tl_hj;
            // the same check-mode filter as the export walk applies.
            for (int n = 0; n < node.Nodes.Count; n++) //所有子树
            {
                if (TableSetup.bool_checked == false || node.Nodes[n].Checked == true)
                {
                    if (node.Nodes[n].Name.Contains(".emb"))
                    {
                        nodePath = "";
                        selectNodePath(this, node.Nodes[n]);
                        float[] shuju = dgv1.XmlToNum(gjbPath + nodePath + ".emb");
                        mbl_hj += shuju[0];
                        tl_hj += shuju[1];
                        DataRow newrow = Num_table.NewRow();
                        // The row label is the path inside the 栋, such as "B\s" for "A\B\s".
                        newrow["bw"] = nodePath.Replace(tnName + "\\", "");
                        newrow["mbl"] = Math.Round(shuju[0], 3);
                        newrow["tl"] = Math.Round(shuju[1], 3);
                        // A third value above 1 adds a remark giving the number of identical 层.
                        if (shuju[2] > 1)
                            newrow["bz"] = "相同 " + shuju[2] + " 层"; //备注
                        Num_table.Rows.Add(newrow);
                    }
                    else
                        TraversalFile(node.Nodes[n], tnName);
                }
            }
        }

        //按栋号进行统计指定节点
        private void tongji(TreeNode node)
        {
            //加入 一级树目录名
            DataRow row = Num_table.NewRow();
            // One block per 栋: a heading row with the node's key, its sheet rows, then a total
            // row; sheets with 1.5 and 2.25 give 3.75 in the total.
            row["bw"] = node.Name;
            Num_table.Rows.Add(row);
            TraversalFile(node, node.Name);
            //加入 在制表中 合 计
            row = Num_table.NewRow();
            row["bw"] = "  合   计";
            row["mbl"] = Math.Round(mbl_hj, 3);
            row["tl"] = Math.Round(tl_hj, 3);
            Num_table.Rows.Add(row);
            // Resetting after each block keeps one 栋's sum out of the next.
            mbl_hj = 0;
            tl_hj = 0;
        }

        #endregion

        #region  工程量统计

        //工程量统计 new table
        private void GetNumTable()
        {
            // A new table on every call, so running the statistics again never duplicates rows.
            Num_table = new DataTable();
            Num_table.Columns.Add("bw", typeof(string));
            Num_table.Columns.Add("mbl", typeof(string));
            Num_table.Columns.Add("tl", typeof(string));
            Num_table.Columns.Add("bz", typeof(string));
            // Same choice as the export: checked top-level nodes in check mode, otherwise the
            // selected node.
            if (TableSetup.bool_checked)
            {
                foreach (TreeNode node in Nodes)
                {
                    if (node.Checked)
                    {
                        tongji(node);
                    }
                }
            }
            else
            {
                tongji(SelectedNode); //当前栋节点
            }
        }

        //工程量统计
        private void XiangMuTongJi()
        {
            // Saves a dirty grid first, so the files read by GetNumTable carry the latest edits.
            if (TableSetup.bool_save)
            {
                dgv1.SaveTable(dgv1, this.m_setup.Open_path, "");
            }

            GetNumTable();
            // An empty table means nothing was counted, which happens in check mode with no
            // top-level node checked.
            if (Num_table.Rows.Count == 0)
            {
                MessageBox.Show("先选定要统计的栋号！    ", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            else
            {
                EvvaNor.NumForm f = new EvvaNor.NumForm();
                f.Records = Num_table;
                f.Show();
            }
        }

        #endregion

        #region dragdrop  

        //拖动 itemdrag,dragenter,dragdrop
        private void treeView1_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
        {
            // A left-button drag starts a Move operation that carries the TreeNode itself as the
            // data.
            if (e.Button == System.Windows.Forms.MouseButtons.Left)//左键拖拽
            {
                this.DoDragDrop(e.Item, System.Windows.Forms.DragDropEffects.Move);
            }
        }

        private void treeView1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // Only TreeNode data is accepted, so files dragged in from outside show the no-drop
            // effect.
            if (e.Data.GetDataPresent("System.Windows.Forms.TreeNode"))
                //获取自定义格式
            {
                e.Effect = System.Windows.Forms.DragDropEffects.Move;
                //指定为移动  
            }
            else
            {
                e.Effect = System.Windows.Forms.DragDropEffects.None;
            }
        }

        private void treeView1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // Only reorders siblings and never touches the disk. The dropped node's clone,
            // children included, is inserted before the target, and the original is removed
            // afterwards.
            var treenode = (TreeNode) e.Data.GetData("System.Windows.Forms.TreeNode"); //拖拽过来的节点
            Point pt = ((TreeView) sender).PointToClient(new Point(e.X, e.Y)); //确定哪个节点被选中
            TreeNode overTreenode = this.GetNodeAt(pt); //
            TreeNode newNode = (TreeNode) treenode.Clone();

            // 判断 当前额treenode是否为原来的parentnode的node,方便重新排序
            if (overTreenode == null || overTreenode.Parent != treenode.Parent) return;


            //先将移动节点加入目标节点 ，再 删掉 移动节点
            if (treenode.Level == 0)
            {
                // Siblings X, Y, Z with Z dropped on X become Z, X, Y; with X dropped on Z they
                // become Y, X, Z, because the clone goes in before Z and the original X is removed
                // after.
                Nodes.Insert(overTreenode.Index, newNode);
            }
            else
            {
                overTreenode.Parent.Nodes.Insert(overTreenode.Index, newNode);
            }

            SelectedNode = newNode; //节点图片随着根目录下修改
            treenode.Remove();
            // The new order is saved at once, so the next rebuild keeps it.
            ToDatatable();
        }

        #endregion

        #region 保存目录结构

        public void ToDatatable(int n = 0)
        {
            // An empty tree deletes the order file, so the next build falls back to the plain
            // folder scan.
            if (Nodes.Count > 0)
            {
                DataTable dt = new DataTable();
                dt.Columns.Add("DH", Type.GetType("System.String"));
                dt.Columns.Add("FD", Type.GetType("System.String"));
                dt.Columns.Add("GJ", Type.GetType("System.String"));

                NodeToTable(Nodes, dt);
                BinarySerialize(path_table, dt);
            }
            else
            {
                if (File.Exists(path_table)) File.Delete(path_table);
            }
        }

        public void NodeToTable(TreeNodeCollection treeNodes, DataTable dt)
        {
            //递归
            foreach (TreeNode tn in treeNodes)
            {
                #region 根据节点不同级别进入层级

                // Rows are written in tree order, and that row order is the ranking ToTreeView
                // reads back. A second-level folder that has children writes no row of its own,
                // because its children's rows carry its name.
                switch (tn.Level)
                {
                    case 0:
                        DataRow dr = dt.NewRow();
                        dr[0] = tn.Text; //栋
                        dt.Rows.Add(dr);
                        break;
                    case 1:
                        // At this level sheets are recognised by icon 6, not by their key.
                        if (tn.ImageIndex == 6) //料表有图标
                        {
                            DataRow dr1 = dt.NewRow();
                            dr1[0] = tn.Parent.Text;
                            dr1[1] = tn.Text + ".emb";
                            dt.Rows.Add(dr1);
                        }
                        else if (tn.ImageIndex == 4)
                        {
                            DataRow dr1 = dt.NewRow();
                            dr1[0] = tn.Parent.Text;
                            dr1[1] = tn.Text ?? "";
                            dt.Rows.Add(dr1);
                        }
                        else if (tn.Nodes.Count == 0) goto default;

                        break;
                    case 2:
                        DataRow dr2 = dt.NewRow();
                        dr2[0] = tn.Parent.Parent.Text;
                        dr2[1] = tn.Parent.Text;
                        // Every third-level node is written as a sheet, with .emb added to its
                        // text.
                        dr2[2] = tn.Text + ".emb";
                        dt.Rows.Add(dr2);
                        break;
                    default:
                        if (tn.Nodes.Count == 0) //是空节点，则增加
                        {
                            DataRow dr3 = dt.NewRow();
                            TreeNode tmp = tn;
                            // Writes texts from the node up to the root into the columns of their
                            // levels, the deepest column first.
                            for (int i = tn.Level; i >= 0; i--)
                            {
                                dr3[i] = tmp.Text; //从后向前写  
                                if (i > 0) tmp = tmp.Parent;
                            }
                            dt.Rows.Add(dr3);
                        }

                        break;
                }

                #endregion

                // Children are written after their parent, so a parent's row always comes before
                // its children's rows.
                if (tn.Nodes.Count > 0)
                {
                    NodeToTable(tn.Nodes, dt);
                }
            }
        }

        //目录转排序
        public void ToTreeView()
        {
            // Scans the disk into rows, gives each row the index of the row with the same joined
            // path in the saved order, sorts by that index and builds the nodes. Rows missing from
            // the saved order keep a null NO and sort ahead of the ranked rows.
            DataTable dt = GetDirsAll(); //获取当前文件 tree

            //至少要有2张表
            if (dt.Rows.Count < 2) return;
            //获取结构栏 dt_p 都有三列
            DataTable dt_p = (DataTable) BinaryDeserialize(path_table);
            // If the order file cannot be read, an empty table with the same columns stands in, so
            // no row gets a rank.
            if (dt_p == null) dt_p = dt.Clone();
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                DataRow drn = dt.Rows[i]; //取目录下的行
                
                // Joins the non-null columns; the row [A, B, s.emb] gives "A\B\s.emb", the same
                // form used for the saved rows.
                string pathN = (string) drn[0];
                if (!(drn[1] is DBNull)) pathN = pathN + "\\" + (string) drn[1];
                if (!(drn[2] is DBNull)) pathN = pathN + "\\" + (string) drn[2];
                for (int j = 0; j < dt_p.Rows.Count; j++)
                {
                    DataRow dro = dt_p.Rows[j];
                    string pathO = (string) dro[0];
                    if (!(dro[1] is DBNull)) pathO = pathO + "\\" + (string) dro[1];
                    if (!(dro[2] is DBNull))
                        pathO = pathO + "\\" + (string) dro[2];
                    if (pathN == pathO)
                    {
                        drn[3] = j; //顺序号
                        break;
                    }
                }
            }

            //排序 并且选出排序列
            dt.DefaultView.Sort = "NO ASC";
            // ToTable copies the rows in their sorted order, which TableToNode then follows.
            DataTable dtsz = dt.DefaultView.ToTable();

            //加入节点
            TableToNode(dtsz, Nodes);
        }

        //排序dt到treenode
        public void TableToNode(DataTable dt, TreeNodeCollection treeNodes)
        {
            // Adds nodes column by column over three passes, so every parent exists before its
            // children. In pass k each row's parent is found by walking keys built from columns 0
            // to k, such as "A", then "A\B", then "A\B\s.emb".
            for (int k = 0; k < 3; k++) //至多到结构三级目录，3 是table的列数
            {
                for (int row = 0; row < dt.Rows.Count; row++)
                {
                    TreeNodeCollection tnc = treeNodes;
                    DataRow dr = dt.Rows[row];
                    if (dr[k] is DBNull) continue;
                    string name = (string) dr[k];
                    string path = (string) dr[0];
                    for (int j = 1; j <= k; j++)
                    {
                        tnc = tnc[path].Nodes;
                        path += "\\" + (string) dr[j];
                    }

                    // Several rows share their first columns, so a key already present is skipped
                    // and the first row, which has the lowest rank, fixes the position.
                    if (tnc.ContainsKey(path))
                    {
                        continue;
                    }
                    else
                    {
                        // 料表节点
                        if (name.Contains(".emb"))
                        {
                            // The shown text drops .emb, while the key keeps it, as keys from
                            // TraversingCatalog do.
                            name = name.Split(new string[] {".emb"}, StringSplitOptions.RemoveEmptyEntries)[0];
                            TreeNode TNName = new TreeNode();
                            TNName.Text = name;
                            TNName.Name = path;
                            TNName.ToolTipText = name;
                            TNName.Expand();
                            TNName.ImageIndex = 6;
                            TNName.SelectedImageIndex = 7;
                            tnc.Add(TNName);
                        }
                        else
                        {
                            //目录树节点
                            TreeNode TNName = new TreeNode();
                            TNName.Text = name;
                            TNName.Name = path;
                            TNName.ToolTipText = name;
                            TNName.Expand();
                            // Folder icons follow the column: 0/1 for the first, 2/3 for the
                            // second.
                            TNName.ImageIndex = k * 2;
                            TNName.SelectedImageIndex = k * 2 + 1;
                            tnc.Add(TNName);
                        }
                    }
                }
            }
        }

        //获取当前tree 有序
        public DataTable GetDirsAll()
        {
            // Produces the unsorted rows for ToTreeView, with an NO column that starts null and
            // receives the rank.
            DirectoryInfo dir = new DirectoryInfo(Application.StartupPath + "\\数据表");
            DataTable dt = new DataTable();
            dt.Columns.Add("DH", Type.GetType("System.String"));
            dt.Columns.Add("FD", Type.GetType("System.String"));
            dt.Columns.Add("GJ", Type.GetType("System.String"));
            dt.Columns.Add("NO", Type.GetType("System.Int32"));
            GetDirs(ref dt, dir, -1);
            return dt;
        }

   
        //取得当前文件树目录   level在初始为-1
        public void GetDirs(ref DataTable dt, DirectoryInfo dir_p, int level)
        {
                // Scans two folder levels: level 0 is the data folder and level 1 its subfolders.
                // Each folder writes one row when it holds no sheets, and one row per sheet
                // otherwise; folders deeper than the second level are not listed.
                level += 1;
                DirectoryInfo[] dic = dir_p.GetDirectories();
                // A folder without subfolders adds a row filled by walking up parents; for a
                // top-level folder A this is [A], which TableToNode skips when the key already
                // exists.
                if (dic.Length == 0) //最后一个层级子目录
                {
                    DataRow dr = dt.NewRow();
                    DirectoryInfo dd = dir_p;
                    for (int j = 0; j < level; j++)
                    {
                        dr[(level - 1 - j)] = dd.Name;
                        dd = dd.Parent;
                    }

                    dt.Rows.Add(dr);
                }
                else
                {
                    for (int i = 0; i < dic.Length; i++)
                    {
                        DirectoryInfo d = dic[i];
                        if (level == 0)
                        {
                            //下一级数据
                            string s0 = d.Name;
                            FileInfo[] fs = d.GetFiles("*.emb");
                            // A top-level folder without sheets still gets a row, so empty 栋
                            // folders keep a node.
                            if (fs.Length == 0)
                            {
                                DataRow dr = dt.NewRow();
                                dr[0] = s0;
                                dt.Rows.Add(dr);
                            }
                            else
                            {
                                for (int j = 0; j < fs.Length; j++)
                                {
                                    // Same extension filter as in TraversingCatalog, since the
                                    // three-character pattern can match longer extensions.
                                    if (fs[j].Name.ToLower().EndsWith(".emb"))
                                    {
                                        DataRow dr = dt.NewRow();
                                        dr[0] = s0;
                                        dr[1] = fs[j].Name;
                                        dt.Rows.Add(dr);
                                    }
                                }
                            }

                            // Recursion reaches the subfolders, where level becomes 1 and the
                            // second branch writes their rows.
                            GetDirs(ref dt, dic[i], level);
                        }
                        else if (level == 1)
                        {
                            string s0 = d.Parent.Name;
                            string s1 = d.Name;
                            //一级数据
                            FileInfo[] fs = d.GetFiles("*.emb");
                            if (fs.Length == 0)
                            {
                                DataRow dr = dt.NewRow();
                                dr[0] = s0;
                                dr[1] = s1;
                                dt.Rows.Add(dr);
                            }
                            else
                            {
                                for (int j = 0; j < fs.Length; j++)
                                {
                                    if (fs[j].Name.ToLower().EndsWith(".emb"))
                                    {
                                        DataRow dr = dt.NewRow();
                                        dr[0] = s0;
                                        dr[1] = s1;
                                        dr[2] = fs[j].Name;
                                        dt.Rows.Add(dr);
                                    }
                                }
                            }
                        }
                    }
                }
        }

        #region 序列化  

        /// <summary>
        /// 将对象序列化到文件
        /// </summary>
        /// <param name="fileName">序列化之后的文件名</param>
        /// <param name="obj">需序列化的对象</param>
        public void BinarySerialize(string fileName, object obj)
        {
            // Writes a DataTable as XML with its schema, so the columns return on reading;
            // FileMode.Create replaces any earlier file, and any other object leaves an empty
            // file.
            System.IO.FileStream fileStream = null;
            try
            {
                DataTable table = obj as DataTable;
                fileStream = new FileStream(fileName, FileMode.Create);
                if (table != null)
                {
                    // WriteXml needs a table name, so an empty name is replaced before writing.
                    if (string.IsNullOrEmpty(table.TableName)) table.TableName = "Table";
                    table.WriteXml(fileStream, XmlWriteMode.WriteSchema);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            finally
            {
                // The stream is closed even after an exception, so the next save can open the file
                // again.
                if (fileStream != null)
                    fileStream.Close();
            }
        }

        /// <summary>
        /// 将文件反序列化成对象
        /// </summary>
        /// <param name="fileName">序列化后的文件名</param>
        /// <returns></returns>
        public object BinaryDeserialize(string fileName)
        {
            // Reads back the XML from BinarySerialize as a DataTable; any failure shows a message
            // and returns null, which ToTreeView replaces with an empty table.
            object obj = null;
            System.IO.FileStream fileStream = null;
            try
            {
                fileStream = new FileStream(fileName, FileMode.Open);
                DataTable table = new DataTable();
                table.ReadXml(fileStream);
                obj = table;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            finally
            {
                if (fileStream != null)
                    fileStream.Close();
            }

            return obj;
        }

        #endregion

        #endregion

        #region 子目录选择框

        //子目录选择
        private void treeView1_AfterCheck(object sender, TreeViewEventArgs e)
        {
            // Passes the new check state down to every descendant; ancestors are not changed.
            if (!tv_ok) return;
            tv_ok = false;
            //当前选择节点的子目录的选择状态随上级选择状态
            SetChecked(e.Node, e.Node.Checked);
            tv_ok = true;
        }

        /// <summary>
        /// Each child's AfterCheck returns early while tv_ok is false, so only this recursion walks
        /// the subtree.
        /// </summary>
        private void SetChecked(TreeNode node, bool ischeck)
        {
            foreach (TreeNode childnode in node.Nodes)
            {
                childnode.Checked = ischeck;
                if (childnode.Nodes.Count > 0) SetChecked(childnode, ischeck);
            }
        }

        #endregion

        //绘制节点
        private void treeView_DrawNode(object sender, System.Windows.Forms.DrawTreeNodeEventArgs e)
        {
            // Owner drawing is on, but the system draws each node, so the tree looks like an
            // ordinary one.
            e.DrawDefault = true; //为系统完成全部的节点绘图   
        }

        #endregion
    }
}
