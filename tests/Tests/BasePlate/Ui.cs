using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO.Pipes;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using Grand;
using Snow;

namespace Tests.BasePlate
{
    /// <summary>
    /// Tries behind the licence gate: EForm, which checks no licence, made directly, and user input
    /// fed to a SnowDraw and to the modal dialogs the program opens.
    /// </summary>
    static class Ui
    {
        /// <summary>
        /// An exception a window's handler throws, which Mono would otherwise answer by closing
        /// every window (and EForm by asking to save and ending the process).
        /// </summary>
        public static Exception Thrown;

        static Ui()
        {
            Application.ThreadException += (s, e) => Thrown = e.Exception;
        }

        public static void Pump(int ms = 0)
        {
            var end = DateTime.Now.AddMilliseconds(ms);
            do { Application.DoEvents(); System.Threading.Thread.Sleep(5); } while (DateTime.Now < end);
        }

        public static void Until(Func<bool> done, string what = "")
        {
            var end = DateTime.Now.AddSeconds(60);
            while (!done())
            {
                if (DateTime.Now > end) throw new TimeoutException(what);
                Pump();
            }
        }

        public static object Get(object o, string name)
        {
            var t = o.GetType();
            for (; t != null; t = t.BaseType)
            {
                var f = t.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static);
                if (f != null) return f.GetValue(o);
                var p = t.GetProperty(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static);
                if (p != null) return p.GetValue(o, null);
            }
            throw new MissingMemberException(name);
        }

        public static object Call(object o, string name, params object[] args)
        {
            for (var t = o.GetType(); t != null; t = t.BaseType)
            {
                var m = t.GetMethods(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static)
                    .FirstOrDefault(x => x.Name == name && x.GetParameters().Length == args.Length);
                if (m != null) return m.Invoke(o, args);
            }
            throw new MissingMethodException(name);
        }

        /// <summary>A new EForm, shown; its drawing tabs are where the tools run.</summary>
        public static global::BasePlate.EForm Form()
        {
            var f = new global::BasePlate.EForm();
            // The form opens its first command-line argument as a project file; the test host's
            // arguments are none, and the refusal it shows is closed.
            if (Environment.GetCommandLineArgs().Length > 1)
                OnDialog(d => d.Close());
            f.Show();
            Pump(100);
            return f;
        }

        /// <summary>Clicks the ribbon item with this text, as a user's click does.</summary>
        public static void Ribbon(Form f, string text)
        {
            var ribbon = (System.Windows.Forms.Ribbon)Get(f, "ribbon1");
            var item = ribbon.Tabs.SelectMany(t => t.Panels).SelectMany(p => p.Items).First(i => i.Text == text);
            Call(item, "PerformClick");
            Pump();
        }

        /// <summary>
        /// The next modal dialogs the program shows are handed, one each in turn, to the answers,
        /// which close them or press one of their buttons.
        /// </summary>
        public static void OnDialog(params Action<Form>[] answers)
        {
            MonoDialogs.ForgetLastFolder();
            var left = new Queue<Action<Form>>(answers);
            var done = new HashSet<Form>();
            var t = new Timer { Interval = 100 };
            t.Tick += (s, e) =>
            {
                var f = Application.OpenForms.Cast<Form>().LastOrDefault(x => x.Modal && !done.Contains(x));
                if (f == null) return;
                done.Add(f);
                var a = left.Dequeue();
                if (left.Count == 0) t.Dispose();
                a(f);
            };
            t.Start();
        }

        /// <summary>Answers a file dialog with a path and its Save/Open button.</summary>
        public static Action<Form> File(string path)
        {
            return f =>
            {
                f.Controls.OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = path;
                f.Controls.OfType<Button>().First(b => b.Text == "Save" || b.Text == "Open").PerformClick();
            };
        }

        /// <summary>The texts shown by a dialog: its title, a message box's message, its controls'.</summary>
        public static string Texts(Control f)
        {
            var msg = f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
            return f.Text + "|" + msg?.GetValue(f) + "|" + string.Join("|", f.Controls.Cast<Control>().Select(c => c.Text));
        }

        // The canvas of a drawing tab, as a user reaches it.

        public static void Prompt(SnowDraw d)
        {
            Until(() => d.tool != null && d.tool.GetType() != typeof(ToolBase), "no prompt");
        }

        public static void Idle(SnowDraw d)
        {
            Until(() =>
            {
                var t = (System.Threading.Thread)Get(d, "Command_Thread");
                return t == null || !t.IsAlive;
            }, "command still running");
        }

        static void Mouse(SnowDraw d, string on, MouseButtons b, Point p)
        {
            Call(d, on, new MouseEventArgs(b, b == MouseButtons.None ? 0 : 1, p.X, p.Y, 0));
        }

        public static void Click(SnowDraw d, double x, double y, MouseButtons b = MouseButtons.Left)
        {
            Prompt(d);
            var p = d.FormPoint(new Point3d(x, y, 0));
            Mouse(d, "OnMouseMove", MouseButtons.None, p);
            Mouse(d, "OnMouseDown", b, p);
            Mouse(d, "OnMouseUp", b, p);
            Pump();
        }

        /// <summary>A click with no prompt waiting (picking, grips) on the painted canvas.</summary>
        public static void Pick(SnowDraw d, double x, double y)
        {
            d.Draw();
            var p = d.FormPoint(new Point3d(x, y, 0));
            Mouse(d, "OnMouseMove", MouseButtons.None, p);
            Mouse(d, "OnMouseDown", MouseButtons.Left, p);
            Mouse(d, "OnMouseUp", MouseButtons.Left, p);
            Pump();
        }

        public static void Key(SnowDraw d, Keys k)
        {
            Call(d, "OnKeyDown", new KeyEventArgs(k));
        }

        /// <summary>Types the text key by key, then Enter.</summary>
        public static void Type(SnowDraw d, string text)
        {
            Prompt(d);
            foreach (char c in text)
                Key(d, c == ',' ? Keys.Oemcomma : c == '.' ? Keys.OemPeriod : c == '-' ? Keys.OemMinus : (Keys)char.ToUpperInvariant(c));
            Key(d, Keys.Enter);
            Pump();
        }

        /// <summary>Ends a selection prompt (the right button).</summary>
        public static void Done(SnowDraw d)
        {
            Prompt(d);
            var p = d.FormPoint(new Point3d(0, 0, 0));
            Mouse(d, "OnMouseDown", MouseButtons.Right, p);
            Pump();
        }

        /// <summary>Shows the world box from a to b on the canvas.</summary>
        public static void View(SnowDraw d, double x1, double y1, double x2, double y2)
        {
            d.Show(new Point3d(x1, y1, 0), new Point3d(x2, y2, 0));
            Pump();
        }

        public static List<T> All<T>(SnowDraw d)
        {
            return d.EntityS.OfType<T>().ToList();
        }

        /// <summary>The rows the schedule program's pipe receives while run runs.</summary>
        public static List<object> Book(Action run)
        {
            using (var server = new NamedPipeServerStream("北京易精软件B", PipeDirection.In))
            {
                var ar = server.BeginWaitForConnection(null, null);
                run();
                Until(() => ar.IsCompleted);
                server.EndWaitForConnection(ar);
                return (List<object>)new BinaryFormatter().Deserialize(server);
            }
        }
    }
}
