using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using EControls;
namespace BasePlate
{
    public partial class EForm : Form
    {
        /// <summary>
        /// Builds every control with layout suspended, resuming once all properties are set.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EForm));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.pushPanel1 = new EControls.CollapsiblePanel();
            this.PanelItem目录 = new EControls.PanelTerm();
            this.PanelItem图形属性 = new EControls.PanelTerm();
            this.eFormMDI1 = new EControls.EFormMDI();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripLabel_fold = new System.Windows.Forms.ToolStripStatusLabel();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.colorDialog1 = new System.Windows.Forms.ColorDialog();
            this.ribbon1 = new System.Windows.Forms.Ribbon();
            this.ribbonTab_start = new System.Windows.Forms.RibbonTab();
            this.ribbonPanel1 = new System.Windows.Forms.RibbonPanel();
            this.Button_OpenFile = new System.Windows.Forms.RibbonButton();
            this.Button_search = new System.Windows.Forms.RibbonButton();
            this.Button_SaveFile = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator6 = new System.Windows.Forms.RibbonSeparator();
            this.Button_OpenDWG = new System.Windows.Forms.RibbonButton();
            this.Button_SaveAsDwg = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel2 = new System.Windows.Forms.RibbonPanel();
            this.Button_undo = new System.Windows.Forms.RibbonButton();
            this.Button_redo = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator1 = new System.Windows.Forms.RibbonSeparator();
            this.Button_copy = new System.Windows.Forms.RibbonButton();
            this.Button_paste = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator2 = new System.Windows.Forms.RibbonSeparator();
            this.Button_print = new System.Windows.Forms.RibbonButton();
            this.Button_toCAD = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel4 = new System.Windows.Forms.RibbonPanel();
            this.Button_3d = new System.Windows.Forms.RibbonButton();
            this.Button_3d_all = new System.Windows.Forms.RibbonButton();
            this.ribbonTab_l = new System.Windows.Forms.RibbonTab();
            this.ribbonTab_b = new System.Windows.Forms.RibbonTab();
            this.ribbonPanel18 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox24 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox25 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator18 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox26 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox27 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonPanel19 = new System.Windows.Forms.RibbonPanel();
            this.ribbonComboBox2 = new System.Windows.Forms.RibbonComboBox();
            this.ribbonButton13 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton14 = new System.Windows.Forms.RibbonButton();
            this.ribbonTextBox29 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonPanel20 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox28 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox30 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator19 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonLabel3 = new System.Windows.Forms.RibbonLabel();
            this.ribbonButton15 = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator20 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton16 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton17 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel23 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox31 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox32 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator27 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton27 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel24 = new System.Windows.Forms.RibbonPanel();
            this.ribbonComboBox3 = new System.Windows.Forms.RibbonComboBox();
            this.ribbonButton18 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton19 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton20 = new System.Windows.Forms.RibbonButton();
            this.ribbonComboBox4 = new System.Windows.Forms.RibbonComboBox();
            this.ribbonButton21 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton22 = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator24 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox33 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox34 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator21 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox35 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox36 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator22 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonLabel4 = new System.Windows.Forms.RibbonLabel();
            this.ribbonTextBox40 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator25 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonLabel5 = new System.Windows.Forms.RibbonLabel();
            this.ribbonButton26 = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator26 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton23 = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator23 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton24 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton25 = new System.Windows.Forms.RibbonButton();
            this.ribbonTab_q = new System.Windows.Forms.RibbonTab();
            this.ribbonPanel25 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox37 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox38 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator28 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox39 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox41 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator29 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox42 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox43 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator30 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox44 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonComboBox5 = new System.Windows.Forms.RibbonComboBox();
            this.ribbonButton28 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton37 = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator31 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton39 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton40 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton41 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel26 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox45 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox46 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator32 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox47 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox48 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator33 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton42 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel27 = new System.Windows.Forms.RibbonPanel();
            this.ribbonButton43 = new System.Windows.Forms.RibbonButton();
            this.ribbonTab_fb = new System.Windows.Forms.RibbonTab();
            this.ribbonPanel10 = new System.Windows.Forms.RibbonPanel();
            this.ribbonButton6 = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator8 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox10 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox11 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator11 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox12 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox13 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator12 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton7 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel11 = new System.Windows.Forms.RibbonPanel();
            this.ribbonPanel12 = new System.Windows.Forms.RibbonPanel();
            this.ribbonComboBox1 = new System.Windows.Forms.RibbonComboBox();
            this.ribbonCheckBox1 = new System.Windows.Forms.RibbonCheckBox();
            this.ribbonSeparator13 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox14 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox15 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator14 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton8 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel15 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox16 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox17 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator15 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox18 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonButton11 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel16 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox19 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox20 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator16 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox21 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox22 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator17 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox23 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonButton12 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel17 = new System.Windows.Forms.RibbonPanel();
            this.ribbonButton9 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton10 = new System.Windows.Forms.RibbonButton();
            this.ribbonTab_zyh = new System.Windows.Forms.RibbonTab();
            this.ribbonPanel3 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox1 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox2 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator3 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonLabel1 = new System.Windows.Forms.RibbonLabel();
            this.ribbonLabel2 = new System.Windows.Forms.RibbonLabel();
            this.ribbonSeparator4 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton1 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton2 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel5 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox3 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox4 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonPanel6 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox5 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonPanel7 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox6 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator7 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonTextBox7 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox8 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonPanel8 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox9 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonPanel9 = new System.Windows.Forms.RibbonPanel();
            this.ribbonButton3 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton4 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton5 = new System.Windows.Forms.RibbonButton();
            this.ribbonTab_xg = new System.Windows.Forms.RibbonTab();
            this.ribbonPanel28 = new System.Windows.Forms.RibbonPanel();
            this.ribbonTextBox49 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonTextBox50 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator34 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonComboBox6 = new System.Windows.Forms.RibbonComboBox();
            this.ribbonButton54 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton55 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton56 = new System.Windows.Forms.RibbonButton();
            this.ribbonTextBox52 = new System.Windows.Forms.RibbonTextBox();
            this.ribbonSeparator35 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton44 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel29 = new System.Windows.Forms.RibbonPanel();
            this.ribbonButton45 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton46 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton47 = new System.Windows.Forms.RibbonButton();
            this.ribbonTab_jsb = new System.Windows.Forms.RibbonTab();
            this.ribbonPanel22 = new System.Windows.Forms.RibbonPanel();
            this.ribbonButton51 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton52 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton53 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel13 = new System.Windows.Forms.RibbonPanel();
            this.ribbonButton29 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton30 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton31 = new System.Windows.Forms.RibbonButton();
            this.ribbonPanel14 = new System.Windows.Forms.RibbonPanel();
            this.ribbonButton34 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton32 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton33 = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator5 = new System.Windows.Forms.RibbonSeparator();
            this.ribbonButton35 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton36 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton38 = new System.Windows.Forms.RibbonButton();
            this.ribbonTab_qt = new System.Windows.Forms.RibbonTab();
            this.ribbonPanel21 = new System.Windows.Forms.RibbonPanel();
            this.Button_saveSetting = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator10 = new System.Windows.Forms.RibbonSeparator();
            this.Button_help = new System.Windows.Forms.RibbonButton();
            this.Button_xiaoE = new System.Windows.Forms.RibbonButton();
            this.Button_video = new System.Windows.Forms.RibbonButton();
            this.Button_about = new System.Windows.Forms.RibbonButton();
            this.ribbonButton48 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton49 = new System.Windows.Forms.RibbonButton();
            this.ribbonButton50 = new System.Windows.Forms.RibbonButton();
            this.ribbonSeparator9 = new System.Windows.Forms.RibbonSeparator();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.pictureBox_min = new System.Windows.Forms.PictureBox();
            this.pictureBox_max = new System.Windows.Forms.PictureBox();
            this.pictureBox_redo = new System.Windows.Forms.PictureBox();
            this.pictureBox_undo = new System.Windows.Forms.PictureBox();
            this.pictureBox_save = new System.Windows.Forms.PictureBox();
            this.pictureBox_close = new System.Windows.Forms.PictureBox();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pushPanel1)).BeginInit();
            this.pushPanel1.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_min)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_max)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_redo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_undo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_save)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_close)).BeginInit();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 107);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.pushPanel1);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.eFormMDI1);
            this.splitContainer1.Size = new System.Drawing.Size(1253, 527);
            this.splitContainer1.SplitterDistance = 195;
            this.splitContainer1.TabIndex = 1;
            // 
            // pushPanel1
            // 
            this.pushPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pushPanel1.Items.AddRange(new EControls.PanelTerm[] {
            this.PanelItem目录,
            this.PanelItem图形属性});
            this.pushPanel1.Location = new System.Drawing.Point(0, 0);
            this.pushPanel1.Name = "pushPanel1";
            this.pushPanel1.Size = new System.Drawing.Size(195, 527);
            this.pushPanel1.TabIndex = 0;
            // 
            // PanelItem目录
            // 
            this.PanelItem目录.CaptionFont = new System.Drawing.Font("楷体", 9F);
            this.PanelItem目录.ImageA = ((System.Drawing.Image)(resources.GetObject("PanelItem目录.ImageA")));
            this.PanelItem目录.Name = "PanelItem目录";
            this.PanelItem目录.PanelHeight = 180;
            this.PanelItem目录.Text = "目录";
            this.PanelItem目录.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // PanelItem图形属性
            // 
            this.PanelItem图形属性.CaptionFont = new System.Drawing.Font("楷体", 9F);
            this.PanelItem图形属性.ImageA = ((System.Drawing.Image)(resources.GetObject("PanelItem图形属性.ImageA")));
            this.PanelItem图形属性.Name = "PanelItem图形属性";
            this.PanelItem图形属性.PanelHeight = 150;
            this.PanelItem图形属性.Text = "图形属性";
            this.PanelItem图形属性.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // eFormMDI1
            // 
            this.eFormMDI1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.eFormMDI1.Location = new System.Drawing.Point(0, 0);
            this.eFormMDI1.Name = "eFormMDI1";
            this.eFormMDI1.Size = new System.Drawing.Size(1054, 527);
            this.eFormMDI1.TabIndex = 0;
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripLabel_fold});
            this.statusStrip1.Location = new System.Drawing.Point(0, 610);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(1253, 24);
            this.statusStrip1.TabIndex = 2;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // toolStripLabel_fold
            // 
            this.toolStripLabel_fold.ForeColor = System.Drawing.Color.Gray;
            this.toolStripLabel_fold.Image = global::BasePlate.Properties.Resources.left;
            this.toolStripLabel_fold.Margin = new System.Windows.Forms.Padding(5, 3, 0, 2);
            this.toolStripLabel_fold.Name = "toolStripLabel_fold";
            this.toolStripLabel_fold.Size = new System.Drawing.Size(51, 19);
            this.toolStripLabel_fold.Text = "目录";
            this.toolStripLabel_fold.Click += new System.EventHandler(this.toolStripLabel_fold_Click);
            // 
            // timer1
            // 
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // ribbon1
            // 
            this.ribbon1.CaptionBarVisible = false;
            this.ribbon1.Font = new System.Drawing.Font("楷体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ribbon1.Location = new System.Drawing.Point(0, 0);
            this.ribbon1.Minimized = false;
            this.ribbon1.Name = "ribbon1";
            this.ribbon1.OrbDropDown.BorderRoundness = 8;
            this.ribbon1.OrbDropDown.Location = new System.Drawing.Point(0, 0);
            this.ribbon1.OrbDropDown.Name = "";
            this.ribbon1.OrbDropDown.Size = new System.Drawing.Size(527, 72);
            this.ribbon1.OrbDropDown.TabIndex = 0;
            this.ribbon1.OrbImage = null;
            this.ribbon1.OrbStyle = System.Windows.Forms.RibbonOrbStyle.Office_2010;
            this.ribbon1.OrbVisible = false;
            this.ribbon1.QuickAcessToolbar.Text = null;
            this.ribbon1.Size = new System.Drawing.Size(1253, 107);
            this.ribbon1.TabIndex = 0;
            this.ribbon1.Tabs.Add(this.ribbonTab_start);
            this.ribbon1.Tabs.Add(this.ribbonTab_l);
            this.ribbon1.Tabs.Add(this.ribbonTab_b);
            this.ribbon1.Tabs.Add(this.ribbonTab_q);
            this.ribbon1.Tabs.Add(this.ribbonTab_fb);
            this.ribbon1.Tabs.Add(this.ribbonTab_zyh);
            this.ribbon1.Tabs.Add(this.ribbonTab_xg);
            this.ribbon1.Tabs.Add(this.ribbonTab_jsb);
            this.ribbon1.Tabs.Add(this.ribbonTab_qt);
            this.ribbon1.TabsMargin = new System.Windows.Forms.Padding(12, 2, 20, 0);
            this.ribbon1.Text = "常用";
            // 
            // ribbonTab_start
            // 
            this.ribbonTab_start.Panels.Add(this.ribbonPanel1);
            this.ribbonTab_start.Panels.Add(this.ribbonPanel2);
            this.ribbonTab_start.Panels.Add(this.ribbonPanel4);
            this.ribbonTab_start.Text = "常用";
            // 
            // ribbonPanel1
            // 
            this.ribbonPanel1.Color = System.Drawing.Color.Empty;
            this.ribbonPanel1.Items.Add(this.Button_OpenFile);
            this.ribbonPanel1.Items.Add(this.Button_SaveFile);
            this.ribbonPanel1.Items.Add(this.ribbonSeparator6);
            this.ribbonPanel1.Items.Add(this.Button_OpenDWG);
            this.ribbonPanel1.Items.Add(this.Button_SaveAsDwg);
            this.ribbonPanel1.Text = "文件";
            // 
            // Button_OpenFile
            // 
            this.Button_OpenFile.DropDownItems.Add(this.Button_search);
            this.Button_OpenFile.Image = global::BasePlate.Properties.Resources.open;
            this.Button_OpenFile.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_OpenFile.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_OpenFile.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_OpenFile.SmallImage")));
            this.Button_OpenFile.Style = System.Windows.Forms.RibbonButtonStyle.SplitDropDown;
            this.Button_OpenFile.Text = "打开文件";
            this.Button_OpenFile.Click += new System.EventHandler(this.Button_OpenFile_Click);
            // 
            // Button_search
            // 
            this.Button_search.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left;
            this.Button_search.Image = ((System.Drawing.Image)(resources.GetObject("Button_search.Image")));
            this.Button_search.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_search.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_search.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_search.SmallImage")));
            this.Button_search.Text = "搜索模板";
            this.Button_search.Click += new System.EventHandler(this.Button_search_Click);
            // 
            // Button_SaveFile
            // 
            this.Button_SaveFile.Image = global::BasePlate.Properties.Resources.save1;
            this.Button_SaveFile.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_SaveFile.MinimumSize = new System.Drawing.Size(45, 0);
            this.Button_SaveFile.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_SaveFile.SmallImage")));
            this.Button_SaveFile.Text = "保存文件";
            this.Button_SaveFile.Click += new System.EventHandler(this.Button_SaveFile_Click);
            // 
            // ribbonSeparator6
            // 
            this.ribbonSeparator6.Text = null;
            // 
            // Button_OpenDWG
            // 
            this.Button_OpenDWG.Image = ((System.Drawing.Image)(resources.GetObject("Button_OpenDWG.Image")));
            this.Button_OpenDWG.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_OpenDWG.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.Button_OpenDWG.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_OpenDWG.SmallImage = global::BasePlate.Properties.Resources.cad;
            this.Button_OpenDWG.Text = "打开CAD图";
            this.Button_OpenDWG.Click += new System.EventHandler(this.Button_OpenDWG_Click);
            // 
            // Button_SaveAsDwg
            // 
            this.Button_SaveAsDwg.Image = ((System.Drawing.Image)(resources.GetObject("Button_SaveAsDwg.Image")));
            this.Button_SaveAsDwg.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_SaveAsDwg.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.Button_SaveAsDwg.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_SaveAsDwg.SmallImage = global::BasePlate.Properties.Resources.cad;
            this.Button_SaveAsDwg.Text = "另存为CAD图";
            this.Button_SaveAsDwg.Click += new System.EventHandler(this.Button_SaveAsDwg_Click);
            // 
            // ribbonPanel2
            // 
            this.ribbonPanel2.Color = System.Drawing.Color.Empty;
            this.ribbonPanel2.Items.Add(this.Button_undo);
            this.ribbonPanel2.Items.Add(this.Button_redo);
            this.ribbonPanel2.Items.Add(this.ribbonSeparator1);
            this.ribbonPanel2.Items.Add(this.Button_copy);
            this.ribbonPanel2.Items.Add(this.Button_paste);
            this.ribbonPanel2.Items.Add(this.ribbonSeparator2);
            this.ribbonPanel2.Items.Add(this.Button_print);
            this.ribbonPanel2.Items.Add(this.Button_toCAD);
            this.ribbonPanel2.Text = "操作";
            // 
            // Button_undo
            // 
            this.Button_undo.Image = global::BasePlate.Properties.Resources.undo;
            this.Button_undo.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_undo.MinimumSize = new System.Drawing.Size(45, 0);
            this.Button_undo.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_undo.SmallImage")));
            this.Button_undo.Text = "撤销";
            this.Button_undo.Click += new System.EventHandler(this.Button_undo_Click);
            // 
            // Button_redo
            // 
            this.Button_redo.Image = global::BasePlate.Properties.Resources.redo;
            this.Button_redo.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_redo.MinimumSize = new System.Drawing.Size(45, 0);
            this.Button_redo.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_redo.SmallImage")));
            this.Button_redo.Text = "恢复";
            this.Button_redo.Click += new System.EventHandler(this.Button_redo_Click);
            // 
            // ribbonSeparator1
            // 
            this.ribbonSeparator1.Text = null;
            // 
            // Button_copy
            // 
            this.Button_copy.Image = global::BasePlate.Properties.Resources.copy;
            this.Button_copy.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_copy.MinimumSize = new System.Drawing.Size(45, 0);
            this.Button_copy.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_copy.SmallImage")));
            this.Button_copy.Text = "复制";
            this.Button_copy.Click += new System.EventHandler(this.Button_copy_Click);
            // 
            // Button_paste
            // 
            this.Button_paste.Image = global::BasePlate.Properties.Resources.paste;
            this.Button_paste.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_paste.MinimumSize = new System.Drawing.Size(45, 0);
            this.Button_paste.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_paste.SmallImage")));
            this.Button_paste.Text = "粘贴";
            this.Button_paste.Click += new System.EventHandler(this.Button_paste_Click);
            // 
            // ribbonSeparator2
            // 
            this.ribbonSeparator2.Text = null;
            // 
            // Button_print
            // 
            this.Button_print.Image = global::BasePlate.Properties.Resources.print1;
            this.Button_print.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_print.MinimumSize = new System.Drawing.Size(45, 0);
            this.Button_print.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_print.SmallImage")));
            this.Button_print.Text = "打印";
            this.Button_print.Click += new System.EventHandler(this.Button_print_Click);
            // 
            // Button_toCAD
            // 
            this.Button_toCAD.Image = ((System.Drawing.Image)(resources.GetObject("Button_toCAD.Image")));
            this.Button_toCAD.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_toCAD.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_toCAD.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_toCAD.SmallImage")));
            this.Button_toCAD.Text = "一键出CAD";
            this.Button_toCAD.Click += new System.EventHandler(this.Button_toCAD_Click);
            // 
            // ribbonPanel4
            // 
            this.ribbonPanel4.Color = System.Drawing.Color.Empty;
            this.ribbonPanel4.Items.Add(this.Button_3d);
            this.ribbonPanel4.Items.Add(this.Button_3d_all);
            this.ribbonPanel4.Text = "三维预览";
            // 
            // Button_3d
            // 
            this.Button_3d.Image = global::BasePlate.Properties.Resources.cubes2;
            this.Button_3d.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_3d.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_3d.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_3d.SmallImage")));
            this.Button_3d.Text = "当前板加固筋";
            // 
            // Button_3d_all
            // 
            this.Button_3d_all.Image = global::BasePlate.Properties.Resources.cubes1;
            this.Button_3d_all.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_3d_all.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_3d_all.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_3d_all.SmallImage")));
            this.Button_3d_all.Text = "所有板加固筋";
            // 
            // ribbonTab_l
            // 
            this.ribbonTab_l.Text = "工程属性";
            // 
            // ribbonTab_b
            // 
            this.ribbonTab_b.Panels.Add(this.ribbonPanel18);
            this.ribbonTab_b.Panels.Add(this.ribbonPanel19);
            this.ribbonTab_b.Panels.Add(this.ribbonPanel20);
            this.ribbonTab_b.Panels.Add(this.ribbonPanel23);
            this.ribbonTab_b.Panels.Add(this.ribbonPanel24);
            this.ribbonTab_b.Text = "编辑";
            // 
            // ribbonPanel18
            // 
            this.ribbonPanel18.Color = System.Drawing.Color.Empty;
            this.ribbonPanel18.Items.Add(this.ribbonTextBox24);
            this.ribbonPanel18.Items.Add(this.ribbonTextBox25);
            this.ribbonPanel18.Items.Add(this.ribbonSeparator18);
            this.ribbonPanel18.Items.Add(this.ribbonTextBox26);
            this.ribbonPanel18.Items.Add(this.ribbonTextBox27);
            this.ribbonPanel18.Text = "修改板标高";
            // 
            // ribbonTextBox24
            // 
            this.ribbonTextBox24.LabelWidth = 45;
            this.ribbonTextBox24.Text = "底标高";
            this.ribbonTextBox24.TextBoxText = "-4.24";
            this.ribbonTextBox24.TextBoxWidth = 70;
            // 
            // ribbonTextBox25
            // 
            this.ribbonTextBox25.LabelWidth = 45;
            this.ribbonTextBox25.Text = "顶标高";
            this.ribbonTextBox25.TextBoxText = "22.71";
            this.ribbonTextBox25.TextBoxWidth = 70;
            // 
            // ribbonSeparator18
            // 
            this.ribbonSeparator18.Text = null;
            // 
            // ribbonTextBox26
            // 
            this.ribbonTextBox26.LabelWidth = 45;
            this.ribbonTextBox26.Text = "宽度(m)";
            this.ribbonTextBox26.TextBoxText = "2.00";
            this.ribbonTextBox26.TextBoxWidth = 30;
            // 
            // ribbonTextBox27
            // 
            this.ribbonTextBox27.LabelWidth = 45;
            this.ribbonTextBox27.Text = "高度(m)";
            this.ribbonTextBox27.TextBoxText = "2.00";
            this.ribbonTextBox27.TextBoxWidth = 30;
            // 
            // ribbonPanel19
            // 
            this.ribbonPanel19.Color = System.Drawing.Color.Empty;
            this.ribbonPanel19.Items.Add(this.ribbonComboBox2);
            this.ribbonPanel19.Items.Add(this.ribbonTextBox29);
            this.ribbonPanel19.Text = "设置缺省板厚";
            // 
            // ribbonComboBox2
            // 
            this.ribbonComboBox2.DropDownItems.Add(this.ribbonButton13);
            this.ribbonComboBox2.DropDownItems.Add(this.ribbonButton14);
            this.ribbonComboBox2.Text = "板厚(mm)";
            this.ribbonComboBox2.TextBoxText = "200";
            this.ribbonComboBox2.TextBoxWidth = 50;
            // 
            // ribbonButton13
            // 
            this.ribbonButton13.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton13.Image")));
            this.ribbonButton13.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton13.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton13.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton13.SmallImage")));
            this.ribbonButton13.Text = "130";
            // 
            // ribbonButton14
            // 
            this.ribbonButton14.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton14.Image")));
            this.ribbonButton14.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton14.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton14.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton14.SmallImage")));
            this.ribbonButton14.Text = "200";
            // 
            // ribbonTextBox29
            // 
            this.ribbonTextBox29.Text = "Z轴偏移(m)";
            this.ribbonTextBox29.TextBoxText = "";
            this.ribbonTextBox29.TextBoxWidth = 50;
            // 
            // ribbonPanel20
            // 
            this.ribbonPanel20.Color = System.Drawing.Color.Empty;
            this.ribbonPanel20.Items.Add(this.ribbonTextBox28);
            this.ribbonPanel20.Items.Add(this.ribbonTextBox30);
            this.ribbonPanel20.Items.Add(this.ribbonSeparator19);
            this.ribbonPanel20.Items.Add(this.ribbonLabel3);
            this.ribbonPanel20.Items.Add(this.ribbonButton15);
            this.ribbonPanel20.Items.Add(this.ribbonSeparator20);
            this.ribbonPanel20.Items.Add(this.ribbonButton16);
            this.ribbonPanel20.Items.Add(this.ribbonButton17);
            this.ribbonPanel20.Text = "调整底筋伸出绑扎长度(mm)";
            // 
            // ribbonTextBox28
            // 
            this.ribbonTextBox28.Text = "顶部纵筋";
            this.ribbonTextBox28.TextBoxText = "39d";
            this.ribbonTextBox28.TextBoxWidth = 55;
            // 
            // ribbonTextBox30
            // 
            this.ribbonTextBox30.Text = "顶部横筋";
            this.ribbonTextBox30.TextBoxText = "39d";
            this.ribbonTextBox30.TextBoxWidth = 55;
            // 
            // ribbonSeparator19
            // 
            this.ribbonSeparator19.Text = null;
            // 
            // ribbonLabel3
            // 
            this.ribbonLabel3.Text = "设置所有底筋伸出长度(mm)";
            // 
            // ribbonButton15
            // 
            this.ribbonButton15.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton15.Image")));
            this.ribbonButton15.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton15.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton15.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton15.SmallImage = global::BasePlate.Properties.Resources.A小;
            this.ribbonButton15.Text = "底纵筋\r\n右\r\n外";
            // 
            // ribbonSeparator20
            // 
            this.ribbonSeparator20.Text = null;
            // 
            // ribbonButton16
            // 
            this.ribbonButton16.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton16.Image")));
            this.ribbonButton16.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton16.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton16.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton16.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton16.SmallImage")));
            this.ribbonButton16.Text = "底横筋\r\n左\r\n内";
            // 
            // ribbonButton17
            // 
            this.ribbonButton17.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton17.Image")));
            this.ribbonButton17.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton17.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton17.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton17.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton17.SmallImage")));
            this.ribbonButton17.Text = "底纵筋\r\n左\r\n外";
            this.ribbonButton17.ToolTip = "设置当前/所有底筋伸出左侧（内侧/外侧）长度，\r\n按右键可设置右侧（内侧/外侧）\r\n";
            // 
            // ribbonPanel23
            // 
            this.ribbonPanel23.Color = System.Drawing.Color.Empty;
            this.ribbonPanel23.Items.Add(this.ribbonTextBox31);
            this.ribbonPanel23.Items.Add(this.ribbonTextBox32);
            this.ribbonPanel23.Items.Add(this.ribbonSeparator27);
            this.ribbonPanel23.Items.Add(this.ribbonButton27);
            this.ribbonPanel23.Text = "转换底筋(mm)";
            // 
            // ribbonTextBox31
            // 
            this.ribbonTextBox31.Text = "小于";
            this.ribbonTextBox31.TextBoxText = "150";
            this.ribbonTextBox31.TextBoxWidth = 35;
            // 
            // ribbonTextBox32
            // 
            this.ribbonTextBox32.Text = "大于";
            this.ribbonTextBox32.TextBoxText = "100";
            this.ribbonTextBox32.TextBoxWidth = 35;
            // 
            // ribbonSeparator27
            // 
            this.ribbonSeparator27.Text = null;
            // 
            // ribbonButton27
            // 
            this.ribbonButton27.Image = global::BasePlate.Properties.Resources.A大;
            this.ribbonButton27.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton27.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton27.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton27.SmallImage")));
            this.ribbonButton27.Text = "小于A一级\r\n大于等于A二级";
            // 
            // ribbonPanel24
            // 
            this.ribbonPanel24.Color = System.Drawing.Color.Empty;
            this.ribbonPanel24.Items.Add(this.ribbonComboBox3);
            this.ribbonPanel24.Items.Add(this.ribbonComboBox4);
            this.ribbonPanel24.Items.Add(this.ribbonSeparator24);
            this.ribbonPanel24.Items.Add(this.ribbonTextBox33);
            this.ribbonPanel24.Items.Add(this.ribbonTextBox34);
            this.ribbonPanel24.Items.Add(this.ribbonSeparator21);
            this.ribbonPanel24.Items.Add(this.ribbonTextBox35);
            this.ribbonPanel24.Items.Add(this.ribbonTextBox36);
            this.ribbonPanel24.Items.Add(this.ribbonSeparator22);
            this.ribbonPanel24.Items.Add(this.ribbonLabel4);
            this.ribbonPanel24.Items.Add(this.ribbonTextBox40);
            this.ribbonPanel24.Items.Add(this.ribbonSeparator25);
            this.ribbonPanel24.Items.Add(this.ribbonLabel5);
            this.ribbonPanel24.Items.Add(this.ribbonButton26);
            this.ribbonPanel24.Items.Add(this.ribbonSeparator26);
            this.ribbonPanel24.Items.Add(this.ribbonButton23);
            this.ribbonPanel24.Items.Add(this.ribbonSeparator23);
            this.ribbonPanel24.Items.Add(this.ribbonButton24);
            this.ribbonPanel24.Items.Add(this.ribbonButton25);
            this.ribbonPanel24.Text = "设置双网板边构件底标高(m)";
            // 
            // ribbonComboBox3
            // 
            this.ribbonComboBox3.DropDownItems.Add(this.ribbonButton18);
            this.ribbonComboBox3.DropDownItems.Add(this.ribbonButton19);
            this.ribbonComboBox3.DropDownItems.Add(this.ribbonButton20);
            this.ribbonComboBox3.Text = "筏板顶标高";
            this.ribbonComboBox3.TextBoxText = "-10.2101";
            this.ribbonComboBox3.TextBoxWidth = 70;
            // 
            // ribbonButton18
            // 
            this.ribbonButton18.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton18.Image")));
            this.ribbonButton18.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton18.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton18.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton18.SmallImage")));
            this.ribbonButton18.Text = "读取筏板顶标高";
            // 
            // ribbonButton19
            // 
            this.ribbonButton19.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton19.Image")));
            this.ribbonButton19.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton19.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton19.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton19.SmallImage")));
            this.ribbonButton19.Text = "读取筏板底标高";
            // 
            // ribbonButton20
            // 
            this.ribbonButton20.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton20.Image")));
            this.ribbonButton20.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton20.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton20.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton20.SmallImage")));
            this.ribbonButton20.Text = "读取筏板厚度";
            // 
            // ribbonComboBox4
            // 
            this.ribbonComboBox4.DropDownItems.Add(this.ribbonButton21);
            this.ribbonComboBox4.DropDownItems.Add(this.ribbonButton22);
            this.ribbonComboBox4.Text = "筏板带顶标高";
            this.ribbonComboBox4.TextBoxText = "-9.8913";
            this.ribbonComboBox4.TextBoxWidth = 70;
            // 
            // ribbonButton21
            // 
            this.ribbonButton21.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton21.Image")));
            this.ribbonButton21.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton21.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton21.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton21.SmallImage")));
            this.ribbonButton21.Text = "读取筏板带顶标高";
            // 
            // ribbonButton22
            // 
            this.ribbonButton22.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton22.Image")));
            this.ribbonButton22.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton22.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton22.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton22.SmallImage")));
            this.ribbonButton22.Text = "读取筏板带底标高";
            // 
            // ribbonSeparator24
            // 
            this.ribbonSeparator24.Text = null;
            // 
            // ribbonTextBox33
            // 
            this.ribbonTextBox33.Text = "挑出";
            this.ribbonTextBox33.TextBoxText = "0.40";
            this.ribbonTextBox33.TextBoxWidth = 40;
            // 
            // ribbonTextBox34
            // 
            this.ribbonTextBox34.Text = "挑入";
            this.ribbonTextBox34.TextBoxText = "0.60";
            this.ribbonTextBox34.TextBoxWidth = 40;
            // 
            // ribbonSeparator21
            // 
            this.ribbonSeparator21.Text = null;
            // 
            // ribbonTextBox35
            // 
            this.ribbonTextBox35.LabelWidth = 45;
            this.ribbonTextBox35.Text = "参数1";
            this.ribbonTextBox35.TextBoxText = "0.5";
            this.ribbonTextBox35.TextBoxWidth = 30;
            // 
            // ribbonTextBox36
            // 
            this.ribbonTextBox36.LabelWidth = 45;
            this.ribbonTextBox36.Text = "参数2";
            this.ribbonTextBox36.TextBoxText = "0.9";
            this.ribbonTextBox36.TextBoxWidth = 30;
            // 
            // ribbonSeparator22
            // 
            this.ribbonSeparator22.Text = null;
            // 
            // ribbonLabel4
            // 
            this.ribbonLabel4.Text = "标高";
            // 
            // ribbonTextBox40
            // 
            this.ribbonTextBox40.Text = "";
            this.ribbonTextBox40.TextBoxText = "-9.8513";
            this.ribbonTextBox40.TextBoxWidth = 50;
            // 
            // ribbonSeparator25
            // 
            this.ribbonSeparator25.Text = null;
            // 
            // ribbonLabel5
            // 
            this.ribbonLabel5.Text = "设置当前/所有";
            // 
            // ribbonButton26
            // 
            this.ribbonButton26.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton26.Image")));
            this.ribbonButton26.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton26.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton26.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton26.SmallImage = global::BasePlate.Properties.Resources.A小;
            this.ribbonButton26.Text = "底标高\r\n左\r\n挑出";
            // 
            // ribbonSeparator26
            // 
            this.ribbonSeparator26.Text = null;
            // 
            // ribbonButton23
            // 
            this.ribbonButton23.Image = global::BasePlate.Properties.Resources.A大;
            this.ribbonButton23.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton23.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton23.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton23.SmallImage")));
            this.ribbonButton23.Text = "设置满足\r\n参数1\r\n参数2";
            // 
            // ribbonSeparator23
            // 
            this.ribbonSeparator23.Text = null;
            // 
            // ribbonButton24
            // 
            this.ribbonButton24.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton24.Image")));
            this.ribbonButton24.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton24.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton24.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton24.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton24.SmallImage")));
            this.ribbonButton24.Text = "筏板带顶\r\n右\r\n挑入";
            // 
            // ribbonButton25
            // 
            this.ribbonButton25.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton25.Image")));
            this.ribbonButton25.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton25.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton25.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton25.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton25.SmallImage")));
            this.ribbonButton25.Text = "筏板带顶\r\n左\r\n挑出";
            // 
            // ribbonTab_q
            // 
            this.ribbonTab_q.Panels.Add(this.ribbonPanel25);
            this.ribbonTab_q.Panels.Add(this.ribbonPanel26);
            this.ribbonTab_q.Panels.Add(this.ribbonPanel27);
            this.ribbonTab_q.Text = "钢筋信息";
            // 
            // ribbonPanel25
            // 
            this.ribbonPanel25.Color = System.Drawing.Color.Empty;
            this.ribbonPanel25.Items.Add(this.ribbonTextBox37);
            this.ribbonPanel25.Items.Add(this.ribbonTextBox38);
            this.ribbonPanel25.Items.Add(this.ribbonSeparator28);
            this.ribbonPanel25.Items.Add(this.ribbonTextBox39);
            this.ribbonPanel25.Items.Add(this.ribbonTextBox41);
            this.ribbonPanel25.Items.Add(this.ribbonSeparator29);
            this.ribbonPanel25.Items.Add(this.ribbonTextBox42);
            this.ribbonPanel25.Items.Add(this.ribbonTextBox43);
            this.ribbonPanel25.Items.Add(this.ribbonSeparator30);
            this.ribbonPanel25.Items.Add(this.ribbonTextBox44);
            this.ribbonPanel25.Items.Add(this.ribbonComboBox5);
            this.ribbonPanel25.Items.Add(this.ribbonSeparator31);
            this.ribbonPanel25.Items.Add(this.ribbonButton39);
            this.ribbonPanel25.Items.Add(this.ribbonButton40);
            this.ribbonPanel25.Items.Add(this.ribbonButton41);
            this.ribbonPanel25.Text = "底筋";
            // 
            // ribbonTextBox37
            // 
            this.ribbonTextBox37.LabelWidth = 44;
            this.ribbonTextBox37.Text = "底纵筋内";
            this.ribbonTextBox37.TextBoxText = "25";
            this.ribbonTextBox37.TextBoxWidth = 60;
            // 
            // ribbonTextBox38
            // 
            this.ribbonTextBox38.LabelWidth = 44;
            this.ribbonTextBox38.Text = "底纵筋外";
            this.ribbonTextBox38.TextBoxText = "25";
            this.ribbonTextBox38.TextBoxWidth = 60;
            // 
            // ribbonSeparator28
            // 
            this.ribbonSeparator28.Text = null;
            // 
            // ribbonTextBox39
            // 
            this.ribbonTextBox39.Text = "顶纵筋";
            this.ribbonTextBox39.TextBoxText = "22";
            this.ribbonTextBox39.TextBoxWidth = 40;
            // 
            // ribbonTextBox41
            // 
            this.ribbonTextBox41.Text = "顶横筋";
            this.ribbonTextBox41.TextBoxText = "20";
            this.ribbonTextBox41.TextBoxWidth = 40;
            // 
            // ribbonSeparator29
            // 
            this.ribbonSeparator29.Text = null;
            // 
            // ribbonTextBox42
            // 
            this.ribbonTextBox42.LabelWidth = 44;
            this.ribbonTextBox42.Text = "底纵筋间距";
            this.ribbonTextBox42.TextBoxText = "3*200";
            this.ribbonTextBox42.TextBoxWidth = 50;
            // 
            // ribbonTextBox43
            // 
            this.ribbonTextBox43.LabelWidth = 44;
            this.ribbonTextBox43.Text = "底横筋间距";
            this.ribbonTextBox43.TextBoxText = "3*200";
            this.ribbonTextBox43.TextBoxWidth = 50;
            // 
            // ribbonSeparator30
            // 
            this.ribbonSeparator30.Text = null;
            // 
            // ribbonTextBox44
            // 
            this.ribbonTextBox44.Text = "顶纵筋间距";
            this.ribbonTextBox44.TextBoxText = "15";
            this.ribbonTextBox44.TextBoxWidth = 50;
            // 
            // ribbonComboBox5
            // 
            this.ribbonComboBox5.DropDownItems.Add(this.ribbonButton28);
            this.ribbonComboBox5.DropDownItems.Add(this.ribbonButton37);
            this.ribbonComboBox5.Text = "底筋网数";
            this.ribbonComboBox5.TextBoxText = "双网";
            this.ribbonComboBox5.TextBoxWidth = 50;
            // 
            // ribbonButton28
            // 
            this.ribbonButton28.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton28.Image")));
            this.ribbonButton28.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton28.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton28.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton28.SmallImage")));
            this.ribbonButton28.Text = "单网";
            // 
            // ribbonButton37
            // 
            this.ribbonButton37.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton37.Image")));
            this.ribbonButton37.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton37.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton37.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton37.SmallImage")));
            this.ribbonButton37.Text = "双网";
            // 
            // ribbonSeparator31
            // 
            this.ribbonSeparator31.Text = null;
            // 
            // ribbonButton39
            // 
            this.ribbonButton39.Image = global::BasePlate.Properties.Resources.A大;
            this.ribbonButton39.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton39.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton39.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton39.SmallImage")));
            this.ribbonButton39.Text = "设置所有的\r\n底筋网数";
            // 
            // ribbonButton40
            // 
            this.ribbonButton40.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton40.Image")));
            this.ribbonButton40.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton40.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton40.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton40.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton40.SmallImage")));
            this.ribbonButton40.Text = "单网筋\r\n底筋\r\n转双网";
            // 
            // ribbonButton41
            // 
            this.ribbonButton41.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton41.Image")));
            this.ribbonButton41.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton41.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton41.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton41.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton41.SmallImage")));
            this.ribbonButton41.Text = "双网筋\r\n底筋\r\n转单网";
            // 
            // ribbonPanel26
            // 
            this.ribbonPanel26.Color = System.Drawing.Color.Empty;
            this.ribbonPanel26.Items.Add(this.ribbonTextBox45);
            this.ribbonPanel26.Items.Add(this.ribbonTextBox46);
            this.ribbonPanel26.Items.Add(this.ribbonSeparator32);
            this.ribbonPanel26.Items.Add(this.ribbonTextBox47);
            this.ribbonPanel26.Items.Add(this.ribbonTextBox48);
            this.ribbonPanel26.Items.Add(this.ribbonSeparator33);
            this.ribbonPanel26.Items.Add(this.ribbonButton42);
            this.ribbonPanel26.Text = "抽筋";
            // 
            // ribbonTextBox45
            // 
            this.ribbonTextBox45.Text = "顶板抽筋";
            this.ribbonTextBox45.TextBoxText = "22@1000x450";
            this.ribbonTextBox45.TextBoxWidth = 60;
            // 
            // ribbonTextBox46
            // 
            this.ribbonTextBox46.Text = "底板抽筋";
            this.ribbonTextBox46.TextBoxText = "25@500x300";
            this.ribbonTextBox46.TextBoxWidth = 50;
            // 
            // ribbonSeparator32
            // 
            this.ribbonSeparator32.Text = null;
            // 
            // ribbonTextBox47
            // 
            this.ribbonTextBox47.Text = "板面下筋加固";
            this.ribbonTextBox47.TextBoxText = "12@250";
            this.ribbonTextBox47.TextBoxWidth = 120;
            // 
            // ribbonTextBox48
            // 
            this.ribbonTextBox48.Text = "板面下筋加固1";
            this.ribbonTextBox48.TextBoxText = "";
            this.ribbonTextBox48.TextBoxWidth = 120;
            // 
            // ribbonSeparator33
            // 
            this.ribbonSeparator33.Text = null;
            // 
            // ribbonButton42
            // 
            this.ribbonButton42.Image = global::BasePlate.Properties.Resources.A大;
            this.ribbonButton42.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton42.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton42.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton42.SmallImage")));
            this.ribbonButton42.Text = "设置所有\r\n抽筋";
            // 
            // ribbonPanel27
            // 
            this.ribbonPanel27.Color = System.Drawing.Color.Empty;
            this.ribbonPanel27.Items.Add(this.ribbonButton43);
            this.ribbonPanel27.Text = "";
            // 
            // ribbonButton43
            // 
            this.ribbonButton43.Image = global::BasePlate.Properties.Resources.A大;
            this.ribbonButton43.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton43.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton43.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton43.SmallImage")));
            this.ribbonButton43.Text = "取消板下\r\n负筋加固";
            // 
            // ribbonTab_fb
            // 
            this.ribbonTab_fb.Panels.Add(this.ribbonPanel10);
            this.ribbonTab_fb.Panels.Add(this.ribbonPanel11);
            this.ribbonTab_fb.Panels.Add(this.ribbonPanel12);
            this.ribbonTab_fb.Panels.Add(this.ribbonPanel15);
            this.ribbonTab_fb.Panels.Add(this.ribbonPanel16);
            this.ribbonTab_fb.Panels.Add(this.ribbonPanel17);
            this.ribbonTab_fb.Text = "钢筋";
            // 
            // ribbonPanel10
            // 
            this.ribbonPanel10.Color = System.Drawing.Color.Empty;
            this.ribbonPanel10.Items.Add(this.ribbonButton6);
            this.ribbonPanel10.Items.Add(this.ribbonSeparator8);
            this.ribbonPanel10.Items.Add(this.ribbonTextBox10);
            this.ribbonPanel10.Items.Add(this.ribbonTextBox11);
            this.ribbonPanel10.Items.Add(this.ribbonSeparator11);
            this.ribbonPanel10.Items.Add(this.ribbonTextBox12);
            this.ribbonPanel10.Items.Add(this.ribbonTextBox13);
            this.ribbonPanel10.Items.Add(this.ribbonSeparator12);
            this.ribbonPanel10.Items.Add(this.ribbonButton7);
            this.ribbonPanel10.Text = "附加钢筋";
            // 
            // ribbonButton6
            // 
            this.ribbonButton6.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton6.Image")));
            this.ribbonButton6.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton6.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton6.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton6.SmallImage")));
            // 
            // ribbonSeparator8
            // 
            this.ribbonSeparator8.Text = null;
            // 
            // ribbonTextBox10
            // 
            this.ribbonTextBox10.Text = "附加根数";
            this.ribbonTextBox10.TextBoxText = "2.00";
            this.ribbonTextBox10.TextBoxWidth = 63;
            // 
            // ribbonTextBox11
            // 
            this.ribbonTextBox11.Text = "总长";
            this.ribbonTextBox11.TextBoxText = "5000";
            this.ribbonTextBox11.TextBoxWidth = 30;
            // 
            // ribbonSeparator11
            // 
            this.ribbonSeparator11.Text = null;
            // 
            // ribbonTextBox12
            // 
            this.ribbonTextBox12.Text = "附加1根数";
            this.ribbonTextBox12.TextBoxText = "2.00";
            this.ribbonTextBox12.TextBoxWidth = 70;
            // 
            // ribbonTextBox13
            // 
            this.ribbonTextBox13.Text = "长度";
            this.ribbonTextBox13.TextBoxText = "750";
            this.ribbonTextBox13.TextBoxWidth = 70;
            // 
            // ribbonSeparator12
            // 
            this.ribbonSeparator12.Text = null;
            // 
            // ribbonButton7
            // 
            this.ribbonButton7.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton7.Image")));
            this.ribbonButton7.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton7.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton7.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton7.SmallImage")));
            this.ribbonButton7.Text = "设置附加钢筋";
            // 
            // ribbonPanel11
            // 
            this.ribbonPanel11.Color = System.Drawing.Color.Empty;
            this.ribbonPanel11.Text = "纵筋选筋";
            // 
            // ribbonPanel12
            // 
            this.ribbonPanel12.Color = System.Drawing.Color.Empty;
            this.ribbonPanel12.Items.Add(this.ribbonComboBox1);
            this.ribbonPanel12.Items.Add(this.ribbonCheckBox1);
            this.ribbonPanel12.Items.Add(this.ribbonSeparator13);
            this.ribbonPanel12.Items.Add(this.ribbonTextBox14);
            this.ribbonPanel12.Items.Add(this.ribbonTextBox15);
            this.ribbonPanel12.Items.Add(this.ribbonSeparator14);
            this.ribbonPanel12.Items.Add(this.ribbonButton8);
            this.ribbonPanel12.Text = "负筋纵筋";
            // 
            // ribbonComboBox1
            // 
            this.ribbonComboBox1.Text = "选筋方式";
            this.ribbonComboBox1.TextBoxText = "直径优先";
            this.ribbonComboBox1.TextBoxWidth = 50;
            // 
            // ribbonCheckBox1
            // 
            this.ribbonCheckBox1.Text = "支座钢筋需要弯折";
            // 
            // ribbonSeparator13
            // 
            this.ribbonSeparator13.Text = null;
            // 
            // ribbonTextBox14
            // 
            this.ribbonTextBox14.LabelWidth = 30;
            this.ribbonTextBox14.Text = "直径";
            this.ribbonTextBox14.TextBoxText = "10,22";
            this.ribbonTextBox14.TextBoxWidth = 40;
            // 
            // ribbonTextBox15
            // 
            this.ribbonTextBox15.LabelWidth = 30;
            this.ribbonTextBox15.Text = "级别";
            this.ribbonTextBox15.TextBoxText = "B,A";
            this.ribbonTextBox15.TextBoxWidth = 40;
            // 
            // ribbonSeparator14
            // 
            this.ribbonSeparator14.Text = null;
            // 
            // ribbonButton8
            // 
            this.ribbonButton8.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton8.Image")));
            this.ribbonButton8.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton8.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton8.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton8.SmallImage")));
            this.ribbonButton8.Text = "设置所有负筋\r\n纵筋级别直径";
            // 
            // ribbonPanel15
            // 
            this.ribbonPanel15.Color = System.Drawing.Color.Empty;
            this.ribbonPanel15.Items.Add(this.ribbonTextBox16);
            this.ribbonPanel15.Items.Add(this.ribbonTextBox17);
            this.ribbonPanel15.Items.Add(this.ribbonSeparator15);
            this.ribbonPanel15.Items.Add(this.ribbonTextBox18);
            this.ribbonPanel15.Items.Add(this.ribbonButton11);
            this.ribbonPanel15.Text = "负筋间距";
            // 
            // ribbonTextBox16
            // 
            this.ribbonTextBox16.Text = "内侧";
            this.ribbonTextBox16.TextBoxText = "150";
            this.ribbonTextBox16.TextBoxWidth = 40;
            // 
            // ribbonTextBox17
            // 
            this.ribbonTextBox17.Text = "外侧";
            this.ribbonTextBox17.TextBoxText = "150";
            this.ribbonTextBox17.TextBoxWidth = 40;
            // 
            // ribbonSeparator15
            // 
            this.ribbonSeparator15.Text = null;
            // 
            // ribbonTextBox18
            // 
            this.ribbonTextBox18.Text = "横筋";
            this.ribbonTextBox18.TextBoxText = "150";
            this.ribbonTextBox18.TextBoxWidth = 40;
            // 
            // ribbonButton11
            // 
            this.ribbonButton11.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton11.Image")));
            this.ribbonButton11.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton11.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton11.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton11.SmallImage = global::BasePlate.Properties.Resources.A小;
            this.ribbonButton11.Text = "设置负筋\r\n横筋间距";
            // 
            // ribbonPanel16
            // 
            this.ribbonPanel16.Color = System.Drawing.Color.Empty;
            this.ribbonPanel16.Items.Add(this.ribbonTextBox19);
            this.ribbonPanel16.Items.Add(this.ribbonTextBox20);
            this.ribbonPanel16.Items.Add(this.ribbonSeparator16);
            this.ribbonPanel16.Items.Add(this.ribbonTextBox21);
            this.ribbonPanel16.Items.Add(this.ribbonTextBox22);
            this.ribbonPanel16.Items.Add(this.ribbonSeparator17);
            this.ribbonPanel16.Items.Add(this.ribbonTextBox23);
            this.ribbonPanel16.Items.Add(this.ribbonButton12);
            this.ribbonPanel16.Text = "负筋长度(mm)";
            // 
            // ribbonTextBox19
            // 
            this.ribbonTextBox19.Text = "内侧纵筋";
            this.ribbonTextBox19.TextBoxText = "1400";
            this.ribbonTextBox19.TextBoxWidth = 60;
            // 
            // ribbonTextBox20
            // 
            this.ribbonTextBox20.Text = "外侧纵筋";
            this.ribbonTextBox20.TextBoxText = "1400";
            this.ribbonTextBox20.TextBoxWidth = 60;
            // 
            // ribbonSeparator16
            // 
            this.ribbonSeparator16.Text = null;
            // 
            // ribbonTextBox21
            // 
            this.ribbonTextBox21.Text = "长度";
            this.ribbonTextBox21.TextBoxText = "4650";
            this.ribbonTextBox21.TextBoxWidth = 50;
            // 
            // ribbonTextBox22
            // 
            this.ribbonTextBox22.Text = "左边";
            this.ribbonTextBox22.TextBoxText = "950";
            this.ribbonTextBox22.TextBoxWidth = 37;
            // 
            // ribbonSeparator17
            // 
            this.ribbonSeparator17.Text = null;
            // 
            // ribbonTextBox23
            // 
            this.ribbonTextBox23.Text = "右边";
            this.ribbonTextBox23.TextBoxText = "950";
            this.ribbonTextBox23.TextBoxWidth = 50;
            // 
            // ribbonButton12
            // 
            this.ribbonButton12.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton12.Image")));
            this.ribbonButton12.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton12.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton12.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton12.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton12.SmallImage")));
            this.ribbonButton12.Text = "统一当前\r\n负筋长度";
            // 
            // ribbonPanel17
            // 
            this.ribbonPanel17.Color = System.Drawing.Color.Empty;
            this.ribbonPanel17.Items.Add(this.ribbonButton9);
            this.ribbonPanel17.Items.Add(this.ribbonButton10);
            this.ribbonPanel17.Text = "";
            // 
            // ribbonButton9
            // 
            this.ribbonButton9.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton9.Image")));
            this.ribbonButton9.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton9.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton9.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton9.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton9.SmallImage")));
            this.ribbonButton9.Text = "取消\r\n间距隔断";
            // 
            // ribbonButton10
            // 
            this.ribbonButton10.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton10.Image")));
            this.ribbonButton10.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton10.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton10.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton10.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton10.SmallImage")));
            this.ribbonButton10.Text = "取反当前\r\n间距隔断";
            // 
            // ribbonTab_zyh
            // 
            this.ribbonTab_zyh.Panels.Add(this.ribbonPanel3);
            this.ribbonTab_zyh.Panels.Add(this.ribbonPanel5);
            this.ribbonTab_zyh.Panels.Add(this.ribbonPanel6);
            this.ribbonTab_zyh.Panels.Add(this.ribbonPanel7);
            this.ribbonTab_zyh.Panels.Add(this.ribbonPanel8);
            this.ribbonTab_zyh.Panels.Add(this.ribbonPanel9);
            this.ribbonTab_zyh.Text = "钢筋编号";
            // 
            // ribbonPanel3
            // 
            this.ribbonPanel3.Color = System.Drawing.Color.Empty;
            this.ribbonPanel3.Items.Add(this.ribbonTextBox1);
            this.ribbonPanel3.Items.Add(this.ribbonTextBox2);
            this.ribbonPanel3.Items.Add(this.ribbonSeparator3);
            this.ribbonPanel3.Items.Add(this.ribbonLabel1);
            this.ribbonPanel3.Items.Add(this.ribbonLabel2);
            this.ribbonPanel3.Items.Add(this.ribbonSeparator4);
            this.ribbonPanel3.Items.Add(this.ribbonButton1);
            this.ribbonPanel3.Items.Add(this.ribbonButton2);
            this.ribbonPanel3.Text = "";
            // 
            // ribbonTextBox1
            // 
            this.ribbonTextBox1.LabelWidth = 40;
            this.ribbonTextBox1.Text = "起始编号";
            this.ribbonTextBox1.TextBoxText = "A1";
            this.ribbonTextBox1.TextBoxWidth = 80;
            // 
            // ribbonTextBox2
            // 
            this.ribbonTextBox2.LabelWidth = 40;
            this.ribbonTextBox2.Text = "起始编号";
            this.ribbonTextBox2.TextBoxText = "A1";
            this.ribbonTextBox2.TextBoxWidth = 80;
            this.ribbonTextBox2.Value = "";
            // 
            // ribbonSeparator3
            // 
            this.ribbonSeparator3.Text = null;
            // 
            // ribbonLabel1
            // 
            this.ribbonLabel1.Text = ". 沿顺时针方向编号";
            // 
            // ribbonLabel2
            // 
            this.ribbonLabel2.Text = ". 沿逆时针方向编号";
            // 
            // ribbonSeparator4
            // 
            this.ribbonSeparator4.Text = null;
            // 
            // ribbonButton1
            // 
            this.ribbonButton1.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton1.Image")));
            this.ribbonButton1.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton1.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton1.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton1.SmallImage = global::BasePlate.Properties.Resources.A小;
            this.ribbonButton1.Text = "逐板\r\n自定义\r\n编号";
            // 
            // ribbonButton2
            // 
            this.ribbonButton2.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton2.Image")));
            this.ribbonButton2.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton2.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact;
            this.ribbonButton2.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton2.SmallImage = global::BasePlate.Properties.Resources.A小;
            this.ribbonButton2.Text = "逐板\r\n自定义\r\n编号";
            // 
            // ribbonPanel5
            // 
            this.ribbonPanel5.Color = System.Drawing.Color.Empty;
            this.ribbonPanel5.Items.Add(this.ribbonTextBox3);
            this.ribbonPanel5.Items.Add(this.ribbonTextBox4);
            this.ribbonPanel5.Text = "编号字母";
            // 
            // ribbonTextBox3
            // 
            this.ribbonTextBox3.Text = "楼板编号";
            this.ribbonTextBox3.TextBoxText = "P-";
            this.ribbonTextBox3.TextBoxWidth = 60;
            // 
            // ribbonTextBox4
            // 
            this.ribbonTextBox4.Text = "筏板编号";
            this.ribbonTextBox4.TextBoxText = "FB-";
            this.ribbonTextBox4.TextBoxWidth = 60;
            // 
            // ribbonPanel6
            // 
            this.ribbonPanel6.Color = System.Drawing.Color.Empty;
            this.ribbonPanel6.Items.Add(this.ribbonTextBox5);
            this.ribbonPanel6.Text = "层号";
            // 
            // ribbonTextBox5
            // 
            this.ribbonTextBox5.Text = "索引层";
            this.ribbonTextBox5.TextBoxText = "B1";
            this.ribbonTextBox5.TextBoxWidth = 40;
            // 
            // ribbonPanel7
            // 
            this.ribbonPanel7.Color = System.Drawing.Color.Empty;
            this.ribbonPanel7.Items.Add(this.ribbonTextBox6);
            this.ribbonPanel7.Items.Add(this.ribbonSeparator7);
            this.ribbonPanel7.Items.Add(this.ribbonTextBox7);
            this.ribbonPanel7.Items.Add(this.ribbonTextBox8);
            this.ribbonPanel7.Text = "水平短分筋信息";
            // 
            // ribbonTextBox6
            // 
            this.ribbonTextBox6.Text = "A筋";
            this.ribbonTextBox6.TextBoxText = "100";
            this.ribbonTextBox6.TextBoxWidth = 30;
            // 
            // ribbonSeparator7
            // 
            this.ribbonSeparator7.Text = null;
            // 
            // ribbonTextBox7
            // 
            this.ribbonTextBox7.Text = "B筋根数";
            this.ribbonTextBox7.TextBoxText = "3";
            this.ribbonTextBox7.TextBoxWidth = 30;
            // 
            // ribbonTextBox8
            // 
            this.ribbonTextBox8.Text = "间距";
            this.ribbonTextBox8.TextBoxText = "100";
            this.ribbonTextBox8.TextBoxWidth = 30;
            // 
            // ribbonPanel8
            // 
            this.ribbonPanel8.Color = System.Drawing.Color.Empty;
            this.ribbonPanel8.Items.Add(this.ribbonTextBox9);
            this.ribbonPanel8.Text = "吊筋顶标高";
            // 
            // ribbonTextBox9
            // 
            this.ribbonTextBox9.Text = "弯筋距梁边起步距离";
            this.ribbonTextBox9.TextBoxText = "      50             ";
            this.ribbonTextBox9.TextBoxWidth = 60;
            // 
            // ribbonPanel9
            // 
            this.ribbonPanel9.Color = System.Drawing.Color.Empty;
            this.ribbonPanel9.Items.Add(this.ribbonButton3);
            this.ribbonPanel9.Items.Add(this.ribbonButton4);
            this.ribbonPanel9.Items.Add(this.ribbonButton5);
            this.ribbonPanel9.Text = "";
            // 
            // ribbonButton3
            // 
            this.ribbonButton3.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton3.Image")));
            this.ribbonButton3.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton3.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton3.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton3.SmallImage")));
            this.ribbonButton3.Text = "按【G筋】重新\r\n编号跨板受力筋";
            // 
            // ribbonButton4
            // 
            this.ribbonButton4.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton4.Image")));
            this.ribbonButton4.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton4.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton4.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton4.SmallImage")));
            this.ribbonButton4.Text = "按【Y筋】重新\r\n编号跨板受力筋";
            // 
            // ribbonButton5
            // 
            this.ribbonButton5.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton5.Image")));
            this.ribbonButton5.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton5.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton5.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton5.SmallImage")));
            this.ribbonButton5.Text = "按详图\r\n重新编号";
            // 
            // ribbonTab_xg
            // 
            this.ribbonTab_xg.Panels.Add(this.ribbonPanel28);
            this.ribbonTab_xg.Panels.Add(this.ribbonPanel29);
            this.ribbonTab_xg.Text = "钢筋显示";
            // 
            // ribbonPanel28
            // 
            this.ribbonPanel28.Color = System.Drawing.Color.Empty;
            this.ribbonPanel28.Items.Add(this.ribbonTextBox49);
            this.ribbonPanel28.Items.Add(this.ribbonTextBox50);
            this.ribbonPanel28.Items.Add(this.ribbonSeparator34);
            this.ribbonPanel28.Items.Add(this.ribbonComboBox6);
            this.ribbonPanel28.Items.Add(this.ribbonTextBox52);
            this.ribbonPanel28.Items.Add(this.ribbonSeparator35);
            this.ribbonPanel28.Items.Add(this.ribbonButton44);
            this.ribbonPanel28.Text = "钢筋";
            // 
            // ribbonTextBox49
            // 
            this.ribbonTextBox49.Text = "纵筋";
            this.ribbonTextBox49.TextBoxText = "25";
            this.ribbonTextBox49.TextBoxWidth = 50;
            // 
            // ribbonTextBox50
            // 
            this.ribbonTextBox50.Text = "横筋";
            this.ribbonTextBox50.TextBoxText = "22";
            this.ribbonTextBox50.TextBoxWidth = 50;
            // 
            // ribbonSeparator34
            // 
            this.ribbonSeparator34.Text = null;
            // 
            // ribbonComboBox6
            // 
            this.ribbonComboBox6.DropDownItems.Add(this.ribbonButton54);
            this.ribbonComboBox6.DropDownItems.Add(this.ribbonButton55);
            this.ribbonComboBox6.DropDownItems.Add(this.ribbonButton56);
            this.ribbonComboBox6.Text = "板底符号";
            this.ribbonComboBox6.TextBoxText = "~~";
            this.ribbonComboBox6.TextBoxWidth = 70;
            // 
            // ribbonButton54
            // 
            this.ribbonButton54.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton54.Image")));
            this.ribbonButton54.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton54.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton54.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton54.SmallImage")));
            this.ribbonButton54.Text = "~~";
            // 
            // ribbonButton55
            // 
            this.ribbonButton55.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton55.Image")));
            this.ribbonButton55.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton55.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton55.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton55.SmallImage")));
            this.ribbonButton55.Text = "-  -";
            // 
            // ribbonButton56
            // 
            this.ribbonButton56.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton56.Image")));
            this.ribbonButton56.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton56.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton56.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton56.SmallImage")));
            this.ribbonButton56.Text = "----";
            // 
            // ribbonTextBox52
            // 
            this.ribbonTextBox52.Text = "底板保护层厚度";
            this.ribbonTextBox52.TextBoxText = "40";
            this.ribbonTextBox52.TextBoxWidth = 70;
            // 
            // ribbonSeparator35
            // 
            this.ribbonSeparator35.Text = null;
            // 
            // ribbonButton44
            // 
            this.ribbonButton44.Image = global::BasePlate.Properties.Resources.A大;
            this.ribbonButton44.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton44.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton44.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton44.SmallImage")));
            this.ribbonButton44.Text = "所有板钢筋显示";
            // 
            // ribbonPanel29
            // 
            this.ribbonPanel29.Color = System.Drawing.Color.Empty;
            this.ribbonPanel29.Items.Add(this.ribbonButton45);
            this.ribbonPanel29.Items.Add(this.ribbonButton46);
            this.ribbonPanel29.Items.Add(this.ribbonButton47);
            this.ribbonPanel29.Text = "";
            // 
            // ribbonButton45
            // 
            this.ribbonButton45.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton45.Image")));
            this.ribbonButton45.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton45.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton45.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton45.SmallImage")));
            this.ribbonButton45.Text = "板下负筋\r\n钢筋显示";
            // 
            // ribbonButton46
            // 
            this.ribbonButton46.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton46.Image")));
            this.ribbonButton46.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton46.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton46.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton46.SmallImage")));
            this.ribbonButton46.Text = "板顶负筋\r\n钢筋显示";
            // 
            // ribbonButton47
            // 
            this.ribbonButton47.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton47.Image")));
            this.ribbonButton47.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton47.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton47.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton47.SmallImage")));
            this.ribbonButton47.Text = "钢筋显示";
            // 
            // ribbonTab_jsb
            // 
            this.ribbonTab_jsb.Panels.Add(this.ribbonPanel22);
            this.ribbonTab_jsb.Panels.Add(this.ribbonPanel13);
            this.ribbonTab_jsb.Panels.Add(this.ribbonPanel14);
            this.ribbonTab_jsb.Text = "工程报表";
            // 
            // ribbonPanel22
            // 
            this.ribbonPanel22.Color = System.Drawing.Color.Empty;
            this.ribbonPanel22.Items.Add(this.ribbonButton51);
            this.ribbonPanel22.Items.Add(this.ribbonButton52);
            this.ribbonPanel22.Items.Add(this.ribbonButton53);
            this.ribbonPanel22.Text = "项目";
            // 
            // ribbonButton51
            // 
            this.ribbonButton51.Image = global::BasePlate.Properties.Resources.chart;
            this.ribbonButton51.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton51.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton51.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton51.SmallImage")));
            this.ribbonButton51.Text = "34+7统计表";
            // 
            // ribbonButton52
            // 
            this.ribbonButton52.Image = global::BasePlate.Properties.Resources.table2;
            this.ribbonButton52.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton52.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton52.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton52.SmallImage")));
            this.ribbonButton52.Text = "钢筋统计表";
            this.ribbonButton52.Click += new System.EventHandler(this.Button_totable_Click);
            // 
            // ribbonButton53
            // 
            this.ribbonButton53.Image = global::BasePlate.Properties.Resources.tableto;
            this.ribbonButton53.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton53.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton53.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton53.SmallImage")));
            this.ribbonButton53.Text = "碰撞检查表";
            // 
            // ribbonPanel13
            // 
            this.ribbonPanel13.Color = System.Drawing.Color.Empty;
            this.ribbonPanel13.Items.Add(this.ribbonButton29);
            this.ribbonPanel13.Items.Add(this.ribbonButton30);
            this.ribbonPanel13.Items.Add(this.ribbonButton31);
            this.ribbonPanel13.Text = "工程管理";
            // 
            // ribbonButton29
            // 
            this.ribbonButton29.Image = global::BasePlate.Properties.Resources.save1;
            this.ribbonButton29.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton29.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton29.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton29.SmallImage")));
            this.ribbonButton29.Text = "保存当前\r\n工程模型";
            // 
            // ribbonButton30
            // 
            this.ribbonButton30.Image = global::BasePlate.Properties.Resources.undo2;
            this.ribbonButton30.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton30.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton30.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton30.SmallImage")));
            this.ribbonButton30.Text = "撤销操作";
            // 
            // ribbonButton31
            // 
            this.ribbonButton31.Image = global::BasePlate.Properties.Resources.redo2;
            this.ribbonButton31.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton31.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton31.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton31.SmallImage")));
            this.ribbonButton31.Text = "重做上一步";
            // 
            // ribbonPanel14
            // 
            this.ribbonPanel14.Color = System.Drawing.Color.Empty;
            this.ribbonPanel14.Items.Add(this.ribbonButton34);
            this.ribbonPanel14.Items.Add(this.ribbonButton32);
            this.ribbonPanel14.Items.Add(this.ribbonButton33);
            this.ribbonPanel14.Items.Add(this.ribbonSeparator5);
            this.ribbonPanel14.Items.Add(this.ribbonButton35);
            this.ribbonPanel14.Items.Add(this.ribbonButton36);
            this.ribbonPanel14.Items.Add(this.ribbonButton38);
            this.ribbonPanel14.Text = "工程报表";
            // 
            // ribbonButton34
            // 
            this.ribbonButton34.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton34.Image")));
            this.ribbonButton34.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton34.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton34.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton34.SmallImage")));
            this.ribbonButton34.Text = "图绘制";
            // 
            // ribbonButton32
            // 
            this.ribbonButton32.Image = global::BasePlate.Properties.Resources.print1;
            this.ribbonButton32.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton32.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton32.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton32.SmallImage")));
            this.ribbonButton32.Text = "打印设置";
            // 
            // ribbonButton33
            // 
            this.ribbonButton33.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton33.Image")));
            this.ribbonButton33.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton33.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton33.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton33.SmallImage")));
            this.ribbonButton33.Text = "切换到下一视图";
            // 
            // ribbonSeparator5
            // 
            this.ribbonSeparator5.Text = null;
            // 
            // ribbonButton35
            // 
            this.ribbonButton35.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton35.Image")));
            this.ribbonButton35.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton35.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton35.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton35.SmallImage")));
            this.ribbonButton35.Text = "加固筋结果";
            // 
            // ribbonButton36
            // 
            this.ribbonButton36.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton36.Image")));
            this.ribbonButton36.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton36.MinimumSize = new System.Drawing.Size(45, 0);
            this.ribbonButton36.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton36.SmallImage")));
            this.ribbonButton36.Text = "模板统计结果";
            // 
            // ribbonButton38
            // 
            this.ribbonButton38.Image = global::BasePlate.Properties.Resources.file_edit2;
            this.ribbonButton38.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton38.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton38.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton38.SmallImage")));
            this.ribbonButton38.Text = "捐:10 贡献代码";
            this.ribbonButton38.ToolTip = "";
            // 
            // ribbonTab_qt
            // 
            this.ribbonTab_qt.Panels.Add(this.ribbonPanel21);
            this.ribbonTab_qt.Text = "其他";
            // 
            // ribbonPanel21
            // 
            this.ribbonPanel21.Color = System.Drawing.Color.Empty;
            this.ribbonPanel21.Items.Add(this.Button_saveSetting);
            this.ribbonPanel21.Items.Add(this.ribbonSeparator10);
            this.ribbonPanel21.Items.Add(this.Button_help);
            this.ribbonPanel21.Items.Add(this.Button_xiaoE);
            this.ribbonPanel21.Items.Add(this.Button_video);
            this.ribbonPanel21.Items.Add(this.Button_about);
            this.ribbonPanel21.Text = "设置";
            // 
            // Button_saveSetting
            // 
            this.Button_saveSetting.Image = global::BasePlate.Properties.Resources.s7;
            this.Button_saveSetting.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_saveSetting.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_saveSetting.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_saveSetting.SmallImage")));
            this.Button_saveSetting.Text = "统一修改软件设置";
            this.Button_saveSetting.Click += new System.EventHandler(this.Button_saveSetting_Click_1);
            // 
            // ribbonSeparator10
            // 
            this.ribbonSeparator10.Text = null;
            // 
            // Button_help
            // 
            this.Button_help.Image = ((System.Drawing.Image)(resources.GetObject("Button_help.Image")));
            this.Button_help.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_help.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_help.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_help.SmallImage")));
            this.Button_help.Text = "指南帮助";
            this.Button_help.Click += new System.EventHandler(this.Button_help_Click);
            // 
            // Button_xiaoE
            // 
            this.Button_xiaoE.Image = ((System.Drawing.Image)(resources.GetObject("Button_xiaoE.Image")));
            this.Button_xiaoE.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_xiaoE.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_xiaoE.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_xiaoE.SmallImage")));
            this.Button_xiaoE.Text = "小e教程";
            this.Button_xiaoE.Click += new System.EventHandler(this.Button_xiaoE_Click);
            // 
            // Button_video
            // 
            this.Button_video.Image = ((System.Drawing.Image)(resources.GetObject("Button_video.Image")));
            this.Button_video.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_video.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_video.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_video.SmallImage")));
            this.Button_video.Text = "视频教程";
            this.Button_video.Click += new System.EventHandler(this.Button_video_Click);
            // 
            // Button_about
            // 
            this.Button_about.Image = ((System.Drawing.Image)(resources.GetObject("Button_about.Image")));
            this.Button_about.MaximumSize = new System.Drawing.Size(0, 0);
            this.Button_about.MinimumSize = new System.Drawing.Size(0, 0);
            this.Button_about.SmallImage = ((System.Drawing.Image)(resources.GetObject("Button_about.SmallImage")));
            this.Button_about.Text = "关于模板";
            this.Button_about.Click += new System.EventHandler(this.Button_about_Click);
            // 
            // ribbonButton48
            // 
            this.ribbonButton48.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton48.Image")));
            this.ribbonButton48.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton48.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton48.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton48.SmallImage")));
            this.ribbonButton48.Text = "一键出CAD";
            // 
            // ribbonButton49
            // 
            this.ribbonButton49.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton49.Image")));
            this.ribbonButton49.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton49.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton49.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton49.SmallImage")));
            this.ribbonButton49.Text = "按规则划分楼梯板";
            // 
            // ribbonButton50
            // 
            this.ribbonButton50.Image = ((System.Drawing.Image)(resources.GetObject("ribbonButton50.Image")));
            this.ribbonButton50.MaximumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton50.MinimumSize = new System.Drawing.Size(0, 0);
            this.ribbonButton50.SmallImage = ((System.Drawing.Image)(resources.GetObject("ribbonButton50.SmallImage")));
            this.ribbonButton50.Text = "逐层布置钢筋";
            // 
            // ribbonSeparator9
            // 
            this.ribbonSeparator9.Text = null;
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.Controls.Add(this.statusStrip1);
            this.panel1.Controls.Add(this.splitContainer1);
            this.panel1.Controls.Add(this.ribbon1);
            this.panel1.Location = new System.Drawing.Point(0, 25);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(1253, 634);
            this.panel1.TabIndex = 1;
            // 
            // panel2
            // 
            this.panel2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel2.BackColor = System.Drawing.Color.WhiteSmoke;
            this.panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.panel2.Controls.Add(this.pictureBox_min);
            this.panel2.Controls.Add(this.pictureBox_max);
            this.panel2.Controls.Add(this.pictureBox_redo);
            this.panel2.Controls.Add(this.pictureBox_undo);
            this.panel2.Controls.Add(this.pictureBox_save);
            this.panel2.Controls.Add(this.pictureBox_close);
            this.panel2.Controls.Add(this.label1);
            this.panel2.Location = new System.Drawing.Point(1, 1);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(1252, 25);
            this.panel2.TabIndex = 3;
            // 
            // pictureBox_min
            // 
            this.pictureBox_min.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox_min.BackColor = System.Drawing.Color.Transparent;
            this.pictureBox_min.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pictureBox_min.BackgroundImage")));
            this.pictureBox_min.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.pictureBox_min.Location = new System.Drawing.Point(1155, 0);
            this.pictureBox_min.Name = "pictureBox_min";
            this.pictureBox_min.Size = new System.Drawing.Size(25, 25);
            this.pictureBox_min.TabIndex = 6;
            this.pictureBox_min.TabStop = false;
            // 
            // pictureBox_max
            // 
            this.pictureBox_max.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox_max.BackColor = System.Drawing.Color.Transparent;
            this.pictureBox_max.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pictureBox_max.BackgroundImage")));
            this.pictureBox_max.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.pictureBox_max.Location = new System.Drawing.Point(1186, 0);
            this.pictureBox_max.Name = "pictureBox_max";
            this.pictureBox_max.Size = new System.Drawing.Size(25, 25);
            this.pictureBox_max.TabIndex = 5;
            this.pictureBox_max.TabStop = false;
            // 
            // pictureBox_redo
            // 
            this.pictureBox_redo.BackColor = System.Drawing.Color.Transparent;
            this.pictureBox_redo.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pictureBox_redo.BackgroundImage")));
            this.pictureBox_redo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.pictureBox_redo.Location = new System.Drawing.Point(74, 0);
            this.pictureBox_redo.Name = "pictureBox_redo";
            this.pictureBox_redo.Size = new System.Drawing.Size(25, 25);
            this.pictureBox_redo.TabIndex = 4;
            this.pictureBox_redo.TabStop = false;
            // 
            // pictureBox_undo
            // 
            this.pictureBox_undo.BackColor = System.Drawing.Color.Transparent;
            this.pictureBox_undo.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pictureBox_undo.BackgroundImage")));
            this.pictureBox_undo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.pictureBox_undo.Location = new System.Drawing.Point(43, 0);
            this.pictureBox_undo.Name = "pictureBox_undo";
            this.pictureBox_undo.Size = new System.Drawing.Size(25, 25);
            this.pictureBox_undo.TabIndex = 3;
            this.pictureBox_undo.TabStop = false;
            // 
            // pictureBox_save
            // 
            this.pictureBox_save.BackColor = System.Drawing.Color.Transparent;
            this.pictureBox_save.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pictureBox_save.BackgroundImage")));
            this.pictureBox_save.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.pictureBox_save.Location = new System.Drawing.Point(12, 0);
            this.pictureBox_save.Name = "pictureBox_save";
            this.pictureBox_save.Size = new System.Drawing.Size(25, 25);
            this.pictureBox_save.TabIndex = 2;
            this.pictureBox_save.TabStop = false;
            // 
            // pictureBox_close
            // 
            this.pictureBox_close.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox_close.BackColor = System.Drawing.Color.Transparent;
            this.pictureBox_close.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pictureBox_close.BackgroundImage")));
            this.pictureBox_close.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.pictureBox_close.Location = new System.Drawing.Point(1217, 0);
            this.pictureBox_close.Name = "pictureBox_close";
            this.pictureBox_close.Size = new System.Drawing.Size(25, 25);
            this.pictureBox_close.TabIndex = 1;
            this.pictureBox_close.TabStop = false;
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.label1.BackColor = System.Drawing.Color.Transparent;
            this.label1.Font = new System.Drawing.Font("微软雅黑", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(174, 5);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(901, 19);
            this.label1.TabIndex = 0;
            this.label1.Text = "E筋-建模-多人协同3.6.0";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // EForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(1254, 661);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "EForm";
            this.Padding = new System.Windows.Forms.Padding(1);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "E筋-建模";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.EForm_FormClosing);
            this.Load += new System.EventHandler(this.EForm_Load);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pushPanel1)).EndInit();
            this.pushPanel1.ResumeLayout(false);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_min)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_max)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_redo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_undo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_save)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox_close)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
