/*
 * Holds the main form's ribbon command handlers. Open and save go through the shared project
 * (EProject) and savePath, and every file opened or saved is added to a recent-file list kept in
 * application settings. FileRelation writes a file-type association under the current user's
 * registry classes. The colour combo recolours the selected entities or sets the default colour,
 * with isColorComboBox_SelectedIndexChanged blocking re-entry while the code changes the selection
 * itself. Undo and redo are passed by reflection to the active MDI child. The LICENSE regions load
 * a type from an embedded assembly and call its methods by reflection, so LoadAssem must run
 * before Ck, Xh, ReadAll, ReWrite, Rd1 or Lian.
 */
using Grand;
using Snow;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Windows.Forms;
using System;
using EControls;
using System.Collections.Generic;
using System.Linq;

namespace BasePlate
{
    public partial class MForm : Form
    {

        /// <summary>
        /// Returns the ribbon's items, keyed by "TypeName|tab text|panel text|item text", across
        /// every tab and panel. A null t returns items of all types; otherwise only items whose
        /// exact runtime type is t are kept. Separators are always skipped.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Dictionary<string, RibbonItem> get_allitems(Type t)
        {
            Dictionary<string, RibbonItem> items = new Dictionary<string, RibbonItem>();
            List<string> file = new List<string>();

            string s = "";
            foreach (RibbonTab tab in ribbon1.Tabs)
            {
                foreach (RibbonPanel panel in tab.Panels)
                {
                    foreach (RibbonItem item in panel.Items)
                    {
                        if (t != null && item.GetType() != t)
                        {
                            continue;
                        }
                        if (item is RibbonSeparator)
                        {
                            continue;
                        }
                        // Two items can share a type, tab, panel and text, so the key is not
                        // unique on its own.
                        string key = item.GetType().Name.ToString()+ "|" + tab.Text + "|" + panel.Text + "|" + item.Text;
                        int index = 1;
                        // The number is appended to the base key, starting at 2. If
                        // "RibbonButton|Home|Edit|Copy" exists, index becomes 2 and the key
                        // becomes "...Copy2". If "...Copy2" is also taken, index goes on to 3 and
                        // "...Copy3" is tried. The loop ends once the current key is free.
                        while (items.ContainsKey(key))
                        {
                            index++;
                            if (!items.ContainsKey(key + index))
                            {
                                key = key + index;
                            }
                        }
                        items.Add(key, item);
                        s += key + "\r\n";
                    }
                }
            }
            return items;
        }

        /// <summary>
        /// Builds an entity from a type name and arguments. Only "MultiLines" is recognised, and it
        /// needs a DbPolyline as the first argument. Any other name, or a null, empty or wrongly
        /// typed argument array, returns null instead of throwing.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private Snow.Entity CreatorEntity(string name, object[] vs)
        {
            switch (name)
            {
                case "MultiLines":
                    {
                        if (vs == null || vs.Length == 0 || !(vs[0] is DbPolyline))
                        {
                            return null;
                        }
                        return new MultiLines((DbPolyline)vs[0]);
                    }

                default: return null;
            }
        }

        /// <summary>
        /// Shows the entity in the property grid only when exactly one is selected. A null list, an
        /// empty list or a multiple selection clears the grid. The method does nothing if the grid
        /// has not been created.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void SeleEntityChanged(List<Entity> sender)
        {
            if (PropertyGrid == null)
            {
                return;
            }
            if (sender == null || sender.Count != 1)
            {
                PropertyGrid.SelectedObject = null;
                return;
            }
            PropertyGrid.SelectedObject = sender[0];
        }

