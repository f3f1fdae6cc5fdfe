using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Tests.DataTables
{
    /// <summary>
    /// Answers the modal windows a job opens while it runs: a file dialog gets FileName and Open,
    /// a message box or print preview is closed; the captions are kept.
    /// </summary>
    sealed class ModalReplies : IDisposable
    {
        public readonly List<string> Captions = new List<string>();
        readonly HashSet<Form> seen = new HashSet<Form>(Application.OpenForms.Cast<Form>());
        readonly Timer timer = new Timer { Interval = 200 };
        readonly string fileName;

        public ModalReplies(string fileName = null)
        {
            this.fileName = fileName;
            MonoDialogs.ForgetLastFolder();
            timer.Tick += (o, e) => Reply();
            timer.Start();
        }

        void Reply()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (seen.Contains(f) || !f.Visible) continue;
                string type = f.GetType().Name;
                if (type == "DialogForm")
                {
                    All(f).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = fileName;
                    All(f).OfType<Button>().First(b => b.Text == "Open").PerformClick();
                }
                else if (type.Contains("MessageBox") || type == "PrintPreviewDialog") f.Close();
                else continue;
                seen.Add(f);
                Captions.Add(f.Text);
            }
        }

        internal static IEnumerable<Control> All(Control c)
        {
            foreach (Control k in c.Controls)
            {
                yield return k;
                foreach (Control x in All(k)) yield return x;
            }
        }

        public void Dispose()
        {
            timer.Dispose();
        }
    }

    static class Ui
    {
        /// <summary>A private field of a form (its controls).</summary>
        public static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(o);
        }

        public static object Call(object o, string name, params object[] args)
        {
            return o.GetType().GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(o, args);
        }

        /// <summary>
        /// The PDF the default queue (cups-pdf's PDF, writing to ~/PDF) made of a job printed since
        /// start, found by its time and a text it holds, as other jobs may print too.
        /// </summary>
        public static string Printed(DateTime start, string text)
        {
            string dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF");
            DateTime end = DateTime.Now.AddSeconds(60);
            while (true)
            {
                string pdf = (Directory.Exists(dir) ? Directory.GetFiles(dir, "*.pdf") : new string[0])
                    .FirstOrDefault(f => File.GetLastWriteTime(f) > start.AddSeconds(-1) && PdfText(f).Contains(text));
                if (pdf != null) return pdf;
                if (DateTime.Now > end) throw new TimeoutException("no PDF holding " + text);
                System.Threading.Thread.Sleep(500);
            }
        }

        public static string PdfText(string pdf)
        {
            return Tests.BasePlate.ShellTests.Run("pdftotext", "\"" + pdf + "\" -");
        }

        /// <summary>The PDF's first page at 300 dpi.</summary>
        public static Bitmap PdfPage(string pdf)
        {
            string png = Path.Combine(TempDir(), "page");
            Tests.BasePlate.ShellTests.Run("pdftoppm", "-r 300 -png -singlefile -f 1 -l 1 \"" + pdf + "\" \"" + png + "\"");
            return new Bitmap(png + ".png");
        }

        public static string TempDir()
        {
            string d = Path.Combine(Path.GetTempPath(), "dt_" + Guid.NewGuid().ToString("N")) + "/";
            Directory.CreateDirectory(d);
            return d;
        }
    }
}
