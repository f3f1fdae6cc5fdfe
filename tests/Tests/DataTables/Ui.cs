using System;
using System.Collections.Generic;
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

        public static string TempDir()
        {
            string d = Path.Combine(Path.GetTempPath(), "dt_" + Guid.NewGuid().ToString("N")) + "/";
            Directory.CreateDirectory(d);
            return d;
        }
    }
}
