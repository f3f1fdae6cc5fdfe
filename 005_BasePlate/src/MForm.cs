/*
 * MForm is the main ribbon window of a plate-drawing program. Its constructor builds the caption,
 * the property panel and the file catalog, wires the project and the static SnowAttribute hooks,
 * and loads plug-in assemblies listed in an ini file. Each plug-in assembly's UserControls and the
 * methods marked with the LoadingEvent attribute receive this form. Plug-ins call back through
 * Command, a string-keyed dispatcher that returns the current drawing, the editor, the project's
 * drawings and the ribbon items. MForm_Load opens a file given on the command line and restores
 * the timer and splitter from settings; MForm_FormClosing saves settings, offers to save open
 * drawings and then ends the process.
 */
using Snow;

using System;


using System.Drawing;

using System.IO;

using System.Reflection;

using System.Text;

using System.Threading;

using System.Windows.Forms;

using EControls;

using Grand;



namespace BasePlate

{
    public partial class MForm : Form

    {

        /// <summary>
        /// Holds the open drawings; Command indexes its DrawingS list, and the closing prompt
        /// appears when that list is not empty.
        /// </summary>
        internal EProject project = new EProject();

        /// <summary>
        /// Created in the constructor with the MDI host and the shared property grid; its
        /// AddDrawing delegate is pointed at project.AddDrawing.
        /// </summary>
        private FileCatalog FileCatalog;

        /// <summary>
        /// Taken from the EntityPropertyControl built in the constructor; Command "addform" clears
        /// its selected object each time it adds a window.
        /// </summary>
        private PropertyGrid PropertyGrid;

        /// <summary>
        /// Returned unchanged by Command "getsavepath"; it starts empty.
        /// </summary>
        private string savePath = "";

        /// <summary>
        /// Replaced in the constructor by a caption plus a version number; also used as the caption
        /// of the message boxes shown when Rd1() returns null.
        /// </summary>
        public string title = "LANDEDEX";



        #region 判断网络状况

        /// <summary>
        /// Win32 import from wininet: reports whether the machine has an internet connection, with
        /// connection flags in the out parameter.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("wininet")]

        private extern static bool InternetGetConnectedState(out int connectionDescription, int reservedValue);

        #endregion



        #region 拖动无窗体的控件

        /// <summary>
        /// Win32 import that releases mouse capture from the window that holds it.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll")]

        public static extern bool ReleaseCapture();



        /// <summary>
        /// Win32 SendMessage import, declared with integer wParam and lParam.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll")]

        public static extern bool SendMessage(IntPtr hwnd, int wMsg, int wParam, int lParam);

        #endregion



        #region 字段

        private CADForm JC_Form;

        private bool isColorComboBox_SelectedIndexChanged = false;

        public System.Type Si = null;

        private string sh = "";

        string[] arr = new string[] { "", "", "", "" };

        int stat = 3;

        int num = 0;

        private BasePlate.serv.EJService ser = null;

        int left = 200;

        #endregion



        #region 静态字段

        static Thread myThread;

        static string localPath;

        static string fileName;

        #endregion



        private bool beginMove;

        private int currentXPosition;

        private int currentYPosition;



        #region 控件

        private Ribbon ribbon1;

        private RibbonTab ribbonTab1;

        private RibbonPanel ribbonPanel1;

        private RibbonButton Button_OpenFile;

        private RibbonButton Button_SaveFile;

        private RibbonPanel ribbonPanel2;

        private RibbonButton Button_undo;

        private RibbonButton Button_redo;

        private RibbonSeparator ribbonSeparator1;

        private RibbonButton Button_copy;

        private RibbonButton Button_paste;

        private RibbonSeparator ribbonSeparator2;

        private RibbonButton Button_print;

        private RibbonTab ribbonTab2;

        private RibbonTab ribbonTab3;

        private RibbonTab ribbonTab4;

        private RibbonTab ribbonTab5;

        /// <summary>
        /// The splitter position is restored from settings and saved back to them only when it lies
        /// strictly between 100 and 500.
        /// </summary>
        private SplitContainer splitContainer1;

        private EControls.CollapsiblePanel pushPanel1;

