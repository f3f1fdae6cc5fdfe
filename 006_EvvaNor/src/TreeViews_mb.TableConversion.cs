/*
 * Converts between the tree's nodes and a DataTable whose first three columns hold one path
 * segment each, so that each row describes a node by its top-level, second-level and third-level
 * names. NodeToTable walks the nodes depth-first and writes rows. ToTreeView takes the directory
 * table from GetDirsAll and stores in its fourth column the position of each path in a
 * deserialized template table. It then sorts that table and passes it to TableToNode, which
 * rebuilds nodes keyed by backslash-joined paths.
 */
using System;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Runtime.CompilerServices;


namespace EvvaNor
{
    #region TreeViews_mb
    public partial class TreeViews_mb : TreeView
    {
        #region NodeToTable
        // ノードからテーブルに変換
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void NodeToTable(TreeNodeCollection treeNodes, DataTable dt)
        {
            // Recursion is depth-first, so a parent's row is added before its children's rows.
            foreach (TreeNode n in treeNodes)
            {
                DataRow dr;

                // Top-level nodes always get a row of their own, even when they have children.
                if (n.Level == 0)
                {
                    dr = dt.NewRow();
                    dr[0] = n.Text;
                    dt.Rows.Add(dr);
                }
                else if (n.Level == 1 && n.ImageIndex == 6)
                {
                    // A level-1 node with image 6 gets a suffix appended to its text, so
                    // TableToNode can later recognise it by the " : " check and give it images 6
                    // and 7.
                    dr = dt.NewRow();
                    dr[0] = n.Parent.Text;
                    dr[1] = n.Text + StringTable.StringTable.f1E52Jtgp3(4316);
                    dt.Rows.Add(dr);
                }
                else if (n.Level == 1 && n.ImageIndex == 4)
                {
                    dr = dt.NewRow();
                    dr[0] = n.Parent.Text;
                    dr[1] = n.Text ?? "";  // 「n.Text」が存在しなければ「""」でnull回避
                    dt.Rows.Add(dr);
                }
                else if (n.Level == 2)
                {
                    // Level-2 nodes fill all three path columns by walking up two parents.
                    dr = dt.NewRow();
                    dr[0] = n.Parent.Parent.Text;
                    dr[1] = n.Parent.Text;
                    dr[2] = n.Text + StringTable.StringTable.f1E52Jtgp3(4328);
                    dt.Rows.Add(dr);
                }
                else if (n.Nodes.Count == 0)
                {
                    // 子ノードがない
                    dr = dt.NewRow();
                    // Leaf nodes that no earlier branch caught are written here, including level-1
                    // leaves with other image indexes. The loop walks from column n.Level down to
                    // column 0, moving to the parent each time, so the table needs at least
                    // Level+1 columns.
                    TreeNode n2 = n;

                    for (int level = n.Level; level >= 0; level--)
                    {
                        dr[level] = n2.Text;
                        if (level > 0)
                        {
                            n2 = n2.Parent;
                        }
                    }
                    dt.Rows.Add(dr);
                }

                // 子ノードがあるなら再帰
                if (n.Nodes.Count > 0)
                {
                    // Level-1 nodes with children and no matching image index get no row
                    // themselves; only their descendants are written.
                    NodeToTable(n.Nodes, dt);
                }
            }
        }
        #endregion

