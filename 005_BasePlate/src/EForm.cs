/*
 * Main window setup: the constructor builds the title from a version number and connects the
 * drawing catalog and the property grid to the project. It then loads plugin assemblies named in a
 * list file, puts their marked controls in the left collapsible panel and runs their marked
 * startup methods. On load it opens a file passed on the command line, starts the auto-save timer
 * and restores the splitter width. On closing it saves options and settings, offers to save the
 * drawing and ends the process. Plugin loading runs Loaddll() → Loaddll(path) → GetDllImage and
 * LoadingEvent, all by reflection, and each startup method gets this form as its only argument.
 */
#region -- *引用的命名空间* --
using EControls;
using ICSharpCode.SharpZipLib.Zip;
using Snow;
using BasePlate.Properties;
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Point = System.Drawing.Point;
using Font = System.Drawing.Font;
using System.Security.Cryptography;
using Microsoft.Win32;
#endregion

namespace BasePlate
{
    public partial class EForm : Form
    {
        /// <summary>
        /// Win32 call that reports through its return value whether the machine has an internet
        /// connection, with connection flags returned in the out parameter; the second argument is
        /// reserved.
        /// </summary>
        [DllImport("wininet")]
        private extern static bool InternetGetConnectedState(out int connectionDescription, int reservedValue);//检查联网状态

        /// <summary>
        /// Win32 calls that release the mouse capture of the current thread and send a window
        /// message to a window handle.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern bool ReleaseCapture();

        [DllImport("user32.dll")]
        public static extern bool SendMessage(IntPtr hwnd, int wMsg, int wParam, int lParam);

        #region -- *构造函数* --

        /// <summary>
        /// The drawing project; the catalog's AddDrawing delegate feeds it, and its AddDrawingEvent
        /// calls back into this form, so it must exist before the constructor runs.
        /// </summary>
        internal EProject project=new EProject();
        private FileCatalog FileCatalog;//目录
        private PropertyGrid PropertyGrid;//属性
        private string savePath="";
        public string title = "E筋板平剖面";//软件标题
        private CADForm JC_Form;//几何窗体

        private bool isColorComboBox_SelectedIndexChanged;//选择了颜色下拉菜单

        public Type Si;

        string sh = "";
        string[] arr = new string[] { "", "", "", "" };


        /// <summary>
        /// Starts at 3, which the comment names as the perpendicular-bisector mode.
        /// </summary>
        int stat = 3;  //默认为中垂线
        private int num = 0;//壳板的个数

        BasePlate.serv.EJService ser = new BasePlate.serv.EJService();

        int left = 200;//窗体离左边的距离

        private static Thread myThread;
        private static string localPath;
        private static string fileName;
        private bool beginMove;
        private int currentXPosition;
        private int currentYPosition;