        private EControls.PanelTerm PanelItem目录;

        private EControls.PanelTerm PanelItem图形属性;

        private StatusStrip statusStrip1;

        private RibbonPanel ribbonPanel4;

        private RibbonButton Button_3d;

        private RibbonButton Button_3d_all;

        private RibbonPanel ribbonPanel5;

        private RibbonPanel ribbonPanel6;

        private RibbonPanel ribbonPanel7;

        private RibbonPanel ribbonPanel8;

        private RibbonPanel ribbonPanel9;

        private RibbonPanel ribbonPanel10;

        private RibbonTextBox ribbonTextBox1;

        private RibbonTextBox ribbonTextBox2;

        private RibbonTextBox ribbonTextBox3;

        private RibbonSeparator ribbonSeparator3;

        private RibbonButton ribbonButton13;

        private RibbonButton ribbonButton14;

        private RibbonSeparator ribbonSeparator4;

        private RibbonButton ribbonButton15;

        private RibbonButton ribbonButton16;

        private RibbonButton ribbonButton17;

        private RibbonButton ribbonButton18;

        private RibbonButton ribbonButton19;

        private RibbonButton ribbonButton20;

        private RibbonPanel ribbonPanel11;

        private RibbonPanel ribbonPanel12;

        private RibbonButton Button_yinxian;

        private RibbonButton Button_biaogao;

        private RibbonButton ribbonButton25;

        private RibbonButton ribbonButton26;

        private RibbonButton ribbonButton27;

        private RibbonButton ribbonButton28;

        private RibbonPanel ribbonPanel13;

        private RibbonPanel ribbonPanel14;

        private RibbonButton ribbonButton29;

        private RibbonButton ribbonButton30;

        private RibbonButton ribbonButton31;

        private RibbonButton ribbonButton32;

        private RibbonButton ribbonButton33;

        private RibbonButton ribbonButton34;

        private RibbonButton ribbonButton35;

        private RibbonButton ribbonButton36;

        private RibbonSeparator ribbonSeparator5;

        private RibbonButton ribbonButton38;

        /// <summary>
        /// MDI host for the drawing windows; Command reads its Current_SnowDraw and Current_Drawing
        /// properties by name.
        /// </summary>
        private EControls.EFormMDI eFormMDI1;

        private RibbonButton Button_OpenDWG;

        private RibbonButton Button_SaveAsDwg;

        /// <summary>
        /// Interval is computed in MForm_Load from the ABU/MinTime option.
        /// </summary>
        private System.Windows.Forms.Timer timer1;

        private RibbonButton Button_toCAD;

        private RibbonSeparator ribbonSeparator6;

        private RibbonPanel ribbonPanel15;

        private RibbonTextBox ribbonTextBox4;

        private RibbonSeparator ribbonSeparator7;

        private RibbonButton ribbonButton1;

        private RibbonCheckBox ribbonCheckBox1;

        private RibbonTextBox ribbonTextBox5;

        private RibbonTextBox ribbonTextBox6;

        private RibbonButton ribbonButton2;

        private RibbonButton ribbonButton3;

        private RibbonButton ribbonButton4;

        private RibbonTextBox ribbonTextBox7;

        private RibbonButton ribbonButton5;

        private RibbonCheckBox ribbonCheckBox2;

        private RibbonTextBox ribbonTextBox8;

        private RibbonTextBox ribbonTextBox9;

        private RibbonButton ribbonButton6;

        private RibbonButton ribbonButton7;

        private RibbonSeparator ribbonSeparator11;

        private RibbonButton ribbonButton8;

        private RibbonButton ribbonButton9;

        private RibbonTextBox ribbonTextBox10;

        private RibbonTextBox ribbonTextBox11;

        private RibbonSeparator ribbonSeparator12;

        private RibbonTextBox ribbonTextBox12;

        private RibbonTextBox ribbonTextBox13;

        private RibbonButton ribbonButton10;

        private RibbonButton ribbonButton11;

        private RibbonButton ribbonButton12;

        private RibbonPanel ribbonPanel16;

        private RibbonPanel ribbonPanel17;

        private RibbonPanel ribbonPanel18;

        private RibbonSeparator ribbonSeparator13;

