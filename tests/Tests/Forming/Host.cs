using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Forming;

namespace Tests.FormingCanvas
{
    /// <summary>
    /// The canvas on a shown 400 × 300 form under the X display, driven through the handlers a
    /// user's mouse and keys reach. World (x, y) starts at device (x, -y).
    /// </summary>
    class Host : global::Forming.Forming
    {
        readonly Form form;

        public Host()
        {
            form = new Form { ClientSize = new Size(400, 300), StartPosition = FormStartPosition.Manual };
            Dock = DockStyle.Fill;
            BackColor = Color.Black;
            form.Controls.Add(this);
            form.Show();
            Pump(() => Entitys != null);
        }

        /// <summary>
        /// Runs the message loop until done holds; command and snap threads reach the canvas
        /// through Invoke, which needs it.
        /// </summary>
        public void Pump(Func<bool> done)
        {
            var end = DateTime.Now.AddSeconds(10);
            while (!done())
            {
                if (DateTime.Now > end)
                    throw new TimeoutException();
                Application.DoEvents();
                Thread.Sleep(5);
            }
        }

        Thread CommandThread
        {
            get { return (Thread)typeof(global::Forming.Forming).GetField("commandThread", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(this); }
        }

        /// <summary>
        /// Waits until the running command asks for input with a new tool, or has ended.
        /// </summary>
        void Settle(MouseTools.MouseTool before)
        {
            Pump(() =>
            {
                var t = CommandThread;
                return t == null || !t.IsAlive || InputTool != before && InputTool.GetType() != typeof(MouseTools.MouseTool)
                    && (t.ThreadState & System.Threading.ThreadState.WaitSleepJoin) != 0;
            });
        }

        public void Run(string name)
        {
            var before = InputTool;
            Command(name);
            Settle(before);
        }

        public void Down(int x, int y, MouseButtons b = MouseButtons.Left)
        {
            OnMouseDown(new MouseEventArgs(b, 1, x, y, 0));
        }

        public void Up(int x, int y, MouseButtons b = MouseButtons.Left)
        {
            OnMouseUp(new MouseEventArgs(b, 1, x, y, 0));
        }

        public void Click(int x, int y, MouseButtons b = MouseButtons.Left)
        {
            Down(x, y, b);
            Up(x, y, b);
            Application.DoEvents();
        }

        /// <summary>
        /// A click that answers the running command's prompt.
        /// </summary>
        public void Answer(int x, int y, MouseButtons b = MouseButtons.Left)
        {
            var before = InputTool;
            Click(x, y, b);
            Settle(before);
        }

        public void Move(int x, int y, MouseButtons b = MouseButtons.None)
        {
            OnMouseMove(new MouseEventArgs(b, 0, x, y, 0));
        }

        /// <summary>
        /// Moves the pointer and waits for the snap worker to offer the labelled point.
        /// </summary>
        public void Snap(int x, int y, string label)
        {
            Move(x, y);
            Pump(() => Preview != null && Preview.Label == label);
        }

        public void Wheel(int delta, int x, int y)
        {
            OnMouseWheel(new MouseEventArgs(MouseButtons.None, 0, x, y, delta));
        }

        public void DoubleClick(int x, int y)
        {
            OnMouseDoubleClick(new MouseEventArgs(MouseButtons.Left, 2, x, y, 0));
        }

        public void Key(Keys k)
        {
            OnKeyDown(new KeyEventArgs(k));
        }

        public void Type(string text)
        {
            foreach (char c in text)
            {
                var m = Message.Create(Handle, 258, (IntPtr)c, IntPtr.Zero);
                WndProc(ref m);
            }
        }

        public Figure[] All
        {
            get { return Enumerable.Range(0, Entitys.Count).Select(i => Entitys[i]).ToArray(); }
        }

        /// <summary>
        /// Whether the painted canvas shows something other than the background within a pixel
        /// of each device point.
        /// </summary>
        public bool Drawn(params Point[] points)
        {
            using (var bmp = new Bitmap(Width, Height))
            {
                DrawToBitmap(bmp, new Rectangle(0, 0, Width, Height));
                return points.All(p => Enumerable.Range(-1, 3).Any(dx => Enumerable.Range(-1, 3).Any(dy =>
                    bmp.GetPixel(p.X + dx, p.Y + dy).ToArgb() != BackColor.ToArgb())));
            }
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
                form.Dispose();
        }
    }
}