        /// <summary>
        /// The order matters: the catalog and property panel are wired first, and LoadAssem and the
        /// SnowAttribute handlers are set before Loaddll, so plugin controls built and startup
        /// methods run inside Loaddll already find them in place.
        /// </summary>
        public EForm()
        {
            InitializeComponent();

            // Uses this application's own version unless Xiao_RATool.exe sits beside it, in which
            // case that file's version goes into the title.
            string ver = Application.ProductVersion;//当前版本
            string ss = Application.StartupPath + "\\Xiao_RATool.exe";
            if (File.Exists(ss))
            {
                ver = System.Diagnostics.FileVersionInfo.GetVersionInfo(ss).FileVersion;
            }
            title = "E筋钢纹板墙平面图设计系统 " + ver;

            ribbonTab_jsb.Visible  = false;

            this.ribbonButton51.Enabled = false;//批量标注
            this.ribbonButton53.Enabled = false;//引注合并
            this.ribbonButton12.Enabled = false;//尺寸尺寸批注上移

            this.Text = title;

            // Maximizing is limited to the primary screen's working area, so the taskbar stays
            // visible.
            MaximizedBounds = Screen.PrimaryScreen.WorkingArea;//让窗体最大化时不能盖住任务行
            
            EntityPropertyControl EntityPropertyControl = new EntityPropertyControl();//实体属性
            PropertyGrid = EntityPropertyControl.PropertyGrid;
            this.PanelItem图形属性.AddControl(EntityPropertyControl);
            
            // The catalog gets the MDI host and the same PropertyGrid shown in the properties
            // panel, and new drawings from it go to project.AddDrawing.
            FileCatalog = new FileCatalog(eFormMDI1, EntityPropertyControl.PropertyGrid);//图纸目录
            FileCatalog.AddDrawing = new Action<string, List<Entity>>(project.AddDrawing);//添加绘图
            this.PanelItem目录.AddControl(FileCatalog);
            
            project.AddDrawingEvent += new AddDrawingEvent(AddDrawing);
            
            LoadAssem();//加载程序集 //当前程序文件夹下所有dll文件
            
            // Static hooks on the attribute class, so code in any loaded assembly can run commands
            // or add entities through this form.
            SnowAttribute.Command = Command;
            SnowAttribute.CreatorEntity = CreatorEntity;//添加绘图
            
            Loaddll();//加载dll文件之前，先加载程序集
            pushPanel1.Items.AddItemControl(new FreeDrawControl(), "钢筋放样", true, null);

            // A stored value of zero or less leaves SnowDraw's default selection box size; only
            // positive values replace it. The snap box on the following lines works the same way.
            int box = (int)Utility.Option["用户设置", "SELEBOX"];//选择框大小
            if (box > 0)
            {
                SnowDraw.SELEBOX = box;
            }
            int cross = (int)Utility.Option["用户设置", "CROSSBOX"];//捕捉框
            if (cross > 0)
            {
                SnowDraw.CROSSBOX = cross;
            }

            // The cross-hair colour is used as stored, with no check.
            SnowDraw.CURSORCOLOR = (System.Drawing.Color)Utility.Option["用户设置", "CURSORCOLOR"];//十字线颜色
            pushPanel1.Items.AddItemControl(new WallGrapControl(), "墙钢筋图", false, null);
        }
        #endregion

        #region -- *窗体加载 EForm_Load* --
        /// <summary>
        /// argv[0] is the executable path, so argv[1] is the first real argument, such as a file
        /// path given when the program is launched with a document.
        /// </summary>
        private void EForm_Load(object sender, EventArgs e)
        {
            string f = Settings.Default.c;
            this.AddPathMenuItem();//增加路径菜单
            string[] argv = Environment.GetCommandLineArgs();
            if (argv.Length > 1)
            {
                myOpenFile(argv[1]);
            }
            // The auto-save minutes are made positive and capped at 60, and 0 means 10 minutes.
            // For example, a stored -5 becomes 5 and gives 300000 ms, a stored 90 becomes 60 and
            // gives 3600000 ms, and 0 gives 600000 ms.
            int AutoSave = (int)Utility.Option["图形选项", "自动保存时间"];
            AutoSave = Math.Abs(AutoSave);
            if (AutoSave > 60) AutoSave = 60;
            timer1.Interval = (AutoSave == 0 ? 10 : AutoSave) * 60000;//默认间隔10分钟
            if (timer1.Interval > 50000)
            {
                timer1.Start();//自动保存
            }
            // The saved splitter width is applied only if it lies strictly between 100 and 500
            // pixels; otherwise the designer value stays. The closing handler uses the same range
            // when it stores the width.
            int distance = Settings.Default.distance;
            if (distance > 100 && distance < 500)
            {
                this.splitContainer1.SplitterDistance = distance; ;//设置左右窗体距离
            } 
            this.SetPanel2();
            // Any exception from setting up file associations is swallowed, so the window still
            // finishes loading.
            try
            {
                FileRelation();//文件关联
            }
            catch { 
                    
            }
            
        }
        #endregion

        #region -- *关闭窗体 -- *