        private RibbonTextBox ribbonTextBox14;

        private RibbonTextBox ribbonTextBox15;

        private RibbonButton ribbonButton22;

        private RibbonButton ribbonButton23;

        private RibbonButton ribbonButton39;

        private RibbonButton ribbonButton40;

        private RibbonTextBox ribbonTextBox16;

        private RibbonButton Button_search;

        private ToolStripStatusLabel toolStripLabel_fold;

        private ColorDialog colorDialog1;

        private RibbonPanel ribbonPanel19;

        /// <summary>
        /// MForm_Load selects the drop-down item at index 6 at startup.
        /// </summary>
        private RibbonComboBox ComboBox_color;

        private RibbonButton ribbonButton21;

        private RibbonButton ribbonButton41;

        private RibbonButton ribbonButton42;

        private RibbonButton ribbonButton43;

        private RibbonButton ribbonButton44;

        private RibbonButton ribbonButton45;

        private RibbonButton ribbonButton46;

        private RibbonButton ribbonButton47;

        private RibbonTab ribbonTab6;

        private RibbonPanel ribbonPanel21;

        private RibbonButton Button_help;

        private RibbonButton Button_video;

        private RibbonButton Button_xiaoE;

        private RibbonButton Button_about;

        private RibbonButton ribbonButton37;

        private RibbonPanel ribbonPanel22;

        private RibbonButton ribbonButton48;

        private RibbonButton ribbonButton49;

        private RibbonButton ribbonButton50;

        private RibbonButton ribbonButton51;

        private RibbonButton ribbonButton52;

        private RibbonButton ribbonButton53;

        private RibbonSeparator ribbonSeparator14;

        private RibbonSeparator ribbonSeparator9;

        private RibbonSeparator ribbonSeparator8;

        private RibbonTextBox ribbonTextBox17;

        private RibbonButton Button_saveSetting;

        private RibbonSeparator ribbonSeparator10;

        private RibbonSeparator ribbonSeparator15;

        private RibbonSeparator ribbonSeparator16;

        private RibbonSeparator ribbonSeparator17;

        private RibbonSeparator ribbonSeparator18;

        private RibbonSeparator ribbonSeparator19;

        private RibbonSeparator ribbonSeparator20;

        private RibbonSeparator ribbonSeparator21;

        private RibbonSeparator ribbonSeparator22;

        private RibbonPanel ribbonPanel3;

        private RibbonPanel ribbonPanel20;

        private RibbonTextBox ribbonTextBox18;

        private RibbonComboBox ribbonComboBox1;

        private RibbonTextBox ribbonTextBox19;

        private RibbonButton ribbonButton54;

        private RibbonButton ribbonButton55;

        private RibbonButton ribbonButton56;

        private RibbonButton ribbonButton57;

        private RibbonButton ribbonButton58;

        private RibbonPanel ribbonPanel23;

        private RibbonButton ribbonButton59;

        private RibbonButton ribbonButton60;

        private RibbonComboBox ribbonComboBox2;

        private RibbonButton ribbonButton61;

        private RibbonButton ribbonButton62;

        private RibbonButton ribbonButton63;

        private RibbonButton ribbonButton64;

        private RibbonSeparator ribbonSeparator23;

        private RibbonSeparator ribbonSeparator24;

        private Panel panel1;

        private Panel panel2;

        private PictureBox pictureBox_min;

        private PictureBox pictureBox_max;

        private PictureBox pictureBox_redo;

        private PictureBox pictureBox_undo;

        private PictureBox pictureBox_save;

        private PictureBox pictureBox_close;

        private Label label1;

        private RibbonButton ribbonButton65;

        private RibbonButton ribbonButton66;

        private RibbonSeparator ribbonSeparator25;

        private RibbonPanel ribbonPanel24;

        private RibbonButton ribbonButton68;

        private RibbonButton ribbonButton69;

        private RibbonSeparator ribbonSeparator28;

        private RibbonButton ribbonButton70;

        #endregion



        /// <summary>
        /// InitializeComponent must run first because label1, the panels and eFormMDI1 are used
        /// below. The SnowAttribute hooks are set before Loaddll so that plug-in methods invoked
        /// during loading can already reach Command and CreatorEntity.
        /// </summary>
        public MForm()

