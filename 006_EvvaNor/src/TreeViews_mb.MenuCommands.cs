/*
 * Runs the tree's context-menu commands by matching the clicked item's text, then renames, checks,
 * opens, refreshes, creates, deletes, generates or exports. Paths are built the same way
 * throughout: currentPath is reset to empty, AppendNodeNames fills it from a node, and rootPath
 * plus currentPath gives a folder, or with ".xml" a file. A node whose Name contains "." is
 * treated as a file and any other node as a folder. Helpers handle opening in Explorer, deleting
 * to the recycle bin, copying template folders recursively and creating numbered folder nodes.
 */
using System;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace EvvaNor
{
    public partial class TreeViews_mb : TreeView
    {
        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        private void OnContextMenuItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // mb stays null unless the delete branch opens a table view, and LoadTemplate runs
            // only when that open returns a non-null table.
            DataTables.MB_Table mb = null;
            try
            {
                // contextMenuStrip2 is closed before any branch runs, including those that show
                // dialogs.
                CloseDropDown(contextMenuStrip2);

                // Each branch tests the clicked text in turn, and the first match runs and
                // returns. Text that matches no branch does nothing.
                if (StringEquals(GetItemText(GetClickedItem(e)), "修改文件名"))
                {
                    BeginNodeEdit(GetSelectedNode(this));
                    return;
                }

                // Flips the CheckBoxes setting for the whole tree and stores the resulting state
                // in MB_Setup.bool_checked.
                if (StringEquals(GetItemText(GetClickedItem(e)), "设置子级全选"))
                {
                    if (GetCheckBoxes(this))
                    {
                        SetCheckBoxes(this, false);
                    }
                    else
                    {
                        SetCheckBoxes(this, true);
                    }
                    DataTables.MB_Setup.bool_checked = GetCheckBoxes(this);
                    return;
                }

                if (StringEquals(GetItemText(GetClickedItem(e)), "直接打开"))
                {
                    OpenNodeInExplorer(GetSelectedNode(this));
                    return;
                }

                if (StringEquals(GetItemText(GetClickedItem(e)), "刷新"))
                {
                    ToDatatable(0);
                    RefreshTreeView();
                    return;
                }

                // This test uses contains rather than equals, so any label holding "添加TABLE语句"
                // lands here, and its full text goes to Adds.
                if (StringContains(GetItemText(GetClickedItem(e)), "添加TABLE语句"))
                {
                    Adds(GetSelectedNode(this), GetItemText(GetClickedItem(e)));
                    return;
                }

                if (StringEquals(GetItemText(GetClickedItem(e)), "刷新文件"))
                {
                    LoadNodePaths(GetSelectedNode(this));
                    return;
                }

                // When PathParts[1] is empty, this test fails and the later checks cannot match
                // "新建文件", so the click does nothing.
                if (StringEquals(GetItemText(GetClickedItem(e)), "新建文件") && StringNotEquals(PathParts[1], ""))
                {
                    BuildNodes(GetSelectedNode(this));
                    return;
                }

                if (StringEquals(GetItemText(GetClickedItem(e)), "删除文件"))
                {
                    DeleteNode(GetSelectedNode(this));
                    // currentPath is rebuilt from whatever node is selected after the removal, not
                    // from the deleted one.
                    currentPath = "";
                    AppendNodeNames(this, GetSelectedNode(this));
                    SetControlText(label_lbmc, "");

                    // If that node has an .xml file, it is loaded into TemplateGrid. Otherwise the
                    // grid is emptied and disabled.
                    if (FileExists(ConcatThreeStrings(rootPath, currentPath, ".xml")))
                    {
                        mb = OpenTableView(TemplateGrid, TemplateGrid, ConcatStrings(rootPath, currentPath));
                        if (mb != null)
                        {
                            LoadTemplate(currentPath, mb);
                        }
                    }
                    else
                    {
                        ClearGridRows(GetGridRows(TemplateGrid));
                        SetEnabled(TemplateGrid, false);
                    }
                    return;
                }

                if (StringEquals(GetItemText(GetClickedItem(e)), "生成文件"))
                {
                    ShowNumberForm();
                    return;
                }

                if (StringEquals(GetItemText(GetClickedItem(e)), "导出EXCEL表格"))
                {
                    ToExcel();
                    return;
                }
            }
            catch (Exception msg)
            {
                // Any exception from a branch is reported in an OK box and is not rethrown.
                ShowMessageWithButtons(GetExceptionMessage(msg), "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        private void OpenNodeInExplorer(TreeNode n)
        {
            String path = "";

            if (n != null)
            {
                // For a file node, the parent node's folder is opened instead.
                if (StringContains(GetNodeName(n), "."))
                {
                    n = GetNodeParent(n);
                }

                currentPath = "";
                AppendNodeNames(this, n);
                path = ConcatStrings(rootPath, currentPath);
            }

            // If n is null, path stays "", so Explorer opens rootPath. The same fallback applies
            // when the built folder is missing.
            if (!StringEquals(path, "") && DirectoryExists(path))
            {
                StartProcess(path);
                return;
            }

            StartProcess(rootPath);
        }

        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        private void DeleteNode(TreeNode n)
        {
            DialogResult res;

            res = ShowMessageWithButtons(ConcatThreeStrings("确定删除【", GetNodeText(GetSelectedNode(this)), "】吗？"), "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);

            // Cancel, or closing the box, leaves both the disk and the tree unchanged.
            if (!(res == DialogResult.OK))
            {
                return;
            }

            currentPath = "";
            AppendNodeNames(this, n);

            // The "." test reads the selected node, while the path comes from n. The context-menu
            // caller passes the selected node, so the two agree.
            if (StringContains(GetNodeName(GetSelectedNode(this)), "."))
            {
                // Both deletions go to the recycle bin and show only error dialogs.
                DeleteFileToRecycle(ConcatThreeStrings(rootPath, currentPath, ".xml"), Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin);
            }
            else
            {
                DeleteDirectoryToRecycle(ConcatStrings(rootPath, currentPath), Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin);
            }

            // The tree node is removed only after the deletion call returns. If that call throws,
            // the node stays and the caller reports the error.
            RemoveNode(GetTreeNodes(this), n);
        }

        /// <summary>
        /// Recursively copies entries from sourceDir into targetDir. Each existing file triggers its
        /// own Yes/No prompt, and No keeps the existing file. Returns true only when this call
        /// finishes without an exception. A failure in a subfolder is shown by that call and does
        /// not stop this loop.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        bool CopyTemplateFiles(String sourceDir = "", String targetDir = "", String af = "")
        {
            bool mk = false;
            int i;
            string[] files;
            string path = "", str_new = "", entry = "";
            DialogResult MsgBoxResult;
            try
            {
                // When targetDir already exists, the folder created is targetDir plus af. Entries
                // are still copied into targetDir itself.
                if (DirectoryExists(targetDir))
                {
                    CreateDirectory(TrimString(ConcatStrings(targetDir, af)));
                }
                else
                {
                    CreateDirectory(TrimString(targetDir));
                }

                files = GetFileSystemEntries(sourceDir);

                for (i = 0; i < files.Length; i++)
                {
                    entry = files[i];

                    if (!DirectoryExists(entry))
                    {
                        // The file name is the text after the last backslash. For example,
                        // "C:\t\a.xml" gives "a.xml", which is copied to targetDir\a.xml.
                        path = SubstringFrom(entry, entry.LastIndexOf(@"\") + 1);
                        str_new = ConcatThreeStrings(targetDir, @"\", path);

                        if (!FileExists(str_new))
                        {
                            CopyFile(entry, str_new);
                        }
                        else
                        {
                            MsgBoxResult = ShowMessageWithButtons("文件夹中已经存在这个文件。\r\n想要用该文件替换它吗？", "确认文件替换",
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                            if (MsgBoxResult == DialogResult.Yes)
                            {
                                CopyFileOverwrite(entry, str_new, true);
                            }
                        }
                    }
                    else
                    {
                        // A subfolder is created in the target if missing and then filled by a
                        // recursive call with an empty af.
                        str_new = ConcatThreeStrings(targetDir, @"\", SubstringFrom(entry, entry.LastIndexOf(@"\") + 1));

                        if (!DirectoryExists(str_new))
                        {
                            CreateDirectory(str_new);
                        }

                        CopyTemplateFiles(entry, str_new, "");
                    }
                }
                // mk is set only after the whole loop, and the recursive calls' return values are
                // ignored.
                mk = true;
            }
            catch (Exception err1)
            {
                ShowMessage(GetExceptionMessage(err1));
            }

            return mk;
        }

        /// <summary>
        /// Creates a numbered folder and selects a node for it. For example, mainpath "abc" with
        /// lbid 3 gives the text "abc3" and the name f + "abc3".
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        private void BuildTreeNodes(TreeNode nt, string mainpath, string f, int tp)
        {
            int lbid;
            string str_path;
            TreeNode childNode;
            object[] objs;

            // lbid comes from CountUntilMissing over f plus mainpath and becomes the numeric
            // suffix.
            lbid = CountUntilMissing(ConcatThreeStrings(f, "", mainpath));

            objs = new object[4];
            objs[0] = f;
            objs[1] = "";
            objs[2] = mainpath;
            objs[3] = lbid;

            // The joined array, f + "" + mainpath + lbid, is both the folder created on disk and
            // the new node's Name.
            str_path = ConcatArray(objs);
            CreateDirectory(str_path);

            childNode = new TreeNode();
            SetNodeText(childNode, ConcatTwo(mainpath, lbid));
            SetNodeName(childNode, str_path);
            SetImageIndex(childNode, tp);
            // The selected image uses the next index after tp, so each depth's icon pairs with its
            // selected form.
            SetSelectedImageIndex(childNode, tp + 1);

            // Depth 0 (a building) puts the node at the tree's root level, not under nt.
            if (tp == 0)
            {
                AddNode(GetTreeNodes(this), childNode);
            }
            else
            {
                AddNode(GetNodes(nt), childNode);
            }

            // Selecting the new node makes later commands that use the selected node act on it.
            SetSelectedNode(this, childNode);
        }
    }
}
