/*
 * Routes named commands from the rest of the application to the active drawing, editor or project,
 * and holds the form's file, DWG, recent-path, client and edit handlers. Command normalizes its
 * text and dispatches through one switch. Most branches read the current child through
 * eFormMDI1.GetProperty or index project.DrawingS. Opening and saving share savePath, AddPath and
 * SetTitle, so a successful open or save updates the stored recent-path list and the window
 * caption together. The client region loads an assembly from resources into Si and calls its
 * methods by reflection, so LoadAssem must run before Ck, Xh, ReadAll or ReWrite.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using EControls;
using System.Reflection;
using ICSharpCode.SharpZipLib.Zip;
using Grand;
using System.Drawing.Printing;
using System.Diagnostics;
using System.Diagnostics.Contracts;
using BasePlate.Properties;

namespace BasePlate
{
    public partial class EForm : Form
    {
        #region 接口
        //从应用程序接收指令
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private object Command(string txt, object val)
        {
            // Null, empty or whitespace text returns null without touching any state.
            if (string.IsNullOrWhiteSpace(txt)) return null;
            // Trim and ToLower make matching case-insensitive, so "Editor " reaches the editor
            // branch. The Chinese labels have no case and match as written, and their inner spaces
            // are kept because Trim only removes outer ones.
            txt = txt.Trim().ToLower();
            switch (txt)
            {
                // All of these names return the same object: the current SnowDraw from the MDI
                // host, or null when the host reports none.
                case "editor":
                case "钢筋放样":
                case "局部放样":
                case "划线转钢筋":
                case "输出cad":
                case "复制图元":
                case "粘贴图元":
                case "绘图-钢筋图":
                case "修改-删水平筋":
                case "绘图-立筋":
                case "绘图-墙筋 采集":
                case "修改-匹配钢筋图":
                case "修改-修改水平筋":
                    {
                        Snow.SnowDraw sd = (Snow.SnowDraw)eFormMDI1.GetProperty("Current_SnowDraw");
                        return sd;
                    }
                // Unlike the group above, this returns the editor of the current SnowDraw. The
                // null-conditional gives null when no SnowDraw is open.
                case "geteditor":
                    {
                        Snow.SnowDraw sd = (Snow.SnowDraw)eFormMDI1.GetProperty("Current_SnowDraw");
                        return sd?.GetEditor;
                    }
                // Closing and saving both copy key/value pairs into the current Drawing. val is
                // read as key, value, key, value. For {"a", 1, "b", 2} the loop runs at i = 1 and
                // i = 3, calling AddValue("a", 1) and AddValue("b", 2). A trailing key without a
                // value is ignored, because i only visits odd indexes below Length.
                case "fileclosing":
                case "filesaveing":
                    {
                        Grand.Drawing drwa = (Drawing)eFormMDI1.GetProperty("Current_Drawing");
                        if (drwa != null)
                            if (val != null)
                                if (val.GetType() == typeof(object[]))
                                {
                                    object[] vs = (object[])val;
                                    if (vs.Length > 1)
                                        for (int i = 1; i < vs.Length; i += 2)
                                        {
                                            // A non-string key stops the loop. Pairs before it
                                            // stay added and pairs after it are dropped.
                                            if (!(vs[i - 1] is string)) break;
                                            drwa.AddValue((string)vs[i - 1], vs[i]);
                                        }
                                }
                    }
                    // Both branches leave the switch and end with the final return null.
                    break;
                // Reads back one value stored through AddValue. Returns null when there is no
                // current Drawing or val is not a string.
                case "getsetval":
                    {
                        Grand.Drawing drwa = (Drawing)eFormMDI1.GetProperty("Current_Drawing");
                        if (drwa != null)
                            if (val != null && val is string)
                                return drwa.GetValue((string)val);
                    }
                    return null;
                // SaveFile treats an empty savePath as "no file yet", so this can return "" before
                // any open or save.
                case "savepath": return savePath;
                case "savefile":
                    SaveFile();
                    break;
                // Count lets callers size the index passed to the next three commands.
                case "count": return project.DrawingS.Count;
                // val must be a boxed int index into DrawingS. Any other boxed type makes the
                // unboxing cast throw, and the index range is not checked here.
                case "entities": return project.DrawingS[(int)val].EntityS;
                case "elevation": return project.DrawingS[(int)val].Elevation;
                case "originpoint": return project.DrawingS[(int)val].OriginPoint;
                // Ribbon lookups go through get_allitems, where null means every item type.
                case "allitems": return get_allitems(null);
                case "alltexturbox": return get_allitems(typeof(RibbonTextBox));
                case "allbutton": return get_allitems(typeof(RibbonButton));
                case "allcheckbox": return get_allitems(typeof(RibbonCheckBox));
            }
            return null;
        }
        /// <summary>
        /// Builds a dictionary of ribbon items found directly in each panel's Items. Drop-down
        /// children are not visited and separators are skipped. With t set, only items whose exact
        /// runtime type equals t are kept, so subclasses of t do not match.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public Dictionary<string, RibbonItem> get_allitems(Type t)
        {
            Dictionary<string, RibbonItem> items = new Dictionary<string, RibbonItem>();
            foreach (RibbonTab tab in this.ribbon1.Tabs)
            {
                foreach (RibbonPanel p in tab.Panels)
                {
                    foreach (RibbonItem item in p.Items)
                    {
                        if (t == null || item.GetType() == t)
                        {
                            if (!(item is RibbonSeparator))
                            {
                                // A RibbonButton "Save" in tab "File", panel "Main" gets the key
                                // "RibbonButton:File.Main.Save".
                                string key = item.GetType().Name + ":" + tab.Text + "." + p.Text + "." + item.Text;
                                int index = 1;
                                // Duplicates get a counter suffix. The second identical button
                                // becomes "...Save2". The third finds Save2 taken, moves on to
                                // index 3 and becomes "...Save3".
                                while (items.ContainsKey(key))
                                {
                                    index++;
                                    if (!items.ContainsKey(key + index))
                                    {
                                        key += index;
                                    }
                                }
                                items.Add(key, item);
                            }
                        }
                    }
                }
            }
            return items;
        }
        /// <summary>
        /// Factory for custom entities by name. Only "ExaP" is handled, and it needs a DbPolyline
        /// as the first argument, which is wrapped in MultiLines. Any other name or argument shape
        /// gives null. Name matching here is case-sensitive, unlike Command.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private Snow.Entity CreatorEntity(string name, object[] vs)
        {
            switch (name)
            {
                case "ExaP": if (vs == null || vs.Length == 0 || !(vs[0] is Snow.DbPolyline)) return null;
                    return new MultiLines((Snow.DbPolyline)vs[0]);
            }
            return null;
        }
        /// <summary>
        /// The property grid shows an entity only when exactly one is selected. A null list, an
        /// empty list or several entities clear the grid, so it never edits more than one entity at
        /// once.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void SeleEntityChanged(List<Snow.Entity> sender)
        {
            if (PropertyGrid == null) return;
            if (sender == null || sender.Count != 1)
                PropertyGrid.SelectedObject = null;
            else
                PropertyGrid.SelectedObject = sender[0];
        }
        #endregion
        #region 注册
        /// <summary>
        /// 扩展名关系以及扩展名的应用程序运行路径
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void FileRelation()
        {
            // Creates the RibbonR9 folder beside the executable when it is missing.
            string startPath = Application.StartupPath + "\\RibbonR9";
            if (!Directory.Exists(startPath))
            {
                Directory.CreateDirectory(startPath);
            }
            // Writes the embedded icon to RibbonR.ico once. An existing file is left unchanged.
            Icon icon = Resources.EGC;
            string path = Application.StartupPath + "\\RibbonR.ico";
            if (!File.Exists(path))
            {
                using (FileStream fs = new FileStream(path, FileMode.Create))
                { icon.Save(fs); }
            }

            // Every key below lives under HKEY_CURRENT_USER, so the entries apply to the current
            // user only.
            string basePath = @"HKEY_CURRENT_USER\Software\Classes";
            string DebugFlagPath1 = @"\.JCS";
            string DebugFlagPath4 = @"\shell\open\command";
            string DebugFlagPath5 = @"HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\App Paths\EGC.exe";
            string DebugFlagPath52 = @"HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Uninstall\EGC";
            string cmd2 = Application.StartupPath + "\\E.exe";
            // The open command is the quoted executable path followed by a quoted %1, so the
            // opened file's full path arrives as a single argument even when it contains spaces.
            string cmd1 = "\"" + Application.ExecutablePath + "\"" + " \"" + "%1" + "\"";
            string cmd5 = "EGC";

            // Each value is read first and written only when it differs. Registry.GetValue returns
            // the "" default for a missing value and null for a missing key. Both differ from the
            // target text, so either case triggers a write.
            var tmp = (string)Microsoft.Win32.Registry.GetValue(basePath, "", "");
            if (tmp != "Right Click Mouse")
            {
                Microsoft.Win32.Registry.SetValue(basePath, "", "Right Click Mouse");
            }

            tmp = (string)Microsoft.Win32.Registry.GetValue(basePath + DebugFlagPath1, "", "");
            if (tmp != "BaseSave")
            {
                Microsoft.Win32.Registry.SetValue(basePath + DebugFlagPath1, "", "BaseSave");
            }
            tmp = (string)Microsoft.Win32.Registry.GetValue(basePath + DebugFlagPath1, "", "");
            if (tmp != "BaseSave Application")
            {
                Microsoft.Win32.Registry.SetValue(basePath + DebugFlagPath1, "", "BaseSave Application");
            }

            // Sets the open command used for .JCS files under shell\open\command.
            tmp = (string)Microsoft.Win32.Registry.GetValue(basePath + DebugFlagPath1 + DebugFlagPath4, "", "");
            if (tmp != cmd1)
            {
                Microsoft.Win32.Registry.SetValue(basePath + DebugFlagPath1 + DebugFlagPath4, "", cmd1);
            }

            // The App Paths entry for EGC.exe points to E.exe in the startup folder.
            tmp = (string)Microsoft.Win32.Registry.GetValue(DebugFlagPath5, "", "");
            if (tmp != cmd2)
            {
                Microsoft.Win32.Registry.SetValue(DebugFlagPath5, "", cmd2);
            }

            // The default value of the Uninstall\EGC key is set to EGC.
            tmp = (string)Microsoft.Win32.Registry.GetValue(DebugFlagPath52, "", "");
            if (tmp != cmd5)
            {
                Microsoft.Win32.Registry.SetValue(DebugFlagPath52, "", cmd5);
            }
        }
        #endregion
        #region 文件
        private void Button_OpenFile_Click(object sender, EventArgs e)
        {
            OpenFile();
        }
        private void Button_search_Click(object sender, EventArgs e)
        {
            OpenFile();
        }
        /// <summary>
        /// The filter takes its extension from Resources.SaveFileCCC. Cancelling the dialog leaves
        /// the project and savePath untouched.
        /// </summary>
        public void OpenFile()
        {
            OpenFileDialog fd = new OpenFileDialog();
            fd.Filter = "管道帽预埋件文件|*." + Resources.SaveFileCCC;
            fd.Title = "选择文件";
            if (fd.ShowDialog() == DialogResult.OK)
                myOpenFile(fd.FileName);
        }
        /// <summary>
        /// savePath, the recent list and the title change only after project.OpenFile returns, so a
        /// failed load never stores the failing path.
        /// </summary>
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
            catch (Exception es)
            {
                // On failure the project becomes an empty EProject and is rewired: FileCatalog
                // gets the new AddDrawing delegate and AddDrawingEvent gets the tree refresh.
                // Without this, the catalog would keep calling the discarded project. savePath
                // keeps its earlier value.
                project = new EProject();
                FileCatalog.AddDrawing = project.AddDrawing;
                project.AddDrawingEvent += AddDrawing;
                MessageBox.Show(es.Message, "提示");
            }
        }
        public void SetTitle(string path)
        {
            // ReplacePath is applied with modes 0 then 1 and true, the same steps used for
            // recent-file button text.
            ThisPlate.ReplacePath(ref path, 0, true);
            ThisPlate.ReplacePath(ref path, 1, true);
            Text = title + "-" + path + "";
            // label1 mirrors the window caption.
            label1.Text = this.Text;
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void SetColor()
        {
        }
        /// <summary>
        /// Rebuilds the catalog tree from scratch: one node per drawing in DrawingS order, with the
        /// Drawing in Tag and image index 0. It runs as the project's AddDrawingEvent handler.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void AddDrawing()
        {
            FileCatalog.NodesClear();
            for (int i = 0; i < project.DrawingS.Count; i++)
            {
                TreeNode node = new TreeNode(project.DrawingS[i].Name);
                node.Tag = project.DrawingS[i];
                node.ImageIndex = 0;
                FileCatalog.AddNode(node);
            }
        }
        private void Button_SaveFile_Click(object sender, EventArgs e)
        {
            SaveFile();
        }
        /// <summary>
        /// Saves to savePath and asks for a path only when savePath is empty.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void SaveFile()
        {
            Grand.Point2d[] pls = new Grand.Point2d[]{
        new Grand.Point2d(),
        new Grand.Point2d(500, 500),
        new Grand.Point2d(3000, 500),
        new Grand.Point2d(3500, 0),
        new Grand.Point2d(3500, 0)
    };
                Snow.Utility.OffsetPolyline(pls, 100, 0);

            // With no drawings and no path, there is nothing to save. With no drawings but a known
            // path, the save goes ahead and writes the empty project.
            if (project.DrawingS.Count == 0)
                if (savePath == "")
                {
                    MessageBox.Show("文件没有改变，您还没有绘制任何图形", "提示", MessageBoxButtons.OK, MessageBoxIcon.Question);
                    return;
                }
            if (savePath == "")
            {
                // New files default to a Projects folder under the startup path, created on
                // demand.
                SaveFileDialog fd = new SaveFileDialog();
                fd.Filter = "管道帽预埋件文件|*." + Resources.SaveFileCCC;
                fd.Title = "选择文件";
                string path = Application.StartupPath;
                path += @"\Projects";
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
                fd.InitialDirectory = path;
                if (fd.ShowDialog() == DialogResult.OK)
                    savePath = fd.FileName;
            }
            // Cancelling the dialog leaves savePath empty, which ends the save here.
            if (savePath == "")
                return;
            // The existing file is first copied to path + ".bak", overwriting any older backup.
            // The previous contents therefore survive if project.SaveFile throws.
            if (File.Exists(savePath))
            {
                File.Copy(savePath, savePath + ".bak", true);
            }
            project.SaveFile(savePath);
            // The recent list and the title are updated only after the write returns.
            AddPath(savePath);
            SetTitle(savePath);
        }
        #endregion
        #region Dwg
        private void Button_OpenDWG_Click(object sender, EventArgs e)
        {
            OpenDwg();
        }
        private void Button_SaveAsDwg_Click(object sender, EventArgs e)
        {
            SaveAsDwg();
        }
        /// <summary>
        /// Reuses one CADForm while it is alive and creates a new one once it has been disposed.
        /// The form is added to the MDI host before OpenDXF runs.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void OpenDwg()
        {
            if (JC_Form == null || JC_Form.IsDisposed)
            {
                JC_Form = new CADForm(project);
            }
            eFormMDI1.AddForm(JC_Form);
            JC_Form.OpenDXF();
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void SaveAsDwg()
        {
            // Gets the editor through the SnowAttribute command channel. Without an editor, the
            // method returns before any dialog appears.
            var db = (Snow.SnowDraw)Snow.SnowAttribute.Command("editor", null);
            if (db == null) return;
            SaveFileDialog fd = new SaveFileDialog();
            fd.Filter = "DWG文件(*.dwg)|*.dwg";
            fd.Title = "保存DWG文件";
            if (fd.ShowDialog() == DialogResult.OK)
            {
                string fg = fd.FileName;
                // Appends .dwg only when the name lacks it in any letter case, so "plan" becomes
                // "plan.dwg" and "plan.DWG" is kept as is.
                if (!fg.EndsWith(".dwg", StringComparison.CurrentCultureIgnoreCase)) fg += ".dwg";
                db.SaveDWG(fg);
            }
        }
        #endregion
        #region 路径读写
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void AddPathMenuItem()
        {
            // The setting holds recent files joined by '\x05', oldest first because AddPath
            // appends. Reversing the list puts the newest at the top. Missing files get no button
            // but stay in the setting.
            string path = Settings.Default.Path;
            if (!string.IsNullOrWhiteSpace(path))
            {
                string[] pls = path.Split('\x05');
                pls = pls.Reverse().ToArray();
                foreach (string fs in pls)
                {
                    if (File.Exists(fs))
                    {
                        string path1 = fs;
                        ThisPlate.ReplacePath(ref path1, 0, true);
                        ThisPlate.ReplacePath(ref path1, 1, true);
                        RibbonButton rb = new RibbonButton();
                        rb.Text = path1;
                        rb.Click += Button_File_Click;
                        Button_OpenFile.DropDownItems.Add(rb);
                    }
                }
            }
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void Button_File_Click(object sender, EventArgs e)
        {
            Application.DoEvents();
            RibbonButton b = (RibbonButton)sender;
            string path = b.Text;
            // The button text is passed back through ReplacePath with false, in the same 0 then 1
            // order, before the existence check.
            ThisPlate.ReplacePath(ref path, 0, false);
            ThisPlate.ReplacePath(ref path, 1, false);
            if (!File.Exists(path))
            {
                MessageBox.Show("未检测到此文件，到此路径近期使用文件记录中移除", "提示");
                return;
            }
            else
            {
                // Success and failure handling match myOpenFile, except that savePath is set
                // before AddPath.
                try
                {
                    project.OpenFile(path);
                    savePath = path;
                    AddPath(savePath);
                    SetTitle(savePath);
                    SetColor();
                }
                catch (Exception es)
                {
                    project = new EProject();
                    FileCatalog.AddDrawing = project.AddDrawing;
                    project.AddDrawingEvent += AddDrawing;
                    MessageBox.Show(es.Message, "提示");
                }
            }
            var sender1 = (EControls.PanelTerm)FileCatalog.Parent;
        }
        /// <summary>
        /// Appends p unless the exact string is already stored. An empty setting gets p without a
        /// leading separator. For example, "a" plus "b" becomes "a\x05b", and adding "a" again
        /// changes nothing. The list has no size limit and is saved at once.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void AddPath(string p)
        {
            string path = Settings.Default.Path;
            if (!string.IsNullOrWhiteSpace(path))
            {
                string[] pls = path.Split('\x05');
                if (pls.Contains(p)) return;
                path += '\x05';
            }
            path += p;
            Settings.Default.Path = path;
            Settings.Default.Save();
        }
        #endregion
        #region Client
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public object Rd1()
        {
            // df runs once only if Ck returns true; otherwise the method returns null.
            Action a = new Action(df);
            if (Ck())
                a();
            else
                return null;
            bool val = false;
            try
            {
                // When stat is 3, Lian(true) is tried. An exception from it is shown and leaves
                // val false. On success df runs again.
                if (stat == 3)
                    val = Lian(true);
            }
            catch (Exception es) { System.Windows.Forms.MessageBox.Show(es.Message); }
            if (val)
                a();
            // The result is null while stat is still 3, and 1 otherwise.
            if (stat == 3)
                return null;
            return 1;
        }

        /// <summary>
        /// Lian calls Rd1 again when ReWrite returns 1 or 2, so the two methods can nest. Without a
        /// connection, force true shows a message and exits the process, while force false just
        /// returns false.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public bool Lian(bool force)
        {
            bool val = false;
            try
            {
                if (webzip.IsConnected())
                {
                    // The service client is built once and reused. Its header fields are filled
                    // from the u and p settings after GZip decompression.
                    if (ser == null || ser.EHeaderValue == null)
                    {
                        ser = new serv.EJService();
                        serv.EHeader eh = new serv.EHeader();
                        eh.UserName = webzip.GZipDecompressString(Properties.Settings.Default.u);
                        eh.PassWord = webzip.GZipDecompressString(Properties.Settings.Default.p);
                        ser.EHeaderValue = eh;
                    }
                    string[] valss = ser.gxjms_85(sh);
                    // ReWrite receives the current stat, arr[2] and the first two returned
                    // strings. Only results 1 and 2 count as success.
                    int cs = ReWrite(stat.ToString(), arr[2], valss[0], valss[1]);
                    if (cs == 1 || cs == 2)
                    {
                        Rd1();
                        val = true;
                    }
                }
                else
                {
                    if (force)
                    {
                        MessageBox.Show("没有检测到网络，请检查本机网络");
                        System.Environment.Exit(0);
                    }
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
            }
            return val;
        }

        private void LoadAssem()
        {
            // Loads an assembly from the Silver resource bytes and keeps one of its types in Si.
            // All the wrappers below depend on this, and they throw while Si is null.
            var asm = System.Reflection.Assembly.Load(Resources.Silver);
            Si = asm.GetType("HSdKsd.jHsRi");
        }
        public bool Ck()
        {
            uint Number = 0;
            // Each wrapper creates a fresh instance of Si and invokes one method by name, casting
            // the boxed result. A missing method makes GetMethod return null, so the Invoke call
            // throws. Here the argument is a boxed uint.
            return (bool)Si.GetMethod("gv_sjk").Invoke(Activator.CreateInstance(Si), new object[] { Number });
        }
        public string Xh()
        {
            return (string)Si.GetMethod("Psddgb").Invoke(Activator.CreateInstance(Si), null);
        }
        public string[] ReadAll()
        {
            return (string[])Si.GetMethod("Upt5ks5Le2").Invoke(Activator.CreateInstance(Si), null);
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private int ReWrite(string stat, string mb, string stat_net, string jm)
        {
            return (int)Si.GetMethod("DMDAs1").Invoke(Activator.CreateInstance(Si), new object[] { stat, mb, stat_net, jm });
        }

        #endregion
        #region Handle
        private void Button_undo_Click(object sender, EventArgs e)
        {
            Undo();
        }
        private void Button_redo_Click(object sender, EventArgs e)
        {
            Redo();
        }
        private void Button_copy_Click(object sender, EventArgs e)
        {
            Copy();
        }
        private void Button_paste_Click(object sender, EventArgs e)
        {
            Paste();
        }
        private void Button_print_Click(object sender, EventArgs e)
        {
            Print();
        }
        private void Button_totable_Click(object sender, EventArgs e)
        {
            ToTable();
        }
        private void Button_toCAD_Click(object sender, EventArgs e)
        {
            toCAD();
        }

        #region Process

        /// <summary>
        /// Looks up an Undo method on the active child form by reflection, public or not, static or
        /// instance. No active form, or a form without Undo, is ignored. Overloads make GetMethod
        /// throw, and a method with parameters makes Invoke with null arguments throw.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void Undo()
        {
            var der = eFormMDI1.CurrentForm;
            if (der == null) return;
            var meth = der.GetType().GetMethod("Undo", BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Public | BindingFlags.Instance);
            if (meth == null) return;
            meth.Invoke(der, null);
        }
        /// <summary>
        /// Same as Undo, but for a method named Redo.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void Redo()
        {
            var der = eFormMDI1.CurrentForm;
            if (der == null) return;
            var meth = der.GetType().GetMethod("Redo", BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Public | BindingFlags.Instance);
            if (meth == null) return;
            meth.Invoke(der, null);
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void ToTable()
        {
            // Runs OutLiaoBiaoTool.Draw through the editor's Command entry point. Nothing happens
            // without an editor.
            var db = (Snow.SnowDraw)Snow.SnowAttribute.Command("editor", null);
            if (db == null) return;
            db.Command(new Snow.SnowDraw.CommandVoid(OutLiaoBiaoTool.Draw));
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]private void Print()
        {
            // Same pattern as ToTable, passing Printing as the command.
            var db = (Snow.SnowDraw)Snow.SnowAttribute.Command("editor", null);
            if (db == null) return;
            db.Command(new Snow.SnowDraw.CommandVoid(Printing));
        }


        #endregion
        #endregion
    }
}