        {

            InitializeComponent();

            #region 1 标题

            // The product version is the fallback; if the plate DLL exists in the plug-in folder,
            // its file version is shown instead.
            string version = System.Windows.Forms.Application.ProductVersion;

            string dllFile = System.Windows.Forms.Application.StartupPath + @"\CAD2016\Lorvinia.Plate.dll";

            if (System.IO.File.Exists(dllFile))

            {

                version = System.Diagnostics.FileVersionInfo.GetVersionInfo(dllFile).FileVersion;

            }

            title = "S-E夹角板" + version;

            this.Text = title;

            label1.Text = this.Text;

            // Limits a maximized window to the primary screen's working area, so it does not cover
            // the taskbar.
            this.MaximizedBounds = Screen.PrimaryScreen.WorkingArea;

            #endregion



            #region 2 设置显示信息栏

            // The grid of this control is shared by the form and the FileCatalog, so both act on
            // the same selection display.
            EntityPropertyControl pcontrol = new EntityPropertyControl();

            this.PropertyGrid = pcontrol.PropertyGrid;

            this.PanelItem图形属性.AddControl(pcontrol);

            #endregion



            #region 3 设置文件目录

            FileCatalog = new FileCatalog(eFormMDI1, pcontrol.PropertyGrid);

            // The catalog adds drawings through the project instead of holding its own list.
            FileCatalog.AddDrawing = project.AddDrawing;

            this.PanelItem目录.AddControl(FileCatalog);

            #endregion



            #region 4 设置工程管理并先行加载CAD插件

            // LoadAssem runs here, before the ini-driven Loaddll further down.
            project.AddDrawingEvent += AddDrawing;

            LoadAssem();

            #endregion



            // Static hooks give plug-in code access to Command and CreatorEntity without a
            // reference to this form.
            SnowAttribute.Command = Command;

            SnowAttribute.CreatorEntity = CreatorEntity;

            Loaddll();

            #region 从配置文件读出选择框，十字线等配置

            // A size of zero or less keeps SnowDraw's current selection box and crosshair size;
            // the cursor colour is always overwritten.
            int s = (int)Utility.Option["标注设置", "选择框大小"];

            if (s > 0) SnowDraw.SELEBOX = s;

            s = (int)Utility.Option["标注设置", "十字线大小"];

            if (s > 0) SnowDraw.CROSSBOX = s;

            SnowDraw.CURSORCOLOR = (Color)Utility.Option["标注设置", "十字准线颜色"];

            #endregion

        }



        #region 窗体加载

        private void MForm_Load(object sender, EventArgs e)

        {

            // When Rd1() returns null, the stored setting c is decompressed and shown, and the
            // process ends before any other setup.
            if (Rd1() == null)

            {

                MessageBox.Show(webzip.GZipDecompressString(Properties.Settings.Default.c), title, MessageBoxButtons.OK, MessageBoxIcon.Information);

                Environment.Exit(0);

            }

            AddPathMenuItem();

            // Element 0 is the executable path, so index 1 is the first real argument; any later
            // arguments are ignored.
            string[] arguments = Environment.GetCommandLineArgs();

            if (arguments.Length > 1)

            {

                myOpenFile(arguments[1]);

            }

            ComboBox_color.SelectedItem = ComboBox_color.DropDownItems[6];

            #region 配置文件操作

            // The option is in minutes: a negative value is made positive, values above 60 are cut
            // to 60, and 0 becomes 10. Example: -5 gives 5 × 60 × 1000 = 300000 ms, and 0 gives
            // 600000 ms.
            int mspan = (int)Utility.Option["ABU", "MinTime"];

            mspan = Math.Abs(mspan);

            if (mspan > 60)//大于60分钟的过滤

            {

                mspan = 60;

            }

            timer1.Interval = (mspan == 0 ? 10 : mspan) * 60 * 1000;

            // The smallest interval that can reach this check is one minute (60000 ms), so the
            // timer starts for every value the steps above can produce.
            if (timer1.Interval > 50000)

            {

                timer1.Start();

            }



            // The stored distance is applied only when it is strictly between 100 and 500;
            // otherwise the designer value stays.
            int splitterDistance = Properties.Settings.Default.distance;

            if (splitterDistance > 100 && splitterDistance < 500)

            {

                splitContainer1.SplitterDistance = splitterDistance;

            }

            #endregion

            SetPanel2();

            // Any exception from FileRelation is swallowed so that loading still finishes.
            try

            {

                FileRelation();

            }

            catch { }

        }

