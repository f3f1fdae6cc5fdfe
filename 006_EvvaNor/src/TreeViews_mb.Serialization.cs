/*
 * Builds tree data from the file system and saves or restores objects for a TreeView subclass.
 * GetDirs walks a folder tree into a DataTable, one column per depth, with optional file names in
 * the next column. BinarySerialize and BinaryDeserialize write and read one object with
 * BinaryFormatter and show errors in a message box instead of throwing. The node handlers copy a
 * node's checked state down to all its descendants and leave node drawing to the default renderer.
 */
using System;
using System.Windows.Forms;
using System.IO;
using Publics;
using System.Data;

namespace EvvaNor
{
    public partial class TreeViews_mb : TreeView
    {
        /// <summary>
        /// Level is incremented on entry, so a top call with -1 lists the folders of dir_p at level
        /// 0 and recurses once into each. The recursive call, at level 1, records those folders'
        /// subfolders without going deeper. The table needs at least three columns.
        /// </summary>
        public void GetDirs(ref DataTable dt, DirectoryInfo dir_p, int level)
        {
            level++;
            DirectoryInfo[] folder = dir_p.GetDirectories();
            // A folder with no subfolders gets one row holding its own and its ancestors' names.
            // At level 1, for example, the loop runs once and row[0] is the folder's own name.
            if (folder.Length == 0)
            {
                DataRow row = dt.NewRow();
                DirectoryInfo folder_p = dir_p;
                for (int i = 0; i < level; i++)
                {
                    row[level - 1 - i] = folder_p.Name;
                    folder_p = folder_p.Parent;
                }
                dt.Rows.Add(row);
                return;
            }
            for (int i = 0; i < folder.Length; i++)
            {
                if (level == 0)
                {
                    string name_p = folder[i].Name;
                    // Files are first narrowed by a string-table pattern, then again by a
                    // lower-cased suffix test.
                    FileInfo[] folder2 = folder[i].GetFiles(global::StringTable.StringTable.f1E52Jtgp3(4560));
                    // With no pattern match, the folder still gets a row holding only its name.
                    if (folder2.Length == 0)
                    {
                        DataRow row = dt.NewRow();
                        row[0] = name_p;
                        dt.Rows.Add(row);
                    }
                    else
                    {
                        for (int j = 0; j < folder2.Length; j++)
                        {
                            // If files match the pattern but none pass the suffix test, no row is
                            // added for this folder.
                            if (!folder2[j].Name.ToLower().EndsWith(global::StringTable.StringTable.f1E52Jtgp3(4574)))
                            {
                                continue;
                            }
                            DataRow row = dt.NewRow();
                            row[0] = name_p;
                            row[1] = folder2[j].Name;
                            dt.Rows.Add(row);
                        }
                    }
                    // Level is still 0 here, so the child call runs the level 1 branch below.
                    GetDirs(ref dt, folder[i], level);
                }
                else if (level == 1)
                {
                    string name_p = folder[i].Parent.Name;
                    string file_p = folder[i].Name;
                    // Same two-step filter as above, one column further right, with the parent
                    // name in column 0.
                    FileInfo[] folder2 = folder[i].GetFiles(global::StringTable.StringTable.f1E52Jtgp3(4586));
                    if (folder2.Length == 0)
                    {
                        DataRow row = dt.NewRow();
                        row[0] = name_p;
                        row[1] = file_p;
                        dt.Rows.Add(row);
                    }
                    else
                    {
                        for (int j = 0; j < folder2.Length; j++)
                        {
                            if (!folder2[j].Name.ToLower().EndsWith(global::StringTable.StringTable.f1E52Jtgp3(4600)))
                            {
                                continue;
                            }
                            DataRow row = dt.NewRow();
                            row[0] = name_p;
                            row[1] = file_p;
                            row[2] = folder2[j].Name;
                            dt.Rows.Add(row);
                        }
                    }
                }
            }
        }

        public void BinarySerialize(string fileName, object obj)
        {
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bFormatter =
            new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            System.IO.FileStream fileStream = null;
            try
            {
                // FileMode.Create replaces any existing file of that name.
                fileStream = new System.IO.FileStream(fileName,
                System.IO.FileMode.Create);
                bFormatter.Serialize(fileStream, obj);
            }
            catch (Exception e)
            {
                // Errors are shown, not rethrown, so callers cannot tell whether the write
                // succeeded.
                MessageBox.Show(e.Message);
            }
            finally
            {
                if (fileStream != null)
                    fileStream.Close();
            }
        }

        /// <summary>
        /// Returns null if the file cannot be opened or read, after showing the error.
        /// </summary>
        public object BinaryDeserialize(string fileName)
        {
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bFormatter =
            new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            System.IO.FileStream fileStream = null;
            object obj = null;
            try
            {
                fileStream = new System.IO.FileStream(fileName,
                System.IO.FileMode.Open);
                obj = bFormatter.Deserialize(fileStream);
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message, global::StringTable.StringTable.f1E52Jtgp3(4612), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            finally
            {
                if (fileStream != null)
                    fileStream.Close();
            }
            return obj;
        }
        
        void HandleNodeSelect2(object sender, TreeViewEventArgs e)
        {
            // Clearing the flag makes any call raised while the children change do nothing, then
            // restores it.
            if (IsInitialized)
            {
                IsInitialized = false;
                SetNodesChecked(e.Node, e.Node.Checked);
                IsInitialized = true;
            }
        }

        /// <summary>
        /// Goes depth-first and sets every descendant, not only direct children, to the given
        /// state.
        /// </summary>
        void SetNodesChecked(TreeNode n, bool bl)
        {
            foreach (TreeNode o in n.Nodes)
            {
                o.Checked = bl;
                if (o.GetNodeCount(true) > 0)
                {
                    SetNodesChecked(o, bl);
                }
            }
        }

            void HandleDrawNode(object sender, DrawTreeNodeEventArgs e)
        {
            // Lets the control draw each node itself.
            e.DrawDefault = true;
        }
    }
}
