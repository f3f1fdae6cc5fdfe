using System;
using System.Drawing;
using System.Windows.Forms;
using Snow;

namespace Tests.Snow
{
    /// <summary>
    /// A SnowDraw on an 800×600 form under Xvfb, fed mouse and key events as a user's reach it.
    /// With the view untouched, screen (400 + x, 300 - y) is world (x, y).
    /// </summary>
    public class Canvas : SnowDraw
    {
        public readonly Form Form;

        public Canvas()
        {
            Form = new Form { ClientSize = new Size(800, 600) };
            Dock = DockStyle.Fill;
            Form.Controls.Add(this);
            Form.Show();
            Pump();
        }

        public static Point Screen(double x, double y) => new Point((int)Math.Round(400 + x), (int)Math.Round(300 - y));

        public static void Pump(int ms = 0)
        {
            var end = DateTime.Now.AddMilliseconds(ms);
            do { Application.DoEvents(); System.Threading.Thread.Sleep(5); } while (DateTime.Now < end);
        }

        /// <summary>Pumps messages until the condition holds (or 10 s pass).</summary>
        public void Until(Func<bool> done)
        {
            var end = DateTime.Now.AddSeconds(10);
            while (!done())
            {
                if (DateTime.Now > end) throw new TimeoutException("tool " + tool?.GetType().Name + ", entities " + EntityS.Count + ", typed \"" + CoomString + "\"");
                Pump();
            }
        }

        /// <summary>Waits for the command thread to install a prompt tool.</summary>
        public void Prompt() => Until(() => tool != null && tool.GetType() != typeof(ToolBase));

        /// <summary>Waits for the command thread to end.</summary>
        public void Idle() => Until(() =>
        {
            var t = (System.Threading.Thread)typeof(SnowDraw).GetField("Command_Thread", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(this);
            return t == null || !t.IsAlive;
        });

        public void Move(double x, double y) => OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, Screen(x, y).X, Screen(x, y).Y, 0));

        public void Click(double x, double y, MouseButtons b = MouseButtons.Left)
        {
            Prompt();
            var p = Screen(x, y);
            OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0));
            OnMouseDown(new MouseEventArgs(b, 1, p.X, p.Y, 0));
            OnMouseUp(new MouseEventArgs(b, 1, p.X, p.Y, 0));
            Pump();
        }

        public void RightClick()
        {
            Prompt();
            OnMouseDown(new MouseEventArgs(MouseButtons.Right, 1, 400, 300, 0));
            Pump();
        }

        /// <summary>A click with the default tool (no prompt waiting).</summary>
        public void Pick(double x, double y)
        {
            var p = Screen(x, y);
            OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0));
            OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0));
            OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0));
            Pump();
        }

        public void DoubleClick(double x, double y)
        {
            var p = Screen(x, y);
            OnMouseDoubleClick(new MouseEventArgs(MouseButtons.Left, 2, p.X, p.Y, 0));
            Pump();
        }

        public void Wheel(double x, double y, int delta) => OnMouseWheel(new MouseEventArgs(MouseButtons.None, 0, Screen(x, y).X, Screen(x, y).Y, delta));

        /// <summary>Characters as the window receives them (WM_CHAR), as into the text box.</summary>
        public void Chars(string text)
        {
            foreach (char ch in text)
            {
                var m = Message.Create(Handle, 0x0102, (IntPtr)ch, IntPtr.Zero);
                WndProc(ref m);
            }
            Pump();
        }

        /// <summary>A middle-button drag from a to b.</summary>
        public void Middle(Point a, Point b)
        {
            OnMouseDown(new MouseEventArgs(MouseButtons.Middle, 1, a.X, a.Y, 0));
            OnMouseMove(new MouseEventArgs(MouseButtons.Middle, 0, b.X, b.Y, 0));
            OnMouseUp(new MouseEventArgs(MouseButtons.Middle, 1, b.X, b.Y, 0));
        }

        public void Key(Keys k) => OnKeyDown(new KeyEventArgs(k));

        /// <summary>Types the text key by key, then Enter.</summary>
        public void Type(string text)
        {
            Prompt();
            foreach (char c in text)
                Key(c == ',' ? Keys.Oemcomma : c == '.' ? Keys.OemPeriod : c == '-' ? Keys.OemMinus : (Keys)char.ToUpperInvariant(c));
            Key(Keys.Enter);
            Pump();
        }

        public void Escape()
        {
            Prompt();
            Key(Keys.Escape);
            Pump();
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing) Form.Dispose();
        }
    }
}