        #endregion



        #region 退出程序

        private void MForm_FormClosing(object sender, FormClosingEventArgs e)

        {

            // Options and settings are saved before the prompt, so they persist even if the user
            // then cancels the close.
            Utility.Option.Save();



            int splitterDistance = splitContainer1.SplitterDistance;

            if (splitterDistance > 100 && splitterDistance < 500)

            {

                Properties.Settings.Default.distance = splitterDistance;

            }

            Properties.Settings.Default.Save();

            // The prompt appears whenever the project holds at least one drawing.
            if (project.DrawingS.Count != 0)

            {

                DialogResult result = MessageBox.Show("发现未保存的图纸，是否保存再关闭？", "信息", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);

                if (result == DialogResult.Cancel)

                {

                    // e can be null when this handler is called directly; setting Cancel keeps the
                    // form open.
                    if (e != null)

                        e.Cancel = true;

                    return;

                }

                // Yes saves through SaveFile; No falls through. Both end at Environment.Exit.
                if (result == DialogResult.Yes)

                {

                    SaveFile();

                }

            }



            // Ends the whole process with code 0 instead of letting the close continue normally.
            System.Environment.Exit(0);

        }

        #endregion



        #region 设置加载CAD插件

        private void Loaddll()

        {

            // Same Rd1 check as in MForm_Load. Running it here covers the constructor, which calls
            // Loaddll before the form is loaded.
            if (Rd1() == null)

            {

                MessageBox.Show(webzip.GZipDecompressString(Properties.Settings.Default.c), title, MessageBoxButtons.OK, MessageBoxIcon.Information);

                Environment.Exit(0);

            }

            // A missing plug-in folder or a missing plugPath.ini means no assemblies are loaded
            // from the list; this is not an error.
            string plugPath = System.Windows.Forms.Application.StartupPath + @"\CAD2016";

            if (!Directory.Exists(plugPath))

            {

                return;

            }



            plugPath += @"\plugPath.ini";

            if (!File.Exists(plugPath))

            {

                return;

            }



            // The ini file is read as GB2312 text, with one assembly path per line.
            using (StreamReader ms = new StreamReader(plugPath, Encoding.GetEncoding("gb2312")))

            {

                while (!ms.EndOfStream)

                {

                    // $plugPath$ becomes the startup path. For example, "$plugPath$\Tools\a.dll"
                    // becomes the startup folder followed by "\Tools\a.dll". Blank lines and lines
                    // starting with ';' are skipped.
                    string var = ms.ReadLine().Trim().Replace("$plugPath$", System.Windows.Forms.Application.StartupPath);

                    if (var == "" || var.StartsWith(";"))

                        continue;

                    Loaddll(var);

                }

            }

        }



        #region 2 加载CAD2016库并通过特性按钮栏

        /// <summary>
        /// Loads one assembly, records it in Utility.AssemblyS and scans its public types. Direct
        /// UserControl subclasses that carry SnowAttribute are created and passed to LoadingEvent
        /// with that instance. UserControl subclasses without the attribute are passed nowhere, and
        /// every other type is passed with no instance.
        /// </summary>
        private void Loaddll(string pth)