        #region ToTreeView
        // 表示した逆の動き
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ToTreeView()
        {
            string currentPath, currentName;
            DataTable TempDT, dt;
            DataRow Tempdr, dr;
            int i, index;

            TempDT = GetDirsAll();

            // With fewer than two directory rows the tree is left unchanged.
            if (TempDT.Rows.Count < 2)
            {
                return;
            }

            dt = (DataTable)BinaryDeserialize(TemplateFolder);

            for (i = 0; i < TempDT.Rows.Count; i++)
            {
                Tempdr = TempDT.Rows[i];
                currentPath = (string)Tempdr[0];
                if (!(Tempdr[1] is DBNull))
                {
                    currentPath = currentPath + "\\" + (string)Tempdr[1];
                }
                if (!(Tempdr[2] is DBNull))
                {
                    currentPath = currentPath + "\\" + (string)Tempdr[2];
                }

                // For each directory row, the template rows are scanned for an identical
                // backslash-joined path. The first match's position is written to the fourth
                // column; unmatched rows keep that column's existing value.
                for (index = 0; index < dt.Rows.Count; index++)
                {
                    dr = dt.Rows[index];
                    currentName = (string)dr[0];
                    if (!(dr[1] is DBNull))
                    {
                        currentName = currentName + "\\" + (string)dr[1];
                    }
                    if (!(dr[2] is DBNull))
                    {
                        currentName = currentName + "\\" + (string)dr[2];
                    }

                    if (currentPath == currentName)
                    {
                        Tempdr[3] = index;
                        break;
                    }
                }
            }

            TempDT.DefaultView.Sort = StringTable.StringTable.f1E52Jtgp3(4364);
            // The sorted copy, not TempDT itself, is what builds the nodes.
            TableToNode(TempDT.DefaultView.ToTable(), Nodes);
        }
        #endregion

        #region テーブルからノードに変更
        // テーブルからノードに戻す
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void TableToNode(DataTable dt, TreeNodeCollection treeNodes)
        {
            int i, y, z;
            int imageIndex, selectedImageIndex;
            TreeNodeCollection ABC;
            TreeNode tmpNode;
            DataRow dr;
            string sName, sKey;

            // Pass y creates only depth-y nodes. Their parents were added in an earlier pass, so
            // the ABC[sKey] lookups below find them.
            for (y = 0; y < 3; y++)
            {
                for (i = 0; i < dt.Rows.Count; i++)
                {
                    ABC = treeNodes;
                    dr = dt.Rows[i];

                    if (dr[y] is DBNull)
                    {
                        continue;
                    }

                    sName = (string)dr[y];
                    sKey = (string)dr[0];

                    // ノードの検索
                    for (z = 1; z <= y; z++)
                    {
                        // Example: for row ("A","B",null) on pass 1, ABC becomes the children of
                        // node "A" and sKey becomes "A\B".
                        ABC = ABC[sKey].Nodes;
                        sKey = sKey + "\\" + (string)dr[z];
                    }

                    // A node whose path key already exists is skipped, so duplicate rows add
                    // nothing.
                    if (ABC.ContainsKey(sKey))
                    {
                        continue;
                    }

                    if (sName.Contains(" : "))
                    {
                        // Only the text before the separator is kept.
                        sName = sName.Split(new string[] { StringTable.StringTable.f1E52Jtgp3(4398) }, StringSplitOptions.RemoveEmptyEntries)[0];
                        imageIndex = 6;
                        selectedImageIndex = 7;
                    }
                    else
                    {
                        // Image pairs follow depth: depth 0 uses 0/1, depth 1 uses 2/3, depth 2
                        // uses 4/5.
                        imageIndex = y * 2;
                        selectedImageIndex = y * 2 + 1;
                    }

                    tmpNode = new TreeNode();
                    tmpNode.Text = sName;
                    tmpNode.Name = sKey;
                    tmpNode.ToolTipText = sName;
                    tmpNode.Expand();
                    tmpNode.ImageIndex = imageIndex;
                    tmpNode.SelectedImageIndex = selectedImageIndex;
                    ABC.Add(tmpNode);
                }
            }
        }
        #endregion

        #region ディレクトリの情報をセットする
        // ディレクトリの情報をセットする
        [MethodImpl(MethodImplOptions.NoInlining)]
        public DataTable GetDirsAll()
        {
            DirectoryInfo dInfo;
            DataTable tDT;

            dInfo = new DirectoryInfo(rootPath);

            tDT = new DataTable();
            // The column order matters: the other methods read columns 0–2 as path segments and
            // write column 3.
            tDT.Columns.Add("sPath", typeof(string));
            tDT.Columns.Add("sName", typeof(string));
            tDT.Columns.Add("sSize", typeof(string));
            tDT.Columns.Add("iSize", typeof(double));

            GetDirs(ref tDT, dInfo, -1);

            return tDT;
        }
        #endregion
    }
    #endregion
}