        /// <summary>
        /// Options and settings are saved before the save prompt, so they persist even when the
        /// user cancels. The prompt appears only when the project holds at least one drawing.
        /// </summary>
        private void EForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            Utility.Option.Save();
            int distance = this.splitContainer1.SplitterDistance;//记住距离
            if (distance > 100 && distance < 500)
            {
                Settings.Default.distance = distance;
            }
            Settings.Default.Save();
            if (project.DrawingS.Count != 0)
            {
                DialogResult dr = MessageBox.Show("请问保存当前文件吗?", "提示", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                if (dr == DialogResult.Cancel)
                {
                    // Cancel keeps the window open through e.Cancel; the null check lets the
                    // handler also be called directly with no event arguments.
                    if (null != e)
                    {
                        e.Cancel = true;
                    }
                    return;
                }
                if (dr == DialogResult.Yes)
                {
                    SaveFile();
                }
            }
            // Ends the whole process with code 0 rather than just closing the form, so no other
            // window or thread keeps it running.
            Environment.Exit(0);
        }
        #endregion

        #region -- *加载dll文件 Loaddll* --
        //加载dll文件
        private void Loaddll()
        {
            // The list is read only if a directory named path.txt exists under the startup folder
            // and holds Snow列表.txt; if either is missing, no plugins load and nothing is reported.
            string pth = Application.StartupPath + "\\path.txt";
            if (!Directory.Exists(pth))
                return;
            pth += "\\Snow列表.txt"; 
            if (!File.Exists(pth))
                return;
            using (StreamReader sr = new StreamReader(pth, System.Text.Encoding.GetEncoding("gb2312")))
            {
                while (!sr.EndOfStream)
                {
                    // Each line is trimmed and every '*' becomes the startup folder, so a line
                    // "*\Tools.dll" points at Tools.dll next to the executable. Blank lines and
                    // lines starting with '#' are skipped.
                    string s = sr.ReadLine().Trim().Replace("*", Application.StartupPath);
                    if ("" == s || s.StartsWith("#"))
                        continue;
                    Loaddll(s);
                }
            }
        }

