using System;
using System.Collections.Generic;
using System.Windows.Forms;
using EControls;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// The 目录 tree: a node per drawing of the project (the form fills it). A double-click opens
    /// the node's drawing as a tab of the form host; 新建图纸 adds an empty drawing through
    /// AddDrawing, which the form points at its project. The property grid shows the picked drawing
    /// and the entity selected in an open drawing.
    /// </summary>
    public class FileCatalog : UserControl
    {
        public Action<string, List<Entity>> AddDrawing;
        readonly EFormMDI mdi;
        readonly PropertyGrid grid;
        readonly TreeView tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        readonly Dictionary<Drawing, DrawForm> open = new Dictionary<Drawing, DrawForm>();

        public FileCatalog(EFormMDI mdi, PropertyGrid grid)
        {
            this.mdi = mdi;
            this.grid = grid;
            Controls.Add(tree);
            tree.ContextMenuStrip = new ContextMenuStrip();
            tree.ContextMenuStrip.Items.Add("新建图纸", null, (s, e) => AddDrawing?.Invoke("", new List<Entity>()));
            tree.NodeMouseDoubleClick += (s, e) => Open(e.Node);
            tree.AfterSelect += (s, e) => grid.SelectedObject = e.Node.Tag;
        }

        public void NodesClear()
        {
            tree.Nodes.Clear();
        }

        public void AddNode(TreeNode node)
        {
            tree.Nodes.Add(node);
        }

        /// <summary>Opens the node's drawing as a tab, or brings its open tab forward.</summary>
        public void Open(TreeNode node)
        {
            var d = node.Tag as Drawing;
            if (d == null)
                return;
            DrawForm f;
            if (!open.TryGetValue(d, out f) || f.IsDisposed)
            {
                f = new DrawForm(d);
                f.Current_SnowDraw.SeleEntityChanged += es => grid.SelectedObject = es != null && es.Count == 1 ? es[0] : null;
                open[d] = f;
            }
            mdi.AddForm(f);
        }
    }

    /// <summary>A drawing opened as a tab: a SnowDraw working on the drawing's own entity list.</summary>
    public class DrawForm : Form
    {
        public SnowDraw Current_SnowDraw { get; } = new SnowDraw { Dock = DockStyle.Fill, BackColor = System.Drawing.Color.Black };
        public Drawing Current_Drawing { get; }

        public DrawForm(Drawing d)
        {
            Current_Drawing = d;
            Text = d.Name;
            Controls.Add(Current_SnowDraw);
            Current_SnowDraw.LoadEntityS(d.EntityS);
        }

        public void Undo()
        {
            Current_SnowDraw.PushRecord();
        }

        public void Redo()
        {
            Current_SnowDraw.PopRecord();
        }
    }
}
