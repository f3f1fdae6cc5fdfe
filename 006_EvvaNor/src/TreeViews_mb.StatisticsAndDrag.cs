/*
 * Builds a per-node summary table from the tree and shows it in NumForm. It also lets the user
 * reorder nodes among their siblings with a left-button drag, and writes the whole tree to the
 * file at TemplateFolder. ShowNumberForm drives ExportCheckedNodes, which calls WriteNodeRow for
 * each exported node. TemplateTable is shared state that is rebuilt on every export, and
 * WriteNodeRow also reads and clears the ScaleX, ScaleY and ScaleFactor fields. HandleItemDrag,
 * HandleDragOver and HandleDragDrop run in that order during a drag, and a drop ends with
 * ToDatatable so the stored file follows the new order.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace EvvaNor
{
    public partial class TreeViews_mb : System.Windows.Forms.TreeView
    {
        void WriteNodeRow(TreeNode n)
        {
            // Each node adds two rows: first a row holding the node's name, then a row with the
            // three scale values.
            DataRow r = TemplateTable.NewRow();
            r[StringTable.StringTable.f1E52Jtgp3(3936)] = n.Name;
            TemplateTable.Rows.Add(r);
            // SumNodeValues runs between the two rows, so the second row holds the values it
            // leaves in the scale fields for this node.
            SumNodeValues(n, n.Name);
            r = TemplateTable.NewRow();
            r[StringTable.StringTable.f1E52Jtgp3(3944)] = StringTable.StringTable.f1E52Jtgp3(3952);
            // Values are rounded to three decimals; for example 1.23456 is written as 1.235.
            r[StringTable.StringTable.f1E52Jtgp3(3970)] = Math.Round(ScaleX, 3);
            r[StringTable.StringTable.f1E52Jtgp3(3980)] = Math.Round(ScaleY, 3);
            r[StringTable.StringTable.f1E52Jtgp3(3988)] = Math.Round(ScaleFactor, 3);
            TemplateTable.Rows.Add(r);
            // The fields are cleared after use, so values written for one node are not carried
            // into the next call.
            ScaleX = 0;
            ScaleY = 0;
            ScaleFactor = 0;
        }

        void ExportCheckedNodes()
        {
            // A new table is made on every call, so rows from an earlier export never remain; all
            // five columns hold strings.
            TemplateTable = new DataTable();
            TemplateTable.Columns.Add(StringTable.StringTable.f1E52Jtgp3(3996), typeof(string));
            TemplateTable.Columns.Add(StringTable.StringTable.f1E52Jtgp3(4004), typeof(string));
            TemplateTable.Columns.Add(StringTable.StringTable.f1E52Jtgp3(4014), typeof(string));
            TemplateTable.Columns.Add(StringTable.StringTable.f1E52Jtgp3(4022), typeof(string));
            TemplateTable.Columns.Add(StringTable.StringTable.f1E52Jtgp3(4030), typeof(string));
            // When the flag is off, only the selected node is exported, and nothing is exported if
            // no node is selected. When it is on, each checked top-level node is exported in tree
            // order.
            if (!DataTables.MB_Setup.bool_checked)
            {
                if (SelectedNode != null)
                    WriteNodeRow(SelectedNode);
            }
            else
                foreach (TreeNode n in Nodes)
                    if (n.Checked)
                        WriteNodeRow(n);
        }

        void ShowNumberForm()
        {
            // When saving is enabled, the grid is saved before the export runs.
            if (DataTables.TableSetup.bool_save)
                SaveDataGridTable(TemplateGrid, TemplateGrid, "");
            ExportCheckedNodes();
            // An empty table shows a message box instead of opening an empty form.
            if (TemplateTable.Rows.Count != 0)
            {
                NumForm f = new NumForm();
                f.Records = TemplateTable;
                f.Show();
            }
            else
                MessageBox.Show(StringTable.StringTable.f1E52Jtgp3(4038), StringTable.StringTable.f1E52Jtgp3(4070), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        void HandleDragDrop(object sender, DragEventArgs e) //when item is dragged over some other location and dropped
        {
            #region declarations
            TreeNode NodeMoving = (TreeNode)e.Data.GetData("System.Windows.Forms.TreeNode"); //the node you are moving
            TreeNode DestinationNode = null; //node where you are dropping your dragged node

            Point p = ((TreeView)sender).PointToClient(new Point(e.X, e.Y)); //the destination node is where you release the mouse button
            DestinationNode = GetNodeAt(p); //get the destination node

            // The copy is inserted first and the original is removed afterward; the clone carries
            // the node's child nodes with it.
            TreeNode NewNode = (TreeNode)NodeMoving.Clone();
            #endregion
            #region validation continued

            //nodes may only be moved among their siblings
            if (DestinationNode == null || DestinationNode.Parent != NodeMoving.Parent)
                return;

            #endregion
            #region move

            // Root nodes have no Parent, so they are inserted into the tree's own Nodes. The copy
            // goes at the destination's index, just before it. For example, dropping the node at
            // index 3 onto index 1 puts the copy at 1, and removing the original leaves it there.
            if (NodeMoving.Level != 0)
            {
                DestinationNode.Parent.Nodes.Insert(DestinationNode.Index, NewNode);
            }
            else
            {
                Nodes.Insert(DestinationNode.Index, NewNode);
            }
            SelectedNode = NewNode;
            //now we can remove the dragged node
            NodeMoving.Remove();
            // The new order is saved right away.
            ToDatatable(0);
            #endregion

        }
        void HandleDragOver(object sender, DragEventArgs e)
        {
            // Only data in the expected format allows a move; anything else shows the no-drop
            // cursor.
            if (e.Data.GetDataPresent(StringTable.StringTable.f1E52Jtgp3(4078)) == false)
            {
                e.Effect = DragDropEffects.None;
                return;
            }

            e.Effect = DragDropEffects.Move;//make sure we can move the node                   
        }

        void HandleItemDrag(object sender, ItemDragEventArgs e) //is fired when a node has began to be dragged into another position
        {          
            // Only left-button drags start a move.
            if (e.Button != MouseButtons.Left)
                return;
            DoDragDrop(e.Item, DragDropEffects.Move);//allow the user to move nodes
        }

        public void ToDatatable(int n = 0)
        {
            // An empty tree deletes the stored file instead of writing an empty table.
            if (Nodes.Count <= 0)
            {
                if (File.Exists(TemplateFolder))
                    File.Delete(TemplateFolder);
                return;
            }
            // NodeToTable fills this three-column table from the whole tree, and BinarySerialize
            // then writes it to TemplateFolder, which is used as a file path.
            DataTable t = new DataTable();
            t.Columns.Add(StringTable.StringTable.f1E52Jtgp3(4202), Type.GetType(StringTable.StringTable.f1E52Jtgp3(4210)));
            t.Columns.Add(StringTable.StringTable.f1E52Jtgp3(4240), Type.GetType(StringTable.StringTable.f1E52Jtgp3(4248)));
            t.Columns.Add(StringTable.StringTable.f1E52Jtgp3(4278), Type.GetType(StringTable.StringTable.f1E52Jtgp3(4286)));
            NodeToTable(Nodes, t);
            BinarySerialize(TemplateFolder, t);
        }

    }
}
