using System;
using System.Drawing;
using System.Windows.Forms;

namespace FormingExample
{
    /// <summary>
    /// A window holding the Forming canvas. Line draws from clicked points (right click ends it);
    /// a click selects, a drag moves, a grip reshapes, Delete removes, the wheel zooms, the middle
    /// button pans; Undo, Redo and Fit are on the bar.
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main()
        {
            var canvas = new Forming.Forming { Dock = DockStyle.Fill, BackColor = Color.Black };
            var bar = new ToolStrip();
            bar.Items.Add("Line", null, (s, e) => canvas.Command("Line"));
            bar.Items.Add("Undo", null, (s, e) => canvas.Revoke());
            bar.Items.Add("Redo", null, (s, e) => canvas.Redo());
            bar.Items.Add("Fit", null, (s, e) => canvas.ShowAll(0.1f));
            var form = new Form { Text = "Forming", ClientSize = new Size(800, 600) };
            form.Controls.Add(canvas);
            form.Controls.Add(bar);
            Application.Run(form);
        }
    }
}