        {

            if (!File.Exists(pth))

            {

                return;

            }

            //1 加载程序集

            System.Reflection.Assembly a = System.Reflection.Assembly.LoadFile(pth);

            if (a == null)

                return;

            //添加到程序集集合

            Utility.AssemblyS.Add(a);



            //2 通过程序集特性按钮

            Type[] ts = a.GetExportedTypes();

            foreach (Type t in ts)

            {

                // Only types whose immediate base is UserControl count here; deeper subclasses go
                // to the other branch as plain types.
                if (t.BaseType == typeof(UserControl))

                {

                    object[] attrs = t.GetCustomAttributes(typeof(SnowAttribute), false);

                    if (attrs != null && attrs.Length > 0)

                    {

                        try

                        {

                            // Any failure while creating one control, reading its image or running
                            // its LoadingEvent methods is caught, so the remaining types still
                            // load.
                            UserControl u = (UserControl)Activator.CreateInstance(t);

                            string s1 = ((SnowAttribute)attrs[0]).ControlName;

                            Image im = GetDllImage(u.GetType(), ((SnowAttribute)attrs[0]).ImageName);

                            //添加控件到XPanel

                            if (s1 == "断面图绘制")

                            {

                                // Only the control named 断面图绘制 is added to the collapsible panel,
                                // with its image. Other attributed controls are created only so
                                // their LoadingEvent methods can run.
                                this.pushPanel1.Items.AddItemControl(u, ((SnowAttribute)attrs[0]).ControlName, false, im);

                            }

                            LoadingEvent(t, u);

                        }

                        catch (System.Exception ex) { }

                    }

                }

                else//执行类

                {

                    LoadingEvent(t, null);

                }

            }

        }



        //加载事件

        private void LoadingEvent(Type t, Object cobj)

        {

            //静态事件

            MethodInfo[] mts = t.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);

            // Scans public and non-public, static and instance methods of t. Each method carrying
            // the LoadingEvent attribute is invoked with this form as its only argument.
            if (mts.Length > 0)

            {

                foreach (MethodInfo mt in mts)

                {

                    // Virtual methods are skipped, so attributed overrides never run from here.
                    if (mt.IsConstructor || mt.IsVirtual)

                    {

                        continue;

                    }

                    object[] attrs1 = mt.GetCustomAttributes(typeof(LoadingEvent), false);

                    if (attrs1.Length > 0)

                    {

                        if (mt.IsStatic)

                        {

                            object[] parm = new object[] { this };

                            mt.Invoke(null, parm);

                        }

                        else

                        {

                            // An instance method reuses the UserControl already built by Loaddll.
                            // If there is none, one instance of t is created on first need and
                            // shared by all later attributed methods of that type.
                            if (cobj == null)

                                cobj = Activator.CreateInstance(t);

                            object[] parm = new object[] { this };

                            mt.Invoke(cobj, parm);

                        }

                    }

                }

            }

        }



        //取按钮图片

        private Image GetDllImage(Type ty, string n)

        {

            // A blank resource name gives null, so the panel item has no image.
            if (string.IsNullOrWhiteSpace(n))

                return null;

            //加载properties.reosurces

            string rn = ty.Assembly.GetName().Name + ".Properties.Resources";

            // Looks up the Properties.Resources table of the assembly that defines the control's
            // type.
            System.Resources.ResourceManager rm = new System.Resources.ResourceManager(rn, ty.Assembly);

            if (rm == null)

                return null;

            // A null culture means the current UI culture is used; a missing resource gives null,
            // which the cast passes through.
            object o1 = rm.GetObject(n, null);

            return (Bitmap)o1;

        }

        #endregion



        #endregion



        #region 两个大分割动态库加载的方法



        /// <summary>
        /// Dispatcher that plug-ins reach through SnowAttribute.Command. The key is trimmed and
        /// lower-cased, so " GetCadDraw " matches getcaddraw. Blank or unknown keys return null.
        /// </summary>
        private Object Command(string txt, Object val)

