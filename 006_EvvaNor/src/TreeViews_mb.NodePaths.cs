/*
 * Marks tree nodes along two backslash-separated paths by changing their image indexes, and builds
 * path strings from node ancestry. It also walks checked subtrees to collect per-node data loaded
 * from files under rootPath. AppendNodeNames writes the shared currentPath field, so callers reset
 * it to an empty string first. BuildRowData and SumNodeValues both recurse until they reach nodes
 * whose Name contains a marker string, then build that node's path and read its data. BuildRowData
 * stores one row list per data node in NodeList, while SumNodeValues adds to running totals and
 * TemplateTable.
 */
using System;
using System.Collections;
using System.Data;
using System.Windows.Forms;

namespace EvvaNor
{
    public partial class TreeViews_mb : TreeView
    {
        /// <summary>
        /// Resets the icons along oldPath, then highlights newPath, looking only at the first two
        /// levels of each path. For example, old "A\B\C" sets A to image 0 and B to image 2. New
        /// "A\D" then sets A to image 1 and D to image 3, or to 6 if D's Name contains the marker.
        /// </summary>
        void CompareSplitPaths(string oldPath, string newPath)
        {
            string[] oldParts = oldPath.Split('\\');
            int[] oldIndex = new int[oldParts.Length];
            int level, i;

            try
            {
                // The last part of the old path is skipped, so for a two-part path only the
                // top-level node is reset.
                for (level = 0; level < oldParts.Length - 1; level++)
                {
                    if (level == 0)
                    {
                        oldIndex[level] = -1;
                        for (i = 0; i < this.Nodes.Count; i++)
                        {
                            if (this.Nodes[i].Text == oldParts[level])
                            {
                                this.Nodes[i].ImageIndex = 0;
                                oldIndex[level] = i;
                                break;
                            }
                        }
                    }
                    else if (level == 1 && oldIndex[0] > -1)
                    {
                        oldIndex[level] = -1;
                        for (i = 0; i < GetVisibleNodeCount(this.Nodes[oldIndex[0]], true); i++)
                        {
                            TreeNode child = this.Nodes[oldIndex[0]].Nodes[i];
                            if (child.Text == oldParts[level])
                            {
                                child.ImageIndex = 2;
                                oldIndex[level] = i;
                                break;
                            }
                        }
                    }
                }
            }
            catch
            {
            }

            string[] newParts = newPath.Split('\\');
            int[] newIndex = new int[newParts.Length];
            for (level = 0; level < newParts.Length; level++)
            {
                if (level == 0)
                {
                    newIndex[level] = -1;
                    for (i = 0; i < this.Nodes.Count; i++)
                    {
                        if (this.Nodes[i].Text == newParts[level])
                        {
                            this.Nodes[i].ImageIndex = 1;
                            newIndex[level] = i;
                            break;
                        }
                    }
                }
                else if (level == 1 && newIndex[0] > -1)
                {
                    for (i = 0; i < this.Nodes[newIndex[0]].Nodes.Count; i++)
                    {
                        TreeNode child = this.Nodes[newIndex[0]].Nodes[i];
                        if (child.Text == newParts[level])
                        {
                            string name = child.Name;
                            child.ImageIndex = name.Contains(StringTable.StringTable.f1E52Jtgp3(3536)) ? 6 : 3;
                            newIndex[level] = i;
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Recursively prepends each node's text, with a backslash before every level except the
        /// root. For Root &gt; Sub &gt; Leaf, currentPath goes "" to "\Leaf" to "\Sub\Leaf" to
        /// "Root\Sub\Leaf". The result is appended to whatever currentPath held before.
        /// </summary>
        void AppendNodeNames(TreeView tree, TreeNode node)
        {
            TreeNode parent = node.Parent;
            if (parent != null)
            {
                currentPath = currentPath.Insert(0, "\\" + node.Text);
                AppendNodeNames(tree, parent);
            }
            else
            {
                currentPath = currentPath.Insert(0, node.Text);
            }
        }

        /// <summary>
        /// Prepends the text of every ancestor, but not the node itself, each followed by a
        /// backslash. Leaf under Root &gt; Sub gives "Root\Sub\". A root node adds nothing.
        /// </summary>
        void AppendNodeTexts(TreeView tree, TreeNode node)
        {
            TreeNode parent = node.Parent;
            if (parent == null)
            {
                return;
            }
            CachedNodeText = CachedNodeText.Insert(0, parent.Text + "\\");
            AppendNodeTexts(tree, parent);
        }

        void BuildRowData(TreeNode n, string prefix, string[] heads, int[] widths)
        {
            int i; for (i = 0; i < n.Nodes.Count; i++)
            {
                // When checked-only mode is on, an unchecked node is skipped together with its
                // whole subtree.
                if (DataTables.MB_Setup.bool_checked && !n.Nodes[i].Checked)
                {
                    continue;
                }

                // Nodes without the marker act as folders and are recursed into. Marker nodes are
                // treated as leaves and are not descended.
                if (!n.Nodes[i].Name.Contains(StringTable.StringTable.f1E52Jtgp3(3796)))
                {
                    BuildRowData(n.Nodes[i], prefix, heads, widths);
                    continue;
                }

                currentPath = "";
                AppendNodeNames(this, n.Nodes[i]);
                DataTable drPrint = XmlToDataTable(TemplateGrid, rootPath + currentPath + StringTable.StringTable.f1E52Jtgp3(3808));
                // Nodes whose loaded table has no rows add nothing to NodeList.
                if (drPrint.Rows.Count <= 0)
                {
                    continue;
                }

                // Each entry is a ten-item list whose order matches its position in NodeList. The
                // relative path is stored twice.
                ArrayList rowData = new ArrayList();
                rowData.Add(StringTable.StringTable.f1E52Jtgp3(3820));
                rowData.Add(drPrint);
                rowData.Add(heads);
                rowData.Add(widths);
                rowData.Add(30);
                rowData.Add(DataTables.MB_Setup.Lb_bt);
                rowData.Add(prefix);
                // Removes the prefix, leaving the path relative to it.
                string relativePath = currentPath.Replace(prefix + StringTable.StringTable.f1E52Jtgp3(3828), "");
                // Swaps one table string for another throughout the relative path.
                relativePath = relativePath.Replace(StringTable.StringTable.f1E52Jtgp3(3834), StringTable.StringTable.f1E52Jtgp3(3840));
                rowData.Add(relativePath);
                rowData.Add(relativePath);
                rowData.Add(DataTables.MB_Setup.Hxdy);
                NodeList.Add(rowData);
            }
        }

        /// <summary>
        /// Uses the same traversal as BuildRowData, but adds the node's first three numbers to
        /// ScaleX, ScaleY and ScaleFactor. Those totals are never reset here. The values array
        /// needs at least four entries.
        /// </summary>
        void SumNodeValues(TreeNode n, string prefix)
        {
            int i; for (i = 0; i < n.Nodes.Count; i++)
            {
                if (DataTables.MB_Setup.bool_checked && !n.Nodes[i].Checked)
                {
                    continue;
                }

                if (!n.Nodes[i].Name.Contains(StringTable.StringTable.f1E52Jtgp3(3846)))
                {
                    SumNodeValues(n.Nodes[i], prefix);
                    continue;
                }

                currentPath = "";
                AppendNodeNames(this, n.Nodes[i]);
                float[] values = XmlToNumber(TemplateGrid, rootPath + currentPath + StringTable.StringTable.f1E52Jtgp3(3858));
                ScaleX += values[0];
                ScaleY += values[1];
                ScaleFactor += values[2];

                DataRow r1 = TemplateTable.NewRow();
                // Replace removes every occurrence of the prefix plus separator, not only a
                // leading one.
                r1[StringTable.StringTable.f1E52Jtgp3(3870)] = currentPath.Replace(prefix + StringTable.StringTable.f1E52Jtgp3(3878), "");
                // Rounds to three decimals, so 1.23456 is stored as 1.235.
                r1[StringTable.StringTable.f1E52Jtgp3(3884)] = Math.Round(values[0], 3);
                r1[StringTable.StringTable.f1E52Jtgp3(3894)] = Math.Round(values[1], 3);
                r1[StringTable.StringTable.f1E52Jtgp3(3902)] = Math.Round(values[2], 3);
                // The extra text column is filled only when the fourth value exceeds 1, and is
                // otherwise left unset.
                if (values[3] > 1f)
                {
                    r1[StringTable.StringTable.f1E52Jtgp3(3910)] = string.Concat(StringTable.StringTable.f1E52Jtgp3(3918), values[3], StringTable.StringTable.f1E52Jtgp3(3928));
                }
                TemplateTable.Rows.Add(r1);
            }
        }
    }
}