        /// <summary>
        /// A path that does not exist is skipped quietly. A loaded assembly is added to
        /// Utility.AssemblyS before its types are scanned.
        /// </summary>
        private void Loaddll(string pth)
        {
            if (!File.Exists(pth))
                return;
            Assembly asmy = Assembly.LoadFile(pth);
            if (null == asmy)
                return;
            Utility.AssemblyS.Add(asmy);

            Type[] ts = asmy.GetExportedTypes();
            foreach (var t in ts)
            {
                // Only types whose direct base class is UserControl are treated as controls. If
                // such a type has no SnowAttribute, nothing is done with it, and its LoadingEvent
                // methods are not run.
                if (t.BaseType == typeof(UserControl))
                {
                    Object[] obj = t.GetCustomAttributes(typeof(SnowAttribute), false);
                    if (null != obj && obj.Length > 0)
                    {
                        // Failures while building one control, loading its image or running its
                        // startup methods are swallowed, so one faulty control does not stop the
                        // others from loading.
                        try
                        {
                            UserControl user = (UserControl)Activator.CreateInstance(t);
                            string ConName = ((SnowAttribute)obj[0]).ControlName;
                            System.Drawing.Image im = GetDllImage(user.GetType(), ((SnowAttribute)obj[0]).ImageName);
                            // Only controls whose attribute names "LeftPanel" go into the left
                            // panel, and that name is used as the panel caption. Other marked
                            // controls are still created and their startup methods still run.
                            if (ConName == "LeftPanel")
                            {
                                //添加dll文件下属性左边所有东西 左边实体中添加的功能区
                                pushPanel1.Items.AddItemControl(user, ((SnowAttribute)obj[0]).ControlName, false, im);
                            } 
                            this.LoadingEvent(t, user); 
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else
                {
                    // Types that are not UserControl subclasses have their startup methods run
                    // without a ready instance. Exceptions here are not caught in this method and
                    // propagate out of Loaddll.
                    this.LoadingEvent(t, null); 
                }
            }
        }
        #endregion

        #region -- *加载事件 LoadingEvent* --
        //window窗体加载时执行 有方法名上标LoadingEvent的方法
        private void LoadingEvent(Type t, object cobj)
        {

            MethodInfo[] Ms = t.GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static);
            if (Ms.Length > 0)
            {
                foreach (MethodInfo M in Ms)
                {
                    // Virtual methods are skipped even when they carry the attribute.
                    if (M.IsConstructor || M.IsVirtual)
                        continue;
                    Object[] method = M.GetCustomAttributes(typeof(LoadingEvent), false);
                    if (method.Length > 0)
                    {
                        if (M.IsStatic)
                        {
                            M.Invoke(null, new object[] { this });
                        }
                        else
                        {
                            // One instance is created on demand with the type's parameterless
                            // constructor and reused for the type's later instance methods. For a
                            // control, the instance already shown in the panel is used.
                            if (null == cobj)
                            {
                                cobj = Activator.CreateInstance(t);
                            }
                            M.Invoke(cobj, new object[] { this });
                        }
                    }
                }
            }
        }
        #endregion

        #region -- *获取dll文件中的图片资源 GetDllImage* --
        /// <summary>
        /// Looks up the image in the plugin's own resources, whose base name is "&lt;assembly
        /// name&gt;.Properties.Resources". A blank name returns null, and so does a resource
        /// missing for the current UI culture.
        /// </summary>
        private System.Drawing.Image GetDllImage(Type ty, string n)
        {
            if (string.IsNullOrWhiteSpace(n))
                return null;
            String sa = ty.Assembly.GetName().Name + ".Properties.Resources";
            System.Resources.ResourceManager tem = new System.Resources.ResourceManager(sa, ty.Assembly);
            if (null == tem)
                return null;
            Object m = tem.GetObject(n, null);
            // A resource that exists but is not a Bitmap throws InvalidCastException here, which
            // Loaddll's try block catches.
            return (System.Drawing.Bitmap)m;
        }
        #endregion

        #region -- *控件* --
        /// <summary>
        /// Controls created by the form designer. The constructor hides ribbonTab_jsb and disables
        /// ribbonButton51 (batch labelling), ribbonButton53 (callout merge) and ribbonButton12
        /// (move dimension notes up).
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Ribbon ribbon1;
        private RibbonTab ribbonTab_start;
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
        private RibbonTab ribbonTab_jsb;
        /// <summary>
        /// Its SplitterDistance is restored on load and stored on closing, but only within the 100
        /// to 500 range.
        /// </summary>
        private SplitContainer splitContainer1;
        /// <summary>
        /// Left panel that holds the freehand, wall-rebar and "LeftPanel" plugin controls, each
        /// added as an item with a caption and an optional image.
        /// </summary>
        private EControls.CollapsiblePanel pushPanel1;
        /// <summary>
        /// Host for the drawing catalog, and the next field hosts the entity property control; both
        /// are filled in the constructor.
        /// </summary>
        private EControls.PanelTerm PanelItem目录;
        private EControls.PanelTerm PanelItem图形属性;
        private StatusStrip statusStrip1;
        private RibbonPanel ribbonPanel4;
        private RibbonButton Button_3d;
        private RibbonButton Button_3d_all;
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
        /// MDI host passed to FileCatalog, which opens drawings in it.
        /// </summary>
        private EControls.EFormMDI eFormMDI1;
        private RibbonButton Button_OpenDWG;
        private RibbonButton Button_SaveAsDwg;
        /// <summary>
        /// Auto-save timer; its interval is set in EForm_Load from the stored minutes, between 1
        /// and 60 minutes.
        /// </summary>
        private System.Windows.Forms.Timer timer1;
        private RibbonButton Button_toCAD;
        private RibbonSeparator ribbonSeparator6;
        private RibbonButton Button_search;
        private ToolStripStatusLabel toolStripLabel_fold;
        private ColorDialog colorDialog1;
        private RibbonTab ribbonTab_qt;
        private RibbonPanel ribbonPanel21;
        private RibbonButton Button_help;
        private RibbonButton Button_video;
        private RibbonButton Button_xiaoE;
        private RibbonButton Button_about;
        private RibbonPanel ribbonPanel22;
        private RibbonButton ribbonButton48;
        private RibbonButton ribbonButton49;
        private RibbonButton ribbonButton50;
        private RibbonButton ribbonButton51;
        private RibbonButton ribbonButton52;
        private RibbonButton ribbonButton53;
        private RibbonSeparator ribbonSeparator9;
        private RibbonButton Button_saveSetting;
        private RibbonSeparator ribbonSeparator10;
        private Panel panel1;
        private Panel panel2;
        private PictureBox pictureBox_min;
        private PictureBox pictureBox_max;
        private PictureBox pictureBox_redo;
        private PictureBox pictureBox_undo;
        private PictureBox pictureBox_save;
        private PictureBox pictureBox_close;
        private Label label1;
        private RibbonTab ribbonTab_zyh;
        private RibbonPanel ribbonPanel3;
        private RibbonPanel ribbonPanel5;
        private RibbonPanel ribbonPanel6;
        private RibbonPanel ribbonPanel7;
        private RibbonPanel ribbonPanel8;
        private RibbonPanel ribbonPanel9;
        private RibbonTextBox ribbonTextBox1;
        private RibbonTextBox ribbonTextBox2;
        private RibbonSeparator ribbonSeparator3;
        private RibbonButton ribbonButton1;
        private RibbonButton ribbonButton2;
        private RibbonLabel ribbonLabel1;
        private RibbonLabel ribbonLabel2;
        private RibbonSeparator ribbonSeparator4;
        private RibbonTextBox ribbonTextBox3;
        private RibbonTextBox ribbonTextBox4;
        private RibbonTextBox ribbonTextBox5;
        private RibbonTextBox ribbonTextBox6;
        private RibbonTextBox ribbonTextBox7;
        private RibbonTextBox ribbonTextBox8;
        private RibbonSeparator ribbonSeparator7;
        private RibbonTextBox ribbonTextBox9;
        private RibbonButton ribbonButton3;
        private RibbonButton ribbonButton4;
        private RibbonButton ribbonButton5;
        private RibbonTab ribbonTab_fb;
        private RibbonPanel ribbonPanel10;
        private RibbonPanel ribbonPanel11;
        private RibbonPanel ribbonPanel12;
        private RibbonButton ribbonButton6;
        private RibbonSeparator ribbonSeparator8;
        private RibbonTextBox ribbonTextBox10;
        private RibbonTextBox ribbonTextBox11;
        private RibbonSeparator ribbonSeparator11;
        private RibbonTextBox ribbonTextBox12;
        private RibbonTextBox ribbonTextBox13;
        private RibbonSeparator ribbonSeparator12;
        private RibbonButton ribbonButton7;
        private RibbonComboBox ribbonComboBox1;
        private RibbonCheckBox ribbonCheckBox1;
        private RibbonSeparator ribbonSeparator13;
        private RibbonTextBox ribbonTextBox14;
        private RibbonTextBox ribbonTextBox15;
        private RibbonSeparator ribbonSeparator14;
        private RibbonButton ribbonButton8;
        private RibbonPanel ribbonPanel15;
        private RibbonPanel ribbonPanel16;
        private RibbonPanel ribbonPanel17;
        private RibbonButton ribbonButton9;
        private RibbonButton ribbonButton10;
        private RibbonTextBox ribbonTextBox16;
        private RibbonTextBox ribbonTextBox17;
        private RibbonSeparator ribbonSeparator15;
        private RibbonTextBox ribbonTextBox18;
        private RibbonButton ribbonButton11;
        private RibbonTextBox ribbonTextBox19;
        private RibbonTextBox ribbonTextBox20;
        private RibbonSeparator ribbonSeparator16;
        private RibbonTextBox ribbonTextBox21;
        private RibbonTextBox ribbonTextBox22;
        private RibbonSeparator ribbonSeparator17;
        private RibbonTextBox ribbonTextBox23;
        private RibbonButton ribbonButton12;
        private RibbonTab ribbonTab_l;
        private RibbonTab ribbonTab_q;
        private RibbonTab ribbonTab_b;
        private RibbonPanel ribbonPanel18;
        private RibbonPanel ribbonPanel19;
        private RibbonPanel ribbonPanel20;
        private RibbonPanel ribbonPanel23;
        private RibbonTextBox ribbonTextBox24;
        private RibbonTextBox ribbonTextBox25;
        private RibbonSeparator ribbonSeparator18;
        private RibbonTextBox ribbonTextBox26;
        private RibbonTextBox ribbonTextBox27;
        private RibbonTextBox ribbonTextBox29;
        private RibbonComboBox ribbonComboBox2;
        private RibbonButton ribbonButton13;
        private RibbonButton ribbonButton14;
        private RibbonPanel ribbonPanel24;
        private RibbonTextBox ribbonTextBox28;
        private RibbonTextBox ribbonTextBox30;
        private RibbonSeparator ribbonSeparator19;
        private RibbonLabel ribbonLabel3;
        private RibbonButton ribbonButton15;
        private RibbonSeparator ribbonSeparator20;
        private RibbonButton ribbonButton16;
        private RibbonButton ribbonButton17;
        private RibbonTextBox ribbonTextBox31;
        private RibbonTextBox ribbonTextBox32;
        private RibbonTextBox ribbonTextBox33;
        private RibbonTextBox ribbonTextBox34;
        private RibbonSeparator ribbonSeparator21;
        private RibbonTextBox ribbonTextBox35;
        private RibbonSeparator ribbonSeparator22;
        private RibbonTextBox ribbonTextBox36;
        private RibbonComboBox ribbonComboBox3;
        private RibbonComboBox ribbonComboBox4;
        private RibbonSeparator ribbonSeparator24;
        private RibbonButton ribbonButton18;
        private RibbonButton ribbonButton19;
        private RibbonButton ribbonButton20;
        private RibbonButton ribbonButton21;
        private RibbonButton ribbonButton22;
        private RibbonLabel ribbonLabel4;
        private RibbonTextBox ribbonTextBox40;
        private RibbonSeparator ribbonSeparator25;
        private RibbonButton ribbonButton23;
        private RibbonButton ribbonButton24;
        private RibbonButton ribbonButton25;
        private RibbonLabel ribbonLabel5;
        private RibbonButton ribbonButton26;
        private RibbonSeparator ribbonSeparator26;
        private RibbonSeparator ribbonSeparator23;
        private RibbonSeparator ribbonSeparator27;
        private RibbonButton ribbonButton27;
        private RibbonPanel ribbonPanel25;
        private RibbonPanel ribbonPanel26;
        private RibbonTextBox ribbonTextBox37;
        private RibbonTextBox ribbonTextBox38;
        private RibbonSeparator ribbonSeparator28;
        private RibbonTextBox ribbonTextBox39;
        private RibbonTextBox ribbonTextBox41;
        private RibbonSeparator ribbonSeparator29;
        private RibbonTextBox ribbonTextBox42;
        private RibbonTextBox ribbonTextBox43;
        private RibbonSeparator ribbonSeparator30;
        private RibbonTextBox ribbonTextBox44;
        private RibbonComboBox ribbonComboBox5;
        private RibbonButton ribbonButton28;
        private RibbonButton ribbonButton37;
        private RibbonSeparator ribbonSeparator31;
        private RibbonButton ribbonButton39;
        private RibbonButton ribbonButton40;
        private RibbonButton ribbonButton41;
        private RibbonTextBox ribbonTextBox45;
        private RibbonTextBox ribbonTextBox46;
        private RibbonSeparator ribbonSeparator32;
        private RibbonTextBox ribbonTextBox47;
        private RibbonTextBox ribbonTextBox48;
        private RibbonSeparator ribbonSeparator33;
        private RibbonButton ribbonButton42;
        private RibbonPanel ribbonPanel27;
        private RibbonButton ribbonButton43;
        private RibbonTab ribbonTab_xg;
        private RibbonPanel ribbonPanel28;
        private RibbonTextBox ribbonTextBox49;
        private RibbonTextBox ribbonTextBox50;
        private RibbonSeparator ribbonSeparator34;
        private RibbonTextBox ribbonTextBox52;
        private RibbonSeparator ribbonSeparator35;
        private RibbonButton ribbonButton44;
        private RibbonPanel ribbonPanel29;
        private RibbonButton ribbonButton45;
        private RibbonButton ribbonButton46;
        private RibbonButton ribbonButton47;
        private RibbonComboBox ribbonComboBox6;
        private RibbonButton ribbonButton54;
        private RibbonButton ribbonButton55;
        private RibbonButton ribbonButton56;
        #endregion

    }
}