        /// <summary>
        /// Writes the embedded icon to StartupPath\.EGC\egc.ico if that file is missing; an
        /// existing file is left as it is. Then it sets the association keys under
        /// HKCU\Software\Classes\EGC. Each registry value is read first and written only when it
        /// differs.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void FileRelation()
        {
            string local_path = Application.StartupPath + "\\.EGC";
            if (!Directory.Exists(local_path))
            {
                Directory.CreateDirectory(local_path);
            }
            System.Drawing.Icon sd = Properties.Resources.EGC;
            string local_file = Application.StartupPath + "\\.EGC\\egc.ico";
            if (!File.Exists(local_file))
            {
                using (FileStream wz = new FileStream(local_file, FileMode.Create))
                {
                    sd.Save(wz);
                }
            }

            string path = Environment.CurrentDirectory;
            string filesup = "HKEY_CURRENT_USER\\Software\\Classes\\EGC";
            string filesub1 = "\\Shell";
            string filesub2 = "\\open";
            string filesub3 = "\\Command";
            string subIco = "\\DefaultIcon";
            // Builds the quoted executable path followed by "%1" in quotes. When a file of this
            // type is opened, the shell puts the file's path in place of %1, so the program
            // receives it as its first command-line argument.
            string Com = "\"" + Application.ExecutablePath + "\"" + " \"" + "%1" + "\"";

            string Icon = Application.StartupPath + "\\.EGC\\egc.ico";
            string value;
            // Registry.GetValue returns null when the key does not exist yet. Null never equals
            // the expected string, so missing keys get created.
            value = (string)Microsoft.Win32.Registry.GetValue(filesup, "", "");
            if (value != EGC)
            {
                Microsoft.Win32.Registry.SetValue(filesup, "", EGC);
            }
            value = (string)Microsoft.Win32.Registry.GetValue(filesup + filesub1, "", "");
            if (value != "")
            {
                Microsoft.Win32.Registry.SetValue(filesup + filesub1, "", "");
            }
            value = (string)Microsoft.Win32.Registry.GetValue(filesup + filesub1, "", "");
            if (value != "")
            {
                Microsoft.Win32.Registry.SetValue(filesup + filesub1, "", "");
            }
            value = (string)Microsoft.Win32.Registry.GetValue(filesup + filesub1 + filesub2, "", "");
            if (value != Com)
            {
                Microsoft.Win32.Registry.SetValue(filesup + filesub1 + filesub2, "", Com);
            }
            value = (string)Microsoft.Win32.Registry.GetValue(filesup + filesub1 + filesub2 + filesub3, "", "");
            if (value != Com)
            {
                Microsoft.Win32.Registry.SetValue(filesup + filesub1 + filesub2 + filesub3, "", Com);
            }
            // The icon path is stored with surrounding quotes, so the comparison must include the
            // same quotes or the value would be rewritten on every run.
            value = (string)Microsoft.Win32.Registry.GetValue(filesup + subIco, "", "");
            if (value != "\"" + Icon + "\"")
            {
                Microsoft.Win32.Registry.SetValue(filesup + subIco, "", "\"" + Icon + "\"");
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_OpenFile_Click(object sender, EventArgs e)
        {
            OpenFile();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_search_Click(object sender, EventArgs e)
        {
            OpenFile();
        }

        /// <summary>
        /// Uses the form's Filter for the dialog. Cancelling leaves the project and savePath as
        /// they were.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void OpenFile()
        {
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.Filter = Filter;
            dialog.Title = "打开文件";

            DialogResult r = dialog.ShowDialog();
            if (r == DialogResult.OK)
            {
                myOpenFile(dialog.FileName);
            }
        }

        /// <summary>
        /// project.OpenFile runs first, so a failure leaves the recent list, savePath and the title
        /// unchanged. The catch replaces project with an empty EProject and rebinds
        /// FileCatalog.AddDrawing and AddDrawingEvent, because those were tied to the old instance.
        /// savePath is not reset here.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void myOpenFile(string txt)
        {
            try
            {
                project.OpenFile(txt);
                AddPath(txt);
                savePath = txt;
                SetTitle(savePath);
                SetColor();
            }
            catch (Exception ex)
            {
                project = new EProject();
                this.FileCatalog.AddDrawing = this.project.AddDrawing;
                project.AddDrawingEvent += AddDrawing;
                MessageBox.Show(ex.Message, "打开文件异常");
            }
        }

        /// <summary>
        /// The path is passed through ReplacePath with modes 0 and 1 and true before it is
        /// displayed. The recent-file menu uses the same transform, and Button_File_Click applies
        /// both modes with false before testing whether the file exists.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetTitle(string path)
        {
            ThisPlate.ReplacePath(ref path, 0, true);
            ThisPlate.ReplacePath(ref path, 1, true);
            this.Text = title + "——" + path + "";
            this.label1.Text = this.Text;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void SetColor()
        {
        }

        /// <summary>
        /// Rebuilds the catalogue tree from project.DrawingS with one node per drawing. Each node's
        /// Tag holds the drawing object, so a handler can take the drawing straight from the node.
        /// The method is subscribed to project.AddDrawingEvent.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void AddDrawing()
        {
            FileCatalog.NodesClear();
            for (int i = 0; i < project.DrawingS.Count; i++)
            {
                System.Windows.Forms.TreeNode node = new System.Windows.Forms.TreeNode(project.DrawingS[i].Name);
                node.Tag = project.DrawingS[i];
                node.ImageIndex = 0;
                FileCatalog.AddNode(node);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_SaveFile_Click(object sender, EventArgs e)
        {
            SaveFile();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void SaveFile()
        {
            Point2d[] s = new Point2d[] { new Point2d(), new Point2d(500, 500), new Point2d(3000, 500), new Point2d(3500, 0), new Point2d(3500, 0) };

            Utility.OffsetPolyline(s, 100, 0);


            // Refuses to save only when there are no drawings and no path yet. An empty project
            // that already has a path can still be saved.
            if (project.DrawingS.Count == 0 && savePath == "")
            {
                MessageBox.Show("请先创建文件及基础绘图环境！", "文件未创建", MessageBoxButtons.OK, MessageBoxIcon.Question);
                return;
            }
            // On the first save the dialog opens in a folder under the startup directory, which is
            // created if needed. Cancelling leaves savePath empty, so the check below returns
            // without saving.
            if (savePath == "")
            {
                SaveFileDialog dialog = new SaveFileDialog();
                dialog.Filter = Filter;
                dialog.Title = "保存文件";

                string path = Application.StartupPath;
                path += @"\校审台账";
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
                dialog.InitialDirectory = path;
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    savePath = dialog.FileName;
                }
            }
            if (savePath == "")
            {
                return;
            }

            // Before overwriting, the old file is copied to path + ".bak". Each save replaces the
            // previous backup, so only one generation is kept.
            if (File.Exists(savePath))
            {
                File.Copy(savePath, savePath + ".bak", true);
            }
            project.SaveFile(savePath);
            AddPath(savePath);
            SetTitle(savePath);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_OpenDWG_Click(object sender, EventArgs e)
        {
            OpenDwg();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_SaveAsDwg_Click(object sender, EventArgs e)
        {
            SaveAsDwg();
        }

        /// <summary>
        /// Reuses the CAD child form while it is still alive, and recreates it if it was never made
        /// or has been closed and disposed. It is added to the MDI host before OpenDXF is called.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void OpenDwg()
        {
            if (JC_Form == null || JC_Form.IsDisposed)
            {
                JC_Form = new CADForm(project);
            }
            eFormMDI1.AddForm(JC_Form);
            JC_Form.OpenDXF();
        }

        /// <summary>
        /// SnowAttribute.Command returns null when no SnowDraw is available for SaveDWG. In that
        /// case no dialog is shown.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void SaveAsDwg()
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command(Snow.Draw.SaveDWG, null);
            if (draw == null)
            {
                return;
            }
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.Filter = "AutoCad (*.dwg)|*.dwg";
            dialog.Title = "保存dxf文件";
            if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                string name = dialog.FileName;
                // The extension is added unless it is already there in any case: "plan" becomes
                // "plan.dwg", while "plan.DWG" is kept as it is.
                if (!name.EndsWith(".dwg", StringComparison.CurrentCultureIgnoreCase))
                {
                    name += ".dwg";
                }
                draw.SaveDWG(name);
            }
        }

        /// <summary>
        /// Returns at once while the flag is set. This stops the handler from running again when
        /// the code itself changes SelectedItem below.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ComboBox_color_DropDownItemClicked(object sender, System.Windows.Forms.RibbonItemEventArgs e)
        {
            if (isColorComboBox_SelectedIndexChanged == true)
            {
                return;
            }
            System.Drawing.Color color = Snow.Entity.DefaultColor;
            RibbonButton button = (RibbonButton)this.ComboBox_color.SelectedItem;
            string text = button.Text;
            if (text == "选择颜色")
            {
                ChooseColor(ref color);
            }
            else
            {
                // The items read "红(1)" to "灰(8)": the number is the AutoCAD colour index.
                int aci = (int)Grand.Text.Val(text.Substring(text.IndexOf('(') + 1));
                // Indexes 1 to 8 select from the array at aci - 1, so "蓝(5)" gives element 4,
                // Blue. Any other value falls back to Color.FromName on the whole item text.
                color = aci >= 1 && aci <= 8 ? new[] { System.Drawing.Color.Red, System.Drawing.Color.Yellow, System.Drawing.Color.Lime, System.Drawing.Color.Cyan, System.Drawing.Color.Blue, System.Drawing.Color.Magenta, System.Drawing.Color.White, System.Drawing.Color.Gray }[aci - 1] : System.Drawing.Color.FromName(text);
                ComboBox_color.Image = button.SmallImage;
            }


            // When a drawing has selected entities, the colour is applied to them and the drawing
            // is rebuilt and redrawn. Otherwise the colour becomes Snow.Entity.DefaultColor for
            // later entities.
            SnowDraw draw = (SnowDraw)SnowAttribute.Command(Snow.Draw.SetColor, null);
            if (draw != null && draw.SeleEntityS.Count > 0)
            {
                foreach (Snow.Entity et in draw.SeleEntityS)
                {
                    et.Color = color;
                }
                draw.Created(null);
                draw.Draw();

                isColorComboBox_SelectedIndexChanged = true;
                // After recolouring a selection, the combo shows the default colour's item again
                // instead of the colour just applied. FindColorIndex returns Count - 1 when
                // nothing matches, and that case leaves the selection unchanged.
                int color_index = FindColorIndex(ref Snow.Entity.DefaultColor, ref text);
                if (color_index != ComboBox_color.DropDownItems.Count - 1)
                {
                    this.ComboBox_color.SelectedItem = this.ComboBox_color.DropDownItems[color_index];
                    this.ComboBox_color.Image = ((RibbonButton)ComboBox_color.SelectedItem).SmallImage;
                }

                isColorComboBox_SelectedIndexChanged = false;
            }
            else
            {
                Snow.Entity.DefaultColor = color;
            }

        }

        /// <summary>
        /// If the dialog is cancelled, c keeps the colour it came in with. The colour's text is
        /// then looked up in the drop-down items.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ChooseColor(ref System.Drawing.Color c)
        {
            if (this.colorDialog1.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                c = colorDialog1.Color;
            }
            string text = "";
            int color_index = FindColorIndex(ref c, ref text);
            // An unmatched colour gets a new 16×16 swatch button with black bottom and right
            // edges. It is inserted before the last item. With 9 items, the lookup returns 8; the
            // new button goes in at 8 and the last item moves to 9. Selecting index 8 then picks
            // the new button.
            if (color_index == ComboBox_color.DropDownItems.Count - 1)
            {
                RibbonButton button = new RibbonButton(text);
                System.Drawing.Bitmap image = new System.Drawing.Bitmap(16, 16);
                System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(image);
                g.FillRectangle(new System.Drawing.SolidBrush(c), 0, 0, 16, 16);
                g.DrawLines(System.Drawing.Pens.Black, new[] { new System.Drawing.Point(0, 15), new System.Drawing.Point(15, 15), new System.Drawing.Point(15, 0) });
                button.SmallImage = image;
                ComboBox_color.DropDownItems.Insert(ComboBox_color.DropDownItems.Count - 1, button);
                this.ComboBox_color.Image = image;
            }
            this.ComboBox_color.SelectedItem = this.ComboBox_color.DropDownItems[color_index];

        }



        /// <summary>
        /// Named colours match by name; others match by "R,G,B" text, for example "255,128,0". The
        /// last drop-down item is never compared, so Count - 1 means no match. c is read but not
        /// changed.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int FindColorIndex(ref System.Drawing.Color c, ref string text)
        {
            if (c.IsNamedColor)
            {
                text = c.Name;
            }
            else
            {
                text = string.Format("{0},{1},{2}", c.R, c.G, c.B);
            }
            int color_index = 0;
            for (; color_index < ComboBox_color.DropDownItems.Count - 1; color_index++)
            {
                if (text == ComboBox_color.DropDownItems[color_index].Text)
                {
                    break;
                }
            }
            return color_index;
        }

        /// <summary>
        /// Entries are read from last to first. AddPath appends new paths at the end, so the most
        /// recently added path becomes the first menu item. Paths whose files no longer exist are
        /// skipped but stay in the setting.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void AddPathMenuItem()
        {
            string path = Properties.Settings.Default.Path;
            if (!string.IsNullOrWhiteSpace(path))
            {
                string[] txts = path.Split(new char[] { '\x05' });
                for (int i = txts.Length - 1; i >= 0; i--)
                {
                    if (!File.Exists(txts[i]))
                    {
                        continue;
                    }
                    var s = txts[i];
                    ThisPlate.ReplacePath(ref s, 0, true);
                    ThisPlate.ReplacePath(ref s, 1, true);

                    RibbonButton child_button = new RibbonButton();
                    child_button.Text = s;
                    child_button.Click += Button_File_Click;
                    Button_OpenFile.DropDownItems.Add(child_button);
                }
            }
        }

        /// <summary>
        /// DoEvents processes pending window messages before the file is loaded. The path is
        /// rebuilt from the button text by reversing the display transform with false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_File_Click(object sender, EventArgs e)
        {
            Application.DoEvents();
            RibbonButton child_button = (RibbonButton)sender;
            string path = child_button.Text;
            ThisPlate.ReplacePath(ref path, 0, false);
            ThisPlate.ReplacePath(ref path, 1, false);
            if (!System.IO.File.Exists(path))
            {
                System.Windows.Forms.MessageBox.Show("找不到该文件，该文件可能被删除或被移动！", "打开文件");
                return;
            }
            // Uses the same success and failure handling as myOpenFile, except that savePath is
            // set before AddPath.
            try
            {
                project.OpenFile(path);
                savePath = path;
                AddPath(savePath);
                SetTitle(savePath);
                SetColor();
            }
            catch (Exception ex)
            {
                project = new EProject();
                this.FileCatalog.AddDrawing = this.project.AddDrawing;
                project.AddDrawingEvent += AddDrawing;
                System.Windows.Forms.MessageBox.Show(ex.Message, "打开文件异常");
            }
            EControls.PanelTerm panel = (EControls.PanelTerm)FileCatalog.Parent;
            System.Action<FileShowForm> close = new System.Action<FileShowForm>(FileShowForm.CloseForm);


        }

        /// <summary>
        /// Adds a path to the '\x05'-separated list unless it is already there by exact string
        /// match. The separator goes in only when the list has content: empty plus "A" gives "A",
        /// then "A\x05B". The setting is saved at once.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void AddPath(string p)
        {
            string path = Properties.Settings.Default.Path;
            if (!string.IsNullOrWhiteSpace(path))
            {
                string[] arr = path.Split(new char[] { '\x05' });
                if (arr.Contains(p))
                {
                    return;
                }
                path += '\x05';
            }
            path += p;
            Properties.Settings.Default.Path = path;
            Properties.Settings.Default.Save();
        }
        #region LICENSE
        /// <summary>
        /// Loads an assembly from the embedded resource bytes and keeps the type BRATALOR.Sweet in
        /// Si. Until this runs, Si is null and every reflective call below throws.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void LoadAssem()
        {
            System.Reflection.Assembly si = System.Reflection.Assembly.Load(BasePlate.Properties.Resources.Silver);
            this.Si = si.GetType("BRATALOR.Sweet");
        }

        /// <summary>
        /// Creates a new Si instance on each call and invokes Ck850 on it with an unsigned zero,
        /// then casts the result to bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Ck()
        {
            uint k6 = 0U;
            return (bool)this.Si.GetMethod("Ck850").Invoke(Activator.CreateInstance(this.Si), new object[] { k6 });
        }

        /// <summary>
        /// Invokes e_x1_x_d83 on a new Si instance and casts the result to string.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string Xh()
        {
            return (string)this.Si.GetMethod("e_x1_x_d83").Invoke(Activator.CreateInstance(this.Si), null);
        }

        /// <summary>
        /// Invokes z_s_a_p25 on a new Si instance and casts the result to a string array.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string[] ReadAll()
        {
            return (string[])this.Si.GetMethod("z_s_a_p25").Invoke(Activator.CreateInstance(this.Si), null);
        }

        /// <summary>
        /// Passes the four strings to w_1_falses on a new Si instance and returns its integer
        /// result.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private int ReWrite(string stat, string mb, string stat_net, string jm)
        {
            return (int)this.Si.GetMethod("w_1_falses").Invoke(Activator.CreateInstance(this.Si), new object[] { stat, mb, stat_net, jm }); ;
        }

        #endregion

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_undo_Click(object sender, EventArgs e)
        {
            Undo();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_redo_Click(object sender, EventArgs e)
        {
            Redo();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_copy_Click(object sender, EventArgs e)
        {
            Copy();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_paste_Click(object sender, EventArgs e)
        {
            Paste();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_print_Click(object sender, EventArgs e)
        {
            Print();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_totable_Click(object sender, EventArgs e)
        {
            ToTable();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Button_toCAD_Click(object sender, EventArgs e)
        {
            toCAD();
        }

        /// <summary>
        /// Finds a method named Undo on the active MDI child, public or not, instance or static,
        /// and calls it with no arguments. Children without such a method ignore the command. A
        /// match that takes parameters would make Invoke throw.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Undo()
        {
            Form form = eFormMDI1.CurrentForm;
            if (form == null)
            {
                return;
            }
            var m = form.GetType();
            var mh = m.GetMethod("Undo", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Static);
            if (mh == null)
            {
                return;
            }
            mh.Invoke(form, null);
        }

        /// <summary>
        /// Works the same way as Undo, but looks up a method named Redo.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Redo()
        {
            Form form = eFormMDI1.CurrentForm;
            if (form == null)
            {
                return;
            }
            var m = form.GetType();
            var mh = m.GetMethod("Redo", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Static);
            if (mh == null)
            {
                return;
            }
            mh.Invoke(form, null);
        }

        /// <summary>
        /// Does nothing when no SnowDraw is returned for Draw.ToTable. Otherwise it passes
        /// OutLiaoBiaoTool.Draw to that drawing's Command.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ToTable()
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command(Draw.ToTable, null);
            if (draw == null)
            {
                return;
            }
            draw.Command(OutLiaoBiaoTool.Draw);
        }

        #region LICENSE END
        /// <summary>
        /// Returns null at once when Ck is false. Otherwise dl runs, and when stat is 3 Lian(true)
        /// is tried. Lian calls Rd1 again on success, so dl can run in that nested call and then
        /// once more here. The result is 1 when stat is no longer 3, and null otherwise.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public object Rd1()
        {
            Action action = new Action(dl);
            if (Ck())
            {
                action.Invoke();
            }
            else
            {
                return null;
            }
            bool isModify = false;
            try
            {
                if (stat == 3)
                {
                    isModify = Lian(true);
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
            }
            if (isModify)
            {
                action.Invoke();
            }
            if (stat != 3)
            {
                return 1;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Does the online step only when webzip reports a connection. The service client and its
        /// header are built once, from settings values decompressed with
        /// webzip.GZipDecompressString. The first two strings returned by gxjms_85 go to ReWrite
        /// along with stat and arr[2]; a result of 1 or 2 calls Rd1 and returns true.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Lian(bool force)
        {
            bool result = false;
            try
            {
                if (webzip.IsConnected())
                {
                    if (ser == null || ser.EHeaderValue == null)
                    {
                        ser = new BasePlate.serv.EJService();
                        BasePlate.serv.EHeader sh2 = new BasePlate.serv.EHeader();
                        sh2.UserName = webzip.GZipDecompressString(Properties.Settings.Default.u);
                        sh2.PassWord = webzip.GZipDecompressString(Properties.Settings.Default.p);
                        ser.EHeaderValue = sh2;
                    }
                    string n = sh;
                    string[] getIsvalid = ser.gxjms_85(n);
                    int statu_net = ReWrite(stat.ToString(),
                                                arr[2],
                                                getIsvalid[0],
                                                getIsvalid[1]);
                    if (statu_net == 1 || statu_net == 2)
                    {
                        Rd1();
                        result = true;
                    }
                }
                else if (force)
                {
                    MessageBox.Show("当前连接网络失败！");
                    Environment.Exit(0);
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
            }
            return result;
        }
        #endregion
    }
}
