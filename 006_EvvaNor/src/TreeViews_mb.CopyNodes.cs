/*
 * Copies a single file or a whole template folder into a location worked out from a tree node,
 * then adds a matching node to this tree. BuildNodes reads its inputs from the PathParts array and
 * assembles the target folder in the currentPath field under rootPath. NormalizePath and
 * ResolveFilePath choose a folder or file name that is not already in use. AddDirectoryNodes then
 * recursively mirrors a copied folder's contents as child nodes.
 */
using System.IO;
using System.Windows.Forms;

namespace EvvaNor
{
	public partial class TreeViews_mb: TreeView {
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private void BuildNodes(TreeNode parentNode) {
			int level, depth; string name, path; int separatorIndex; TreeNode node; int imageGroup; string[] parts;
			level = GetNodeLevel(parentNode);
			depth = TextToInt(PathParts[0]);
			// The requested depth must be either the parent's level or one below it; otherwise a
			// message is shown, but the copy still goes ahead.
			if (!(depth >= level && depth <= level + 1)) {
				ShowMessage(StringTable.StringTable.GetString(3406));
			}
			name = "";
			path = "";
			// currentPath is cleared here so that AppendNodeNames builds the target path from
			// scratch for this call.
			currentPath = "";
			// A non-empty PathParts[3] selects the single-file branch; a level-0 parent returns
			// before anything is copied or added.
			if (!StringEquals(PathParts[3], "")) {
				if (level < 1) {
					return;
				}
				if (StringContains(GetNodeName(parentNode), StringTable.StringTable.GetString(3434))) {
					parentNode = GetNodeParent(parentNode);
				}
				AppendNodeNames(this, parentNode);
				name = ResolveFilePath(ConcatThreeStrings(rootPath, currentPath, StringTable.StringTable.GetString(3446)), PathParts[2], PathParts[3]);
				parts = new string[5];
				parts[0] = rootPath;
				parts[1] = currentPath;
				parts[2] = StringTable.StringTable.GetString(3452);
				parts[3] = name;
				parts[4] = PathParts[3];
				path = ConcatStrings(parts);
				CopyFile(ConcatStrings(PathParts[1], PathParts[3]), path);
			} else {
				AppendNodeNames(this, parentNode);
				// One level deeper appends to currentPath; the same level cuts it back to just
				// past the last separator. For example, a separator at index 4 keeps the first 5
				// characters, and no separator (-1) leaves it empty.
				if (depth != level) {
					currentPath = ConcatStrings(currentPath, StringTable.StringTable.GetString(3428));
				} else {
					separatorIndex = LastIndexOfText(currentPath, StringTable.StringTable.GetString(3422));
					currentPath = SubstringRange(currentPath, 0, separatorIndex + 1);
				}
				name = NormalizePath(ConcatStrings(rootPath, currentPath), PathParts[2]);
				path = ConcatThreeStrings(rootPath, currentPath, name);
				CopyTemplateFiles(PathParts[1], path, "");
			}
			node = new TreeNode();
			SetNodeText(node, name);
			SetNodeName(node, path);
			// Images come in pairs, 2g and 2g+1. A file forces group 3, giving 6 and 7, the same
			// pair AddDirectoryNodes gives to files.
			imageGroup = GetNodeLevel(parentNode);
			if (StringNotEquals(PathParts[3], "")) {
				imageGroup = 3;
			}
			SetImageIndex(node, imageGroup * 2);
			SetSelectedImageIndex(node, imageGroup * 2 + 1);
			// A same-level folder is attached to the parent's parent, so it becomes a sibling of
			// the selected node.
			if (StringNotEquals(PathParts[0], StringTable.StringTable.GetString(3458)) && depth == level && StringEquals(PathParts[3], "")) {
				parentNode = GetNodeParent(parentNode);
			}
			if (StringEquals(PathParts[0], StringTable.StringTable.GetString(3464))) {
				AddNode(GetTreeNodes(this), node);
			} else {
				AddNode(GetNodes(parentNode), node);
			}
			if (StringEquals(PathParts[3], "")) {
				AddDirectoryNodes(node, path);
			}
			// The source is cleared so the same PathParts values are not copied a second time.
			PathParts[1] = "";
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private string NormalizePath(string basePath, string folderName) {
			bool exists;
			// The suffix is always appended at least once and keeps accumulating until the
			// combined path no longer exists.
			do {
				folderName = ConcatStrings(folderName, StringTable.StringTable.GetString(3470));
				exists = DirectoryExists(ConcatStrings(basePath, folderName));
			} while (exists);
			return folderName;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private string ResolveFilePath(string basePath, string fileName, string extension) {
			bool exists;
			do {
				fileName = ConcatStrings(fileName, StringTable.StringTable.GetString(3480));
				exists = FileExists(ConcatThreeStrings(basePath, fileName, extension));
			} while (exists);
			return fileName;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private bool AddDirectoryNodes(TreeNode parentNode, string directoryPath) {
			DirectoryInfo directory; int level, directoryIndex; DirectoryInfo subDirectory; TreeNode directoryNode; FileInfo file; TreeNode fileNode;
			DirectoryInfo[] subDirectories; int index; FileInfo[] files;
			if (!DirectoryExists(directoryPath)) {
				return false;
			}
			directory = new DirectoryInfo(directoryPath);
			// Returns false, adding nothing, when the folder is missing or has no subfolders and
			// no matching files.
			if ((GetSubDirectories(directory)).Length + (GetDirectoryFiles(directory, StringTable.StringTable.GetString(3490))).Length == 0) {
				return false;
			}
			level = GetNodeLevel(parentNode);
			directoryIndex = -1;
			subDirectories = GetSubDirectories(directory);
			index = 0;
			while (index < subDirectories.Length) {
				subDirectory = subDirectories[index];
				// Counts from -1 so that it equals the position, among the nodes added by this
				// call, of the folder node just added; the recursion fetches that node back by
				// this index.
				directoryIndex++;
				directoryNode = new TreeNode();
				SetNodeText(directoryNode, GetName(subDirectory));
				SetNodeName(directoryNode, ReplaceString(GetFullName(subDirectory), rootPath, ""));
				SetToolTipText(directoryNode, GetName(subDirectory));
				// One level deeper than the parent: (level+1)*2 and (level+1)*2+1.
				SetImageIndex(directoryNode, level * 2 + 2);
				SetSelectedImageIndex(directoryNode, level * 2 + 3);
				AddNode(GetNodes(parentNode), directoryNode);
				AddDirectoryNodes(GetNodeAtIndex(GetNodes(parentNode), directoryIndex), ConcatThreeStrings(directoryPath, StringTable.StringTable.GetString(3504), GetName(subDirectory)));
				index++;
			}
			files = GetDirectoryFiles(directory, StringTable.StringTable.GetString(3510));
			index = 0;
			while (index < files.Length) {
				file = files[index];
				if (EndsWithText(ToLowerCase(GetName(file)), StringTable.StringTable.GetString(3524))) {
					fileNode = new TreeNode();
					// Drops the last four characters of the name; for example, a 10-character name
					// keeps its first 6.
					SetNodeText(fileNode, SubstringRange(GetName(file), 0, GetStringLength(GetName(file)) - 4));
					SetNodeName(fileNode, ReplaceString(GetFullName(file), rootPath, ""));
					SetToolTipText(fileNode, GetNodeText(fileNode));
					ExpandNode(fileNode);
					SetImageIndex(fileNode, 6);
					SetSelectedImageIndex(fileNode, 7);
					AddNode(GetNodes(parentNode), fileNode);
				}
				index++;
			}
			return true;
		}
	}
}
