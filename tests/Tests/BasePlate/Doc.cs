using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using BasePlate;
using Grand;
using Snow;
using Tests.Snow;

namespace Tests.BasePlate
{
    /// <summary>
    /// A drawing opened in the program's document tab (DrawForm, which only the licensed main
    /// window hands out) at 800×600 under Xvfb, fed mouse and key events as the Snow tests feed
    /// their canvas, at the screen point where the view shows each world point.
    /// </summary>
    sealed class Doc : IDisposable
    {
        readonly Form form;
        public readonly SnowDraw Draw;

        public Doc(params Entity[] es) : this(new DrawForm(new Drawing("图1", es)) { ClientSize = new Size(800, 600) })
        {
        }

        Doc(DrawForm f)
        {
            form = f;
            Draw = f.Current_SnowDraw;
            f.Show();
            Canvas.Pump();
            if (Draw.EntityS.Count > 0)
                Draw.ShowAll();
        }

        /// <summary>A canvas already on screen, such as a dialog's.</summary>
        public Doc(SnowDraw draw)
        {
            Draw = draw;
        }

        /// <summary>The twin main window EForm (no licence check of its own), with the drawing of the entities opened from its catalogue.</summary>
        public static Doc InEForm(out EForm main, params Entity[] es)
        {
            main = Ui.Form();
            main.project.AddDrawing("图1", es);
            var catalog = (FileCatalog)typeof(EForm).GetField("FileCatalog", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(main);
            catalog.Open(new TreeNode { Tag = main.project.DrawingS[0] });
            Canvas.Pump(100);
            var d = new Doc((SnowDraw)SnowAttribute.Command("editor", null));
            d.Draw.ShowAll();
            return d;
        }

        /// <summary>Clicks the ribbon item held in the form's field of that name.</summary>
        public static void Ribbon(Form main, string field)
        {
            var item = main.GetType().GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(main);
            item.GetType().GetMethod("PerformClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(item, null);
            Canvas.Pump();
        }

        /// <summary>Calls the canvas's own handler for a mouse or key event.</summary>
        public static void Raise(Control c, string handler, EventArgs e)
        {
            typeof(Control).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { e.GetType() }, null).Invoke(c, new object[] { e });
        }

        public Point Screen(double x, double y) => Draw.FormPoint(new Point3d(x, y, 0));

        void Mouse(string handler, MouseButtons b, Point p, int clicks = 1)
        {
            Raise(Draw, handler, new MouseEventArgs(b, clicks, p.X, p.Y, 0));
        }

        public void Prompt() => Ui.Prompt(Draw);

        public void Idle() => Ui.Idle(Draw);

        /// <summary>A click answering a prompt.</summary>
        public void Click(double x, double y) => Ui.Click(Draw, x, y);

        /// <summary>A click with whatever tool is in place.</summary>
        public void Pick(double x, double y) => Pick(Screen(x, y));

        public void Pick(Point p)
        {
            Mouse("OnMouseMove", MouseButtons.None, p, 0);
            Mouse("OnMouseDown", MouseButtons.Left, p);
            Mouse("OnMouseUp", MouseButtons.Left, p);
            Canvas.Pump();
        }

        public void RightClick()
        {
            Prompt();
            Mouse("OnMouseDown", MouseButtons.Right, new Point(1, 1));
            Canvas.Pump();
        }

        /// <summary>Selects what is under the point, then double-clicks it.</summary>
        public void DoubleClick(double x, double y) => DoubleClick(Screen(x, y));

        public void DoubleClick(Point p)
        {
            Pick(p);
            Mouse("OnMouseDoubleClick", MouseButtons.Left, p, 2);
            Canvas.Pump();
        }

        /// <summary>
        /// Edits the entity's label whose tag the test accepts, found near world (x, y): its text
        /// is double-clicked, replaced by typing and committed by a click outside it.
        /// </summary>
        public void EditLabel(Entity e, Func<object, bool> tag, double x, double y, string text)
        {
            var c = Screen(x, y);
            int r = Draw.mMouseSize2;
            for (int d = 0; d < 60; d += 2)
                for (int dy = -d; dy <= d; dy += 2)
                    for (int dx = -d; dx <= d; dx += 2)
                    {
                        if (Math.Max(Math.Abs(dx), Math.Abs(dy)) != d) continue;
                        var p = new Point(c.X + dx, c.Y + dy);
                        var g = new GeometryEdit(Draw.mContext, Draw.DimTypeS, Draw.Width, Draw.Height, new Bounds(new Point(p.X - r, p.Y - r), new Point(p.X + r, p.Y + r)));
                        e.Draw(g);
                        if (!g.END || !tag(g.Data)) continue;
                        DoubleClick(p);
                        if (Draw.textBox == null) throw new InvalidOperationException("no text box at " + p);
                        Chars(text);
                        Pick(new Point(2, 2));
                        return;
                    }
            throw new InvalidOperationException("no label near " + x + "," + y);
        }

        /// <summary>The tag is the number n, or a pair whose second part is n.</summary>
        public static Func<object, bool> Tag(int n) => o => Equals(o, n) || o is object[] a && Equals(a[1], n);

        public void Type(string text) => Ui.Type(Draw, text);

        /// <summary>Characters as the window receives them (WM_CHAR), as into an open text box.</summary>
        public void Chars(string text)
        {
            foreach (char ch in text)
            {
                var m = Message.Create(Draw.Handle, 0x0102, (IntPtr)ch, IntPtr.Zero);
                typeof(SnowDraw).GetMethod("WndProc", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Draw, new object[] { m });
            }
            Canvas.Pump();
        }

        /// <summary>Runs the action once the first open form of type T (and the title, if given) shows, then closes that form.</summary>
        public static void WhenShown<T>(Action<T> act, string title = null) where T : Form
        {
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms)
                    if (f is T && f.Visible && (title == null || f.Text == title))
                    {
                        timer.Dispose();
                        Canvas.Pump(200);
                        // A failure leaves the test's own result unset; thrown here it would stop
                        // the dialog's loop with Mono's error window.
                        try { act((T)f); }
                        catch (Exception) { }
                        f.Close();
                        return;
                    }
            };
            timer.Start();
        }

        public void Dispose()
        {
            form?.Dispose();
        }
    }
}
