using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DataTables;
using EvvaNor;
using Publics;

namespace Tests.EvvaNor
{
    /// <summary>
    /// The program's window as Program.Main builds it, on a template folder made for the test: the
    /// user folder is a temporary one whose template folder (the user folder and the folder's hidden
    /// name, "#1932" with the stand-in) holds 1号楼\一区\基础.xml and an empty 2号楼.
    /// </summary>
    sealed class Window : IDisposable
    {
        public readonly string Root;
        public readonly MainForm Form;
        /// <summary>Answers the message boxes the window opens with the buttons given, or closes them, keeping their captions.</summary>
        public readonly Answers Replies;

        public Window(params string[] buttons)
        {
            Replies = new Answers(buttons);
            string user = DataTables.Ui.TempDir();
            EssInfo.userPath = user;
            Root = user + "#1932";
            Directory.CreateDirectory(Root + "/1号楼/一区");
            Directory.CreateDirectory(Root + "/2号楼");
            GridTemplate g = new GridTemplate();
            g.Rows.Add("梁", 2, "0.3*0.6*5", "(0.3+0.6*2)*5", "", "");
            g.SaveTable(g, Root + "/1号楼/一区/基础", "");
            TableSetup.bool_save = MB_Setup.bool_checked = false;
            Form = new MainForm();
            Form.Show();
            Application.DoEvents();
        }

        public ToolStripItem Button(string text) => Form.Bar.Items.Cast<ToolStripItem>().First(i => i.Text == text);

        /// <summary>Clicks an item of the tree's context menu, as the menu reports it.</summary>
        public void Menu(string text)
        {
            ContextMenuStrip menu = Form.Tree.contextMenuStrip2;
            menu.Items.Clear();
            ToolStripItem item = menu.Items.Add(text);
            typeof(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(menu, new object[] { new ToolStripItemClickedEventArgs(item) });
        }

        /// <summary>Types a name into the tree's open label editor and presses Enter.</summary>
        public static void EndEdit(TreeView tree, string name)
        {
            TextBox box = tree.Controls.OfType<TextBox>().Single();
            box.Text = name;
            DataTables.Ui.Call(box, "OnKeyDown", new KeyEventArgs(Keys.Enter));
        }

        public T Open<T>() where T : Form => Application.OpenForms.OfType<T>().Last();

        public void Dispose()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != Form).ToList()) f.Close();
            Form.Close();
            Form.Dispose();
            Replies.Dispose();
            Directory.Delete(EssInfo.userPath, true);
        }
    }

    /// <summary>
    /// Answers each message box that opens with the first of its buttons named, or closes it; the
    /// captions are kept.
    /// </summary>
    sealed class Answers : IDisposable
    {
        public readonly List<string> Captions = new List<string>();
        readonly Timer timer = new Timer { Interval = 100 };

        public Answers(params string[] buttons)
        {
            timer.Tick += (o, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Visible && f.GetType().Name.Contains("MessageBox")).ToList())
                {
                    Captions.Add(f.Text);
                    Button b = f.Controls.OfType<Button>().FirstOrDefault(x => buttons.Contains(x.Text));
                    if (b != null) b.PerformClick();
                    else f.Close();
                }
            };
            timer.Start();
        }

        public void Dispose()
        {
            timer.Dispose();
        }
    }
}
