/*
 * Responds to clicks and selection on the tree's nodes. A click on a node whose name contains a
 * looked-up marker rebuilds the shared currentPath field from the node through AppendNodeNames and
 * compares it with the path shown in label_lbmc. When the two differ, it may offer to save the
 * open grid, then opens and loads the table found under rootPath plus the new path. A right click
 * then fills contextMenuStrip2 with a name list chosen by the node's depth and shows it at the
 * cursor. Selecting a node sets its image by depth.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Publics;
using DataTables;
using Microsoft.VisualBasic;

namespace EvvaNor
{
    public partial class TreeViews_mb : TreeView
    {
        private void HandleNodeMouseClick(object n, TreeNodeMouseClickEventArgs o)
        {
            // The cursor is read before any dialog or table loading, so the menu still opens where
            // the click happened.
            int x = Cursor.Position.X;
            int y = Cursor.Position.Y;
            // A TreeView does not select a node on a right click by itself, so the node is
            // selected here for the menu commands to act on.
            this.SelectedNode = o.Node;

            if (o.Node.Name.Contains(StringTable.StringTable.f1E52Jtgp3(2102)))
            {
                // The label text is turned into a path by replacing one looked-up substring with
                // another, so it can be compared with what AppendNodeNames builds.
                string previousPath = this.label_lbmc.Text.Replace(StringTable.StringTable.f1E52Jtgp3(2114), StringTable.StringTable.f1E52Jtgp3(2120));
                // currentPath must be cleared first; otherwise the names from this click would be
                // added to the path from the last one.
                currentPath = "";
                AppendNodeNames(this, o.Node);
                // Clicking the node whose table is already open skips all loading, so the grid is
                // not reloaded.
                if (previousPath != currentPath)
                {
                    // The save prompt appears only when TableSetup.bool_save is set and a file
                    // exists for the previous path with a looked-up suffix; answering No still
                    // switches tables.
                    if (TableSetup.bool_save && File.Exists(rootPath + previousPath + StringTable.StringTable.f1E52Jtgp3(2126)))
                    {
                        DialogResult res = MessageBox.Show(this.label_lbmc.Text + StringTable.StringTable.f1E52Jtgp3(2138), StringTable.StringTable.f1E52Jtgp3(2164), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                        if (res == DialogResult.Yes)
                        {
                            SaveDataGridTable(TemplateGrid, TemplateGrid, "");
                        }
                    }
                    CompareSplitPaths(previousPath, currentPath);
                    MB_Table table = OpenTableView(TemplateGrid, TemplateGrid, rootPath + currentPath);
                    // When no table opens, the grid is disabled and the label replaced, so nothing
                    // can be edited against the failed path.
                    if (table == null)
                    {
                        this.label_lbmc.Text = StringTable.StringTable.f1E52Jtgp3(2176);
                        TemplateGrid.Enabled = false;
                    }
                    else
                    {
                        LoadTemplate(currentPath, table);
                    }
                }
            }

            // Only the right button goes on to build the context menu.
            if (o.Button != MouseButtons.Right)
            {
                return;
            }

            this.contextMenuStrip2.Items.Clear();

            string[] menuNames = null;
            // Levels 0, 1 and 2 have lists of ten, seven and six names.
            if (o.Node.Level == 0)
            {
                menuNames = new string[]
                {
                    StringTable.StringTable.f1E52Jtgp3(2192),
                    StringTable.StringTable.f1E52Jtgp3(2208),
                    StringTable.StringTable.f1E52Jtgp3(2220),
                    StringTable.StringTable.f1E52Jtgp3(2232),
                    StringTable.StringTable.f1E52Jtgp3(2246),
                    StringTable.StringTable.f1E52Jtgp3(2254),
                    StringTable.StringTable.f1E52Jtgp3(2262),
                    StringTable.StringTable.f1E52Jtgp3(2270),
                    StringTable.StringTable.f1E52Jtgp3(2280),
                    StringTable.StringTable.f1E52Jtgp3(2298)
                };
            }
            else if (o.Node.Level == 1)
            {
                menuNames = new string[]
                {
                    StringTable.StringTable.f1E52Jtgp3(2306),
                    StringTable.StringTable.f1E52Jtgp3(2322),
                    StringTable.StringTable.f1E52Jtgp3(2334),
                    StringTable.StringTable.f1E52Jtgp3(2348),
                    StringTable.StringTable.f1E52Jtgp3(2356),
                    StringTable.StringTable.f1E52Jtgp3(2364),
                    StringTable.StringTable.f1E52Jtgp3(2372)
                };
            }
            else if (o.Node.Level == 2)
            {
                menuNames = new string[]
                {
                    StringTable.StringTable.f1E52Jtgp3(2382),
                    StringTable.StringTable.f1E52Jtgp3(2398),
                    StringTable.StringTable.f1E52Jtgp3(2412),
                    StringTable.StringTable.f1E52Jtgp3(2420),
                    StringTable.StringTable.f1E52Jtgp3(2428),
                    StringTable.StringTable.f1E52Jtgp3(2436)
                };
            }

            foreach (string menuName in menuNames)
            {
                // Names of zero or one character add no menu item.
                if (menuName.Length <= 1)
                {
                    continue;
                }

                ToolStripMenuItem menuItem = new ToolStripMenuItem();
                // Only items whose name matches one of six looked-up names get an image from the
                // matching command; all others show text only.
                if (menuName == StringTable.StringTable.f1E52Jtgp3(2446))
                {
                    SetItemImage(menuItem, GetCopyCommand());
                }
                else if (menuName == StringTable.StringTable.f1E52Jtgp3(2454))
                {
                    SetItemImage(menuItem, GetPasteCommand());
                }
                else if (menuName == StringTable.StringTable.f1E52Jtgp3(2462))
                {
                    SetItemImage(menuItem, GetDeleteCommand());
                }
                else if (menuName == StringTable.StringTable.f1E52Jtgp3(2470))
                {
                    SetItemImage(menuItem, GetDefaultCommand());
                }
                else if (menuName == StringTable.StringTable.f1E52Jtgp3(2484))
                {
                    SetItemImage(menuItem, GetAddBuildingCommand());
                }
                else if (menuName == StringTable.StringTable.f1E52Jtgp3(2496))
                {
                    SetItemImage(menuItem, GetStatisticsCommand());
                }
                menuItem.Text = menuName;
                this.contextMenuStrip2.Items.Add(menuItem);
            }

            this.contextMenuStrip2.Show(x, y);
        }

        private void HandleNodeSelect(object n, TreeViewEventArgs o)
        {
            // Level 0 nodes get image 0 and level 1 nodes get image 2; deeper nodes keep their
            // current image.
            if (o.Node.Level == 0)
            {
                o.Node.ImageIndex = 0;
            }
            else if (o.Node.Level == 1)
            {
                o.Node.ImageIndex = 2;
            }
        }
    }
}
