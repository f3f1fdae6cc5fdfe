using System.Drawing;
using System.Windows.Forms;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// A window showing entities in 3D on Snow's SnowDraw3D, fitted and turned to a corner view
    /// when it opens; dragging turns the view, double-clicking shows all.
    /// </summary>
    class Show3DForm : Form
    {
        internal readonly SnowDraw3D View = new SnowDraw3D { Dock = DockStyle.Fill, BackColor = Color.Black };

        public Show3DForm()
        {
            Text = "三维显示";
            ClientSize = new Size(800, 600);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(View);
            Shown += (s, e) =>
            {
                View.AutoAdapt();
                View.ShowAll();
                View.View(1);
            };
        }

        public void AddEntity(Entity e)
        {
            View.AddEntity(e);
        }
    }
}
