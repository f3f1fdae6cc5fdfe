/*
 * Adds nodes to a tree view whose node names map to paths under rootPath, either by rebuilding a
 * branch through BuildTreeNodes or by creating a new numbered leaf. FormAdds picks the target by
 * climbing from the selected node to the level that the item text requires, then passes it to
 * Adds, which rebuilds or calls PromptAndAddNode. currentPath is shared state: it is cleared
 * before each AppendNodeNames call and read right after, so those steps must keep their order.
 * TableSetup.bool_save marks unsaved grid edits and is cleared whenever the grid is saved here.
 */
using System.Windows.Forms;
using Publics;
using DataTables;
using Microsoft.VisualBasic;

namespace EvvaNor
{
    public partial class TreeViews_mb : TreeView
    {
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void FormAdds(string itemText)
        {
			// Item text equal to this fixed value skips the selection and rebuilds from the root.
			if (StringEquals(itemText, StringTable.StringTable.f1E52Jtgp3(3264)))
			{
				Adds(null, itemText);
				return;
			}

			TreeNode node = GetSelectedNode(this);
			// With nothing selected, the tree is first built from the root using another fixed
			// text, and the selection is read again.
			if (node == null)
			{
				Adds(null, StringTable.StringTable.f1E52Jtgp3(3276));
				node = GetSelectedNode(this);
			}

			int level = GetNodeLevel(node);
			if (StringEquals(itemText, StringTable.StringTable.f1E52Jtgp3(3288)))
			{
				// Climbs to the level-0 node from any depth; for example, a level-3 node goes up
				// three parents.
				if (level == 3)
					node = GetNodeParent(GetNodeParent(GetNodeParent(node)));
				else if (level == 2)
					node = GetNodeParent(GetNodeParent(node));
				else if (level == 1)
					node = GetNodeParent(node);
			}
			else
			{
				// A level-0 selection first gets Adds run with another fixed text, and the level
				// is recomputed from whatever node is selected afterwards.
				if (level == 0)
				{
					Adds(node, StringTable.StringTable.f1E52Jtgp3(3300));
					node = GetSelectedNode(this);
					level = GetNodeLevel(node);
				}

				if (StringEquals(itemText, StringTable.StringTable.f1E52Jtgp3(3312)))
				{
					// Climbs to level 1: level 3 goes up two parents, level 2 goes up one, and
					// level 1 stays put.
					if (level == 3)
						node = GetNodeParent(GetNodeParent(node));
					else if (level == 2)
						node = GetNodeParent(node);
				}
				else if (StringEquals(itemText, StringTable.StringTable.f1E52Jtgp3(3324)))
				{
					// Only a level-3 node moves up, so the target ends at level 2 or shallower.
					if (level == 3)
						node = GetNodeParent(node);
				}
			}

			Adds(node, itemText);
		}

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void Adds(TreeNode SelectedNode, string itemText)
        {
			string path = rootPath;
			int depth = 0;

			// A null node or this fixed text rebuilds from rootPath at depth 0, with no node path
			// added.
			if (SelectedNode == null || StringEquals(itemText, StringTable.StringTable.f1E52Jtgp3(3338)))
			{
				BuildTreeNodes(SelectedNode, itemText, path, depth);
				return;
			}

			// PromptAndAddNode calls AppendNodeNames without clearing currentPath, so this reset
			// must come first.
			currentPath = "";
			int level = GetNodeLevel(SelectedNode);

			if (StringEquals(itemText, StringTable.StringTable.f1E52Jtgp3(3350)))
			{
				PromptAndAddNode(SelectedNode, itemText);
				return;
			}

			// Any text not matched above leaves the tree unchanged.
			if (!StringEquals(itemText, StringTable.StringTable.f1E52Jtgp3(3364)))
				return;

			// A level-1 node is swapped for its parent, so the rebuilt branch at depth 2 is named
			// from the parent's ancestry.
			if (level == 1)
				SelectedNode = GetNodeParent(SelectedNode);
			AppendNodeNames(this, SelectedNode);
			path = ConcatThreeStrings(path, currentPath, StringTable.StringTable.f1E52Jtgp3(3376));
			depth = 2;
			BuildTreeNodes(SelectedNode, itemText, path, depth);
		}

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void PromptAndAddNode(TreeNode node, string itemText)
        {
			// When the grid has unsaved edits, the user may save them before the grid is cleared
			// below.
			if (TableSetup.bool_save)
			{
				DialogResult result = ShowMessageWithButtons(ConcatStrings(GetControlText(label_lbmc), StringTable.StringTable.f1E52Jtgp3(3110)), StringTable.StringTable.f1E52Jtgp3(3136), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
				if (result == DialogResult.Yes)
					SaveDataGridTable(TemplateGrid, TemplateGrid, "");
			}

			// A node whose name contains this fixed text is swapped for its parent, so the new
			// leaf is added beside it rather than under it.
			if (StringContains(GetNodeName(node), StringTable.StringTable.f1E52Jtgp3(3148)))
				node = GetNodeParent(node);
			AppendNodeNames(this, node);

			// count is the first free index; for example, if the files for 1 and 2 exist, count is
			// 3 and both the new node's name and its text carry 3.
			int count = CountMatchingItems(ConcatThreeStrings(rootPath, currentPath, StringTable.StringTable.f1E52Jtgp3(3160)));
			object[] nameParts = new object[5];
			nameParts[0] = rootPath;
			nameParts[1] = currentPath;
			nameParts[2] = StringTable.StringTable.f1E52Jtgp3(3176);
			nameParts[3] = count;
			nameParts[4] = StringTable.StringTable.f1E52Jtgp3(3192);
			string nodeName = ConcatArray(nameParts);

			// Rows are cleared only when more than one exists; the grid is then saved, its temp
			// data deleted and the save flag reset, so the new entry starts blank.
			if (GetGridRowCount(TemplateGrid) > 1)
				ClearGridRows(GetGridRows(TemplateGrid));

			SetControlText(textBox_xtcs, StringTable.StringTable.f1E52Jtgp3(3204));
			SetControlText(label_lbmc, ReplaceString(ConcatThree(currentPath, StringTable.StringTable.f1E52Jtgp3(3210), count), StringTable.StringTable.f1E52Jtgp3(3226), StringTable.StringTable.f1E52Jtgp3(3232)));
			SaveDataGridTable(TemplateGrid, TemplateGrid, "");
			DeleteTempData(TemplateGrid);
			TableSetup.bool_save = false;
			SetItemEnabled(save, false);
			SetEnabled(TemplateGrid, true);

			// Image indices 6 and 7 give the normal and selected icons, and selecting the new node
			// makes it current.
			TreeNode newNode = new TreeNode();
			SetNodeText(newNode, ConcatTwo(StringTable.StringTable.f1E52Jtgp3(3238), count));
			SetNodeName(newNode, nodeName);
			SetImageIndex(newNode, 6);
			SetSelectedImageIndex(newNode, 7);
			AddNode(GetNodes(node), newNode);
			SetSelectedNode(this, newNode);
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private void LoadNodePaths(TreeNode node)
		{
			currentPath = "";
			AppendNodeNames(this, node);
			// PathParts holds the level as text, the full path and the node text, plus a marker
			// only when a file exists at the path with a fixed suffix.
			PathParts[0] = ConcatOne(GetNodeLevel(node));
			PathParts[1] = ConcatStrings(rootPath, currentPath);
			PathParts[2] = GetNodeText(node);
			PathParts[3] = FileExists(ConcatThreeStrings(rootPath, currentPath, StringTable.StringTable.f1E52Jtgp3(3382))) ? StringTable.StringTable.f1E52Jtgp3(3394) : "";

			// Unlike in PromptAndAddNode, pending edits are saved here without asking.
			if (!TableSetup.bool_save)
				return;
			SaveDataGridTable(TemplateGrid, TemplateGrid, "");
			TableSetup.bool_save = false;
			SetItemEnabled(save, false);
		}

        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private int CountUntilMissing(string basePath)
		{
			// Returns the smallest index from 1 up with no directory at basePath plus that index;
			// if none exist, it returns 1.
			int index = 0;
			string candidate;
			do
			{
				index++;
				candidate = ConcatTwo(basePath, index);
			}
			while (DirectoryExists(candidate));
			return index;
		}

		[System.Runtime.CompilerServices.MethodImpl(
		           System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private int CountMatchingItems(string basePath)
		{
			// Same search over files, where each candidate is basePath, the index and a fixed
			// suffix; for example, if only the index-1 file exists, it returns 2.
			int index = 0;
			string candidate;
			do
			{
				index++;
				candidate = ConcatThree(basePath, index, StringTable.StringTable.f1E52Jtgp3(3252));
			}
			while (FileExists(candidate));
			return index;
		}

	}
}