        {

            if (string.IsNullOrWhiteSpace(txt))

                return null;

            txt = txt.Trim().ToLower();

            switch (txt)

            {

                case "getcaddraw":

                    #region 获取SnowDraw

                    {

                        // Drawing surface of the current window, looked up by property name; it
                        // can be null when no window is open.
                        SnowDraw dw = (SnowDraw)this.eFormMDI1.GetProperty("Current_SnowDraw");

                        return dw;

                    }

                #endregion

                case "getcadeditor":

                    #region 获取SnowEdit

                    {

                        SnowDraw dw = (SnowDraw)this.eFormMDI1.GetProperty("Current_SnowDraw");

                        // The editor is only available through a current drawing surface, so no
                        // window means null.
                        if (dw != null) return dw.GetEditor;

                        return null;

                    }

                #endregion

                case "addform":

                    #region 添加CAD窗体

                    {

                        // Same Rd1 check as at startup, but here only the message is shown: the
                        // form is not added and the process keeps running.
                        if (Rd1() == null)

                        {

                            MessageBox.Show(webzip.GZipDecompressString(Properties.Settings.Default.c), title, MessageBoxButtons.OK, MessageBoxIcon.Information);

                        }

                        else

                        {

                            // val must be a Form. After it is added, the current SnowDraw is
                            // looked up again and this form's SeleEntityChanged handler is
                            // attached to it.
                            Form f = (Form)val;

                            this.eFormMDI1.AddForm(f);

                            SnowDraw dw = (SnowDraw)this.eFormMDI1.GetProperty("Current_SnowDraw");

                            this.PropertyGrid.SelectedObject = null;

                            if (dw != null)

                            {

                                dw.SeleEntityChanged += this.SeleEntityChanged;

                            }

                        }

                    }

                #endregion

                // Cases that break fall to the final return, so they return null.
                break;

                case "addvalue":

                    #region 添加附加值value

                    {

                        Drawing dw = (Drawing)this.eFormMDI1.GetProperty("Current_Drawing");

                        // val must be exactly an object[] (a string[] does not match) of
                        // alternating key and value. Reading stops at the first key that is not a
                        // string, and an odd last element is ignored. Example: {"a",1,"b",2,"c"}
                        // adds a=1 and b=2.
                        if (dw != null && val != null && val.GetType() == typeof(object[]))

                        {

                            object[] vals = (object[])val;

                            if (vals.Length > 1)

                            {

                                for (int i = 1; i < vals.Length; i += 2)

                                {

                                    if (!(vals[i - 1] is string))

                                        break;

                                    dw.AddValue((string)vals[i - 1], vals[i]);

                                }

                            }

                        }

                    }

                #endregion

                break;

                case "getvalue":

                    #region 获取附加值对象

                    {

                        Drawing dw = (Drawing)this.eFormMDI1.GetProperty("Current_Drawing");

                        // Returns null when there is no current drawing or when the key is not a
                        // string.
                        if (dw != null && val != null && val is string)

                        {

                            return dw.GetValue((string)val);

                        }

                    }

                    return null;

                #endregion

                case "getsavepath":

                    #region 获取图形保存路径

                    {

                        return savePath;

                    }

                #endregion

                case "savefile":

                    #region 保存当前窗体图形

                    {

                        SaveFile();

                    }

                #endregion

                // Saving returns null to the caller.
                return null;

                case "getdrawingscount":

                    #region 获取窗体总数量

                    {

                        // Counts the project's drawings, not the open windows; use it as the upper
                        // bound for the index-based cases below.
                        return project.DrawingS.Count;

                    }

                #endregion

                case "getentitys":

                    #region 获取指定窗体的图形对象

                    {

                        // val must be a boxed int index into project.DrawingS; getelevation and
                        // getoriginpoint use the same convention.
                        return project.DrawingS[(int)val].EntityS;

                    }

                #endregion

                case "getelevation":

                    #region 获取指定窗体的标高

                    {

                        return project.DrawingS[(int)val].Elevation;

                    }

                #endregion

                case "getoriginpoint":

                    #region 获取指定窗体的图形原点

                    {

                        return project.DrawingS[(int)val].OriginPoint;

                    }

                #endregion

                case "getallitems":

                    #region 获取RibbonItems

                    {

                        // Passes null instead of an item type; the next three cases pass
                        // RibbonTextBox, RibbonButton and RibbonCheckBox.
                        return get_allitems(null);

                    }

                #endregion

                case "getribbontextbox":

                    #region 获取RibbonTextBox

                    {

                        return get_allitems(typeof(RibbonTextBox));

                    }

                #endregion

                case "getribbonbutton":

                    #region 获取RibbonButton

                    {

                        return get_allitems(typeof(RibbonButton));

                    }

                #endregion

                case "getribboncheckbox":

                    #region 获取RibbonCheckbox

                    {

                        return get_allitems(typeof(RibbonCheckBox));

                    }

                #endregion

            }

            return null;

        }

        #endregion

    }

}
