/*
 * Shows the user's template folders as a tree and keeps it in step with a template grid, its name
 * label and its save button. The constructor builds the folder paths, sets the tree's look and
 * wires every event handler. RefreshTreeView rebuilds the nodes, reopens the table named by the
 * label and then selects the matching node. Each node's Name holds its path relative to the root
 * folder, which is how SelectPathNodes finds nodes by key. A right click on empty space opens a
 * four-item context menu, and its clicks go to OnContextMenuItemClicked.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Drawing;
using System.IO;
using Publics;
using DataTables;

namespace EvvaNor
{
    public partial class TreeViews_mb : TreeView
    {

        /// <summary>
        /// Grid that RefreshTreeView opens the selected template into. It is disabled when no table
        /// can be opened.
        /// </summary>
        public GridTemplate TemplateGrid;
        string[] PathParts;

        string rootPath;
        string TemplateFolder;
        string currentPath;
        string CachedNodeText;

        System.Collections.ArrayList NodeList;
        System.Data.DataTable TemplateTable;//数据表

        public Label label_lbmc;
        public TextBox textBox_xtcs;
        public ToolStripButton save;



        float ScaleX;
        float ScaleY;
        float ScaleFactor;
        bool IsInitialized;
        public ContextMenuStrip contextMenuStrip2;

        public TreeViews_mb() 
        {
            InitializeDependencies();
            this.contextMenuStrip2 = new System.Windows.Forms.ContextMenuStrip();
            // Four empty slots, filled elsewhere.
            this.PathParts = new string[] { "", "", "", "" };
            rootPath = EssInfo.userPath + StringTable.StringTable.GetString(1932);
            TemplateFolder = EssInfo.userPath + StringTable.StringTable.GetString(1946);

            IsInitialized = true;
            InitializeLayout(this);
            this.AllowDrop = true;

            this.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
            // With OwnerDrawAll, every node is painted by HandleDrawNode, not by the control.
            this.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll;
            this.Font = new System.Drawing.Font(StringTable.StringTable.GetString(1978), 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.HideSelection = false;
            this.ItemHeight = 22;
            this.LabelEdit = true;

            this.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.HandleNodeSelect2);
            this.AfterCollapse += new System.Windows.Forms.TreeViewEventHandler(this.HandleNodeSelect);
            this.DrawNode += new System.Windows.Forms.DrawTreeNodeEventHandler(this.HandleDrawNode);
            this.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.HandleItemDrag);
            this.DragDrop += new System.Windows.Forms.DragEventHandler(this.HandleDragDrop);
            this.DragEnter += new System.Windows.Forms.DragEventHandler(this.HandleDragOver);
            // The handler is wired to MouseDown, so the menu opens when the button is pressed, not
            // when it is released.
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnTreeViewMouseUp);
            this.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.HandleNodeMouseClick);
            this.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.HandleAfterLabelEdit);
            this.contextMenuStrip2.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.OnContextMenuItemClicked);
        }
        public void RefreshTreeView()
        {
            BuildTreeNodes();
            string selectedpath;
            // The label text is turned back into a path relative to rootPath. LoadTemplate applies
            // the reverse replacement to write it again.
            selectedpath = label_lbmc.Text.Replace(StringTable.StringTable.GetString(1986), StringTable.StringTable.GetString(1992));
            MB_Table localtable1;
            localtable1 = OpenTableView(this.TemplateGrid, this.TemplateGrid, rootPath + selectedpath);
            // A null table means the labelled template could not be opened. The label is reset and
            // the grid is locked so nothing is edited without a source.
            if (localtable1 == null)
            {
                label_lbmc.Text = StringTable.StringTable.GetString(1998);
                TemplateGrid.Enabled = false;
            }
            else
            {
                LoadTemplate(selectedpath, localtable1);
            }
            // Runs in both branches, so after the rebuild the tree shows the label's path as
            // selected when a node for it exists.
            SelectPathNodes(selectedpath);
        }

        private void BuildTreeNodes()
        {
            // When a file exists at TemplateFolder, the tree is filled by ToTreeView instead of by
            // scanning folders.
            if (File.Exists(TemplateFolder))
            {
                this.Nodes.Clear();
                ToTreeView();
                return;
            }
            DirectoryInfo dir = new System.IO.DirectoryInfo(rootPath);
            this.Nodes.Clear();
            DirectoryInfo[] direct = dir.GetDirectories();
            for (int i = 0; i < direct.Length; i++)
            {
                DirectoryInfo subDir = direct[i];
                TreeNode node = new TreeNode();
                node.Text = subDir.Name;
                // Stripping rootPath leaves a relative key such as "A" for rootPath + "A".
                // Nodes[key] lookups in SelectPathNodes depend on this.
                node.Name = subDir.FullName.Replace(rootPath, "");
                node.ToolTipText = subDir.Name;
                node.ImageIndex = 0;
                node.SelectedImageIndex = 1;
                this.Nodes.Add(node);
                // Child folders are added under each top-level node, so the tree mirrors the
                // folder layout below rootPath.
                AddDirectoryNodes(node, rootPath + node.Text);
            }
        }

        private void SelectPathNodes(string path)
        {
            try
            {
                path = path.Replace(rootPath, "");
                // For "A\B", parts is ["A","B"]. The top-level node is found by "A", then each
                // deeper key is built by joining the next part onto the running key.
                string[] parts = path.Split(new char[] { '\\' });
                string key = parts[0];
                TreeNode node = this.Nodes[key];
                if (node == null) { return; }
                for (int i = 1; i < parts.Length; i++)
                {
                    key = key + StringTable.StringTable.GetString(2014) + parts[i];
                    // If neither key form matches, node stays where it is and the key still grows.
                    // The deepest node that was found is the one selected.
                    if (node.Nodes[key] != null)
                    {
                        node = node.Nodes[key];
                    }
                    else if (node.Nodes[key + StringTable.StringTable.GetString(2020)] != null)
                    {
                        node = node.Nodes[key + StringTable.StringTable.GetString(2032)];
                    }
                }
                this.SelectedNode = node;
            }
            catch
            {
            }
        }

        private void LoadTemplate(string path, MB_Table table)
        {
            label_lbmc.Text = path.Replace(StringTable.StringTable.GetString(2044), StringTable.StringTable.GetString(2050));
            // The temporary data is cleared before it is saved again, so the saved copy matches
            // the grid now shown.
            DeleteTempData(TemplateGrid);
            SaveTempData(TemplateGrid);
            // A template just loaded counts as unchanged, so the save button stays off until an
            // edit occurs.
            DataTables.TableSetup.bool_save = false;
            save.Enabled = false;
            TemplateGrid.Enabled = true;
        }

        private void OnTreeViewMouseUp(object sender, MouseEventArgs e)
        {
            TreeNode clickednode = this.GetNodeAt(new Point(e.X, e.Y));
            // Only clicks on empty space pass through. Clicks on a node are handled by
            // HandleNodeMouseClick.
            if (clickednode != null)
            {
                return;
            }
            if (e.Button != System.Windows.Forms.MouseButtons.Right)
            {
                return;
            }
            contextMenuStrip2.Items.Clear();//清空气泡菜单里 的项目 之后在添加新项目  防止子节点增加 不断添加菜单项目
            string[] popChoice = { StringTable.StringTable.GetString(2056), StringTable.StringTable.GetString(2072), StringTable.StringTable.GetString(2084), StringTable.StringTable.GetString(2094) };
            foreach (string choice in popChoice)
            {
                ToolStripMenuItem messageLIstToolStripMenuItem = new ToolStripMenuItem();

                messageLIstToolStripMenuItem.Text = choice;
                contextMenuStrip2.Items.Add(messageLIstToolStripMenuItem);
            }
            // Cursor.Position is in screen coordinates, so the menu appears at the pointer.
            contextMenuStrip2.Show(Cursor.Position.X, Cursor.Position.Y);
        }
    }
}
