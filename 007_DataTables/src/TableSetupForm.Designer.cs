using System;
using System.Windows.Forms;
using System.Drawing;

namespace DataTables
{
    public partial class TableSetupForm : Form
    {
        void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle47 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle48 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle49 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle50 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TableSetupForm));
            label2 = new Label();
            label3 = new Label();
            label4 = new Label();
            label5 = new Label();
            label7 = new Label();
            label8 = new Label();
            label9 = new Label();
            label10 = new Label();
            comboBox_jtcdqz = new ComboBox();
            label1 = new Label();
            checkBox_xszgs = new CheckBox();
            checkBox_xsxh = new CheckBox();
            comboBox_djxs = new ComboBox();
            checkBox_xsjtbh = new CheckBox();
            textBox_mgcs = new TextBox();
            comboBox_tqd = new ComboBox();
            comboBox_kzdj = new ComboBox();
            comboBox_xlcdqz = new ComboBox();
            comboBox_cddw = new ComboBox();
            checkBox_kqyybb = new CheckBox();
            checkBox_dyfm = new CheckBox();
            checkBox_dysj = new CheckBox();
            checkBox_dyzl = new CheckBox();
            textBox_yj = new TextBox();
            textBox_bt = new TextBox();
            checkBox_dymgz = new CheckBox();
            tabControl1 = new TabControl();
            tabPage1 = new TabPage();
            groupBox2 = new GroupBox();
            checkBox_sfhx = new CheckBox();
            checkBox_dycd = new CheckBox();
            label34 = new Label();
            label33 = new Label();
            label29 = new Label();
            textBox_ymybj = new TextBox();
            textBox_ymzbj = new TextBox();
            textBox_ymxbj = new TextBox();
            textBox_dyhfgx = new TextBox();
            checkBox_spjz = new CheckBox();
            label30 = new Label();
            checkBox_myybt = new CheckBox();
            textBox_ymsbj = new TextBox();
            label11 = new Label();
            checkBox_sfA4 = new CheckBox();
            groupBox1 = new GroupBox();
            checkBox_xszl = new CheckBox();
            tabPage2 = new TabPage();
            label_dczlb = new Label();
            textBox6 = new TextBox();
            progressBar1 = new ProgressBar();
            重算 = new Button();
            textBox5 = new TextBox();
            textBox4 = new TextBox();
            textBox3 = new TextBox();
            textBox2 = new TextBox();
            textBox1 = new TextBox();
            label6 = new Label();
            tabPage3 = new TabPage();
            steelRatioTextBox = new TextBox();
            checkBox_blfmbz = new CheckBox();
            textBox_jtxs = new TextBox();
            label28 = new Label();
            checkBox_hbxtfd = new CheckBox();
            checkBox_fzblgs = new CheckBox();
            checkBox_fzblgg = new CheckBox();
            groupBox4 = new GroupBox();
            砼含钢量 = new Button();
            label14 = new Label();
            checkBox_dysjcsj = new CheckBox();
            label16 = new Label();
            textBox_dgjzxzj = new TextBox();
            label15 = new Label();
            label12 = new Label();
            textBox_dgjzdcd = new TextBox();
            label13 = new Label();
            textBox_dgjzxcd = new TextBox();
            textBox_xgjzdgs = new TextBox();
            textBox_dgjzdgs = new TextBox();
            groupBox3 = new GroupBox();
            当前列序 = new Button();
            button_Reset2 = new Button();
            原始列宽 = new Button();
            button_Save = new Button();
            button_Reset = new Button();
            label27 = new Label();
            tb_jietoushuoming = new TextBox();
            tb_beizhu = new TextBox();
            label26 = new Label();
            label17 = new Label();
            label25 = new Label();
            tb_goujianmingcheng = new TextBox();
            tb_zhongliang = new TextBox();
            tb_gangjinjiantu = new TextBox();
            label24 = new Label();
            label18 = new Label();
            tb_zonggenshu = new TextBox();
            tb_bianhao = new TextBox();
            label23 = new Label();
            label19 = new Label();
            tb_genshujianshu = new TextBox();
            tb_xuhao = new TextBox();
            label22 = new Label();
            label20 = new Label();
            tb_xialiaochangdu = new TextBox();
            tb_jibiezhijing = new TextBox();
            label21 = new Label();
            checkBox_gjfhzh = new CheckBox();
            tabPage4 = new TabPage();
            groupBox7 = new GroupBox();
            textBox_2wmnr = new TextBox();
            label38 = new Label();
            自定义料牌样式 = new Button();
            comboBox_lpbj = new ComboBox();
            label35 = new Label();
            checkBox_lpxszl = new CheckBox();
            textBox_lpyj = new TextBox();
            label31 = new Label();
            comboBox_lpys = new ComboBox();
            label32 = new Label();
            checkBox_lpxsfgzf = new CheckBox();
            groupBox6 = new GroupBox();
            checkBox_sclbdgbwz = new CheckBox();
            钢筋符号解释 = new Button();
            加工单价 = new Button();
            checkBox_arqjwjj = new CheckBox();
            checkBox_xhmcybz = new CheckBox();
            textBox_yslxs = new TextBox();
            checkBox_crjgbjl = new CheckBox();
            checkBox_xlcdcycts = new CheckBox();
            label37 = new Label();
            checkBox_szsdklbgb = new CheckBox();
            groupBox5 = new GroupBox();
            checkBox_dcjttp = new CheckBox();
            checkBox_dcztp = new CheckBox();
            checkBox_tjtthst = new CheckBox();
            checkBox_hzllbblbz = new CheckBox();
            textBox_xczdzj = new TextBox();
            checkBox_ykhfghz = new CheckBox();
            checkBox_tjstsl = new CheckBox();
            label36 = new Label();
            checkBox_tjbl2xs = new CheckBox();
            label_xsbcysz = new Label();
            重置 = new Button();
            确定 = new Button();
            取消 = new Button();
            checkBox_dcxlsx = new CheckBox();
            MainTable = new TongYongBiao();
            tabControl1.SuspendLayout();
            tabPage1.SuspendLayout();
            groupBox2.SuspendLayout();
            groupBox1.SuspendLayout();
            tabPage2.SuspendLayout();
            tabPage3.SuspendLayout();
            groupBox4.SuspendLayout();
            groupBox3.SuspendLayout();
            tabPage4.SuspendLayout();
            groupBox7.SuspendLayout();
            groupBox6.SuspendLayout();
            groupBox5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)MainTable).BeginInit();
            SuspendLayout();
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Location = new Point(35, 28);
            label2.Margin = new Padding(4, 0, 4, 0);
            label2.Name = "label2";
            label2.Size = new Size(67, 15);
            label2.TabIndex = 1;
            label2.Text = "图框标题";
            // 
            // label3
            // 
            label3.AutoSize = true;
            label3.Location = new Point(35, 63);
            label3.Margin = new Padding(4, 0, 4, 0);
            label3.Name = "label3";
            label3.Size = new Size(67, 15);
            label3.TabIndex = 2;
            label3.Text = "右下角说明";
            // 
            // label4
            // 
            label4.AutoSize = true;
            label4.Location = new Point(356, 100);
            label4.Margin = new Padding(4, 0, 4, 0);
            label4.Name = "label4";
            label4.Size = new Size(67, 15);
            label4.TabIndex = 3;
            label4.Text = "每个图纸的";
            // 
            // label5
            // 
            label5.AutoSize = true;
            label5.Location = new Point(356, 138);
            label5.Margin = new Padding(4, 0, 4, 0);
            label5.Name = "label5";
            label5.Size = new Size(67, 15);
            label5.TabIndex = 4;
            label5.Text = "节/钢再分";
            // 
            // label7
            // 
            label7.AutoSize = true;
            label7.Location = new Point(181, 25);
            label7.Margin = new Padding(4, 0, 4, 0);
            label7.Name = "label7";
            label7.Size = new Size(67, 15);
            label7.TabIndex = 6;
            label7.Text = "钢筋直径≥";
            // 
            // label8
            // 
            label8.AutoSize = true;
            label8.Location = new Point(180, 62);
            label8.Margin = new Padding(4, 0, 4, 0);
            label8.Name = "label8";
            label8.Size = new Size(68, 15);
            label8.TabIndex = 7;
            label8.Text = "图梯段从起";
            // 
            // label9
            // 
            label9.AutoSize = true;
            label9.Location = new Point(356, 25);
            label9.Margin = new Padding(4, 0, 4, 0);
            label9.Name = "label9";
            label9.Size = new Size(67, 15);
            label9.TabIndex = 8;
            label9.Text = "梯段弧度≥";
            label9.MouseDown += new MouseEventHandler(label9_MouseDown);
            // 
            // label10
            // 
            label10.AutoSize = true;
            label10.Location = new Point(180, 100);
            label10.Margin = new Padding(4, 0, 4, 0);
            label10.Name = "label10";
            label10.Size = new Size(67, 15);
            label10.TabIndex = 9;
            label10.Text = "楼层从结点";
            // 
            // comboBox_jtcdqz
            // 
            comboBox_jtcdqz.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
            comboBox_jtcdqz.FormattingEnabled = true;
            comboBox_jtcdqz.Items.AddRange(new object[] { "0", "50", "100" });
            comboBox_jtcdqz.Location = new Point(255, 131);
            comboBox_jtcdqz.Margin = new Padding(4);
            comboBox_jtcdqz.Name = "comboBox_jtcdqz";
            comboBox_jtcdqz.Size = new Size(59, 25);
            comboBox_jtcdqz.TabIndex = 69;
            comboBox_jtcdqz.Leave += new EventHandler(comboBox_jtcdqz_Leave);
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Location = new Point(181, 138);
            label1.Margin = new Padding(4, 0, 4, 0);
            label1.Name = "label1";
            label1.Size = new Size(67, 15);
            label1.TabIndex = 68;
            label1.Text = "节筋从起筋";
            // 
            // checkBox_xszgs
            // 
            checkBox_xszgs.AutoSize = true;
            checkBox_xszgs.Location = new Point(34, 81);
            checkBox_xszgs.Margin = new Padding(4);
            checkBox_xszgs.Name = "checkBox_xszgs";
            checkBox_xszgs.Size = new Size(104, 19);
            checkBox_xszgs.TabIndex = 67;
            checkBox_xszgs.Text = "隐藏钢筋根数";
            checkBox_xszgs.UseVisualStyleBackColor = true;
            // 
            // checkBox_xsxh
            // 
            checkBox_xsxh.AutoSize = true;
            checkBox_xsxh.Location = new Point(34, 109);
            checkBox_xsxh.Margin = new Padding(4);
            checkBox_xsxh.Name = "checkBox_xsxh";
            checkBox_xsxh.Size = new Size(89, 19);
            checkBox_xsxh.TabIndex = 66;
            checkBox_xsxh.Text = "隐藏序号列";
            checkBox_xsxh.UseVisualStyleBackColor = true;
            // 
            // comboBox_djxs
            // 
            comboBox_djxs.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
            comboBox_djxs.FormattingEnabled = true;
            comboBox_djxs.Items.AddRange(new object[] { "0", "50", "100" });
            comboBox_djxs.Location = new Point(255, 94);
            comboBox_djxs.Margin = new Padding(4);
            comboBox_djxs.Name = "comboBox_djxs";
            comboBox_djxs.Size = new Size(59, 25);
            comboBox_djxs.TabIndex = 65;
            // 
            // checkBox_xsjtbh
            // 
            checkBox_xsjtbh.AutoSize = true;
            checkBox_xsjtbh.Location = new Point(34, 52);
            checkBox_xsjtbh.Margin = new Padding(4);
            checkBox_xsjtbh.Name = "checkBox_xsjtbh";
            checkBox_xsjtbh.Size = new Size(119, 19);
            checkBox_xsjtbh.TabIndex = 64;
            checkBox_xsjtbh.Text = "重复钢筋隐藏编号";
            checkBox_xsjtbh.UseVisualStyleBackColor = true;
            // 
            // textBox_mgcs
            // 
            textBox_mgcs.Font = new Font("微软雅黑", 10.5F, FontStyle.Regular, GraphicsUnit.Point, 0);
            textBox_mgcs.Location = new Point(359, 56);
            textBox_mgcs.Margin = new Padding(4);
            textBox_mgcs.Name = "textBox_mgcs";
            textBox_mgcs.ReadOnly = true;
            textBox_mgcs.Size = new Size(131, 27);
            textBox_mgcs.TabIndex = 63;
            textBox_mgcs.TextAlign = HorizontalAlignment.Center;
            // 
            // comboBox_tqd
            // 
            comboBox_tqd.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
            comboBox_tqd.FormattingEnabled = true;
            comboBox_tqd.Items.AddRange(new object[] { "100", "300", "600", "1000", "1600", "2000", "2600", "3000", "3500" });
            comboBox_tqd.Location = new Point(255, 56);
            comboBox_tqd.Margin = new Padding(4);
            comboBox_tqd.Name = "comboBox_tqd";
            comboBox_tqd.Size = new Size(59, 25);
            comboBox_tqd.TabIndex = 62;
            comboBox_tqd.SelectedIndexChanged += new EventHandler(comboBox_tqd_SelectedIndexChanged);
            // 
            // comboBox_kzdj
            // 
            comboBox_kzdj.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
            comboBox_kzdj.FormattingEnabled = true;
            comboBox_kzdj.Items.AddRange(new object[] { "0", "HPB300", "HRB335", "HRB400" });
            comboBox_kzdj.Location = new Point(255, 19);
            comboBox_kzdj.Margin = new Padding(4);
            comboBox_kzdj.Name = "comboBox_kzdj";
            comboBox_kzdj.Size = new Size(59, 25);
            comboBox_kzdj.TabIndex = 61;
            comboBox_kzdj.SelectedIndexChanged += new EventHandler(comboBox_kzdj_SelectedIndexChanged);
            // 
            // comboBox_xlcdqz
            // 
            comboBox_xlcdqz.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
            comboBox_xlcdqz.FormattingEnabled = true;
            comboBox_xlcdqz.Items.AddRange(new object[] { "0", "50", "100", "150" });
            comboBox_xlcdqz.Location = new Point(431, 131);
            comboBox_xlcdqz.Margin = new Padding(4);
            comboBox_xlcdqz.Name = "comboBox_xlcdqz";
            comboBox_xlcdqz.Size = new Size(59, 25);
            comboBox_xlcdqz.TabIndex = 59;
            comboBox_xlcdqz.SelectedIndexChanged += new EventHandler(comboBox_xlcdqz_SelectedIndexChanged);
            comboBox_xlcdqz.Leave += new EventHandler(comboBox_xlcdqz_Leave);
            // 
            // comboBox_cddw
            // 
            comboBox_cddw.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
            comboBox_cddw.FormattingEnabled = true;
            comboBox_cddw.Items.AddRange(new object[] { "0", "50", "100", "1000" });
            comboBox_cddw.Location = new Point(431, 94);
            comboBox_cddw.Margin = new Padding(4);
            comboBox_cddw.Name = "comboBox_cddw";
            comboBox_cddw.Size = new Size(59, 25);
            comboBox_cddw.TabIndex = 58;
            comboBox_cddw.SelectedIndexChanged += new EventHandler(comboBox_cddw_SelectedIndexChanged);
            // 
            // checkBox_kqyybb
            // 
            checkBox_kqyybb.AutoSize = true;
            checkBox_kqyybb.Location = new Point(34, 24);
            checkBox_kqyybb.Margin = new Padding(4);
            checkBox_kqyybb.Name = "checkBox_kqyybb";
            checkBox_kqyybb.Size = new Size(119, 19);
            checkBox_kqyybb.TabIndex = 57;
            checkBox_kqyybb.Text = "钢筋图号报表长";
            checkBox_kqyybb.UseVisualStyleBackColor = true;
            // 
            // checkBox_dyfm
            // 
            checkBox_dyfm.AutoSize = true;
            checkBox_dyfm.Location = new Point(43, 169);
            checkBox_dyfm.Margin = new Padding(4);
            checkBox_dyfm.Name = "checkBox_dyfm";
            checkBox_dyfm.Size = new Size(59, 34);
            checkBox_dyfm.TabIndex = 68;
            checkBox_dyfm.Text = "钢筋根\r\n数统计";
            checkBox_dyfm.UseVisualStyleBackColor = true;
            // 
            // checkBox_dysj
            // 
            checkBox_dysj.AutoSize = true;
            checkBox_dysj.Location = new Point(288, 169);
            checkBox_dysj.Margin = new Padding(4);
            checkBox_dysj.Name = "checkBox_dysj";
            checkBox_dysj.Size = new Size(59, 34);
            checkBox_dysj.TabIndex = 67;
            checkBox_dysj.Text = "钢筋下\r\n料单";
            checkBox_dysj.UseVisualStyleBackColor = true;
            // 
            // checkBox_dyzl
            // 
            checkBox_dyzl.AutoSize = true;
            checkBox_dyzl.Location = new Point(430, 169);
            checkBox_dyzl.Margin = new Padding(4);
            checkBox_dyzl.Name = "checkBox_dyzl";
            checkBox_dyzl.Size = new Size(59, 34);
            checkBox_dyzl.TabIndex = 66;
            checkBox_dyzl.Text = "料牌正\r\n面显示";
            checkBox_dyzl.UseVisualStyleBackColor = true;
            // 
            // textBox_yj
            // 
            textBox_yj.Location = new Point(114, 60);
            textBox_yj.Margin = new Padding(4);
            textBox_yj.Name = "textBox_yj";
            textBox_yj.Size = new Size(376, 25);
            textBox_yj.TabIndex = 65;
            textBox_yj.TextAlign = HorizontalAlignment.Center;
            // 
            // textBox_bt
            // 
            textBox_bt.Location = new Point(114, 25);
            textBox_bt.Margin = new Padding(4);
            textBox_bt.Name = "textBox_bt";
            textBox_bt.Size = new Size(376, 25);
            textBox_bt.TabIndex = 64;
            textBox_bt.Text = "钢筋加工图 ";
            textBox_bt.TextAlign = HorizontalAlignment.Center;
            // 
            // checkBox_dymgz
            // 
            checkBox_dymgz.AutoSize = true;
            checkBox_dymgz.Location = new Point(201, 169);
            checkBox_dymgz.Margin = new Padding(4);
            checkBox_dymgz.Name = "checkBox_dymgz";
            checkBox_dymgz.Size = new Size(75, 34);
            checkBox_dymgz.TabIndex = 54;
            checkBox_dymgz.Text = "图名钢筋\r\n种类";
            checkBox_dymgz.UseVisualStyleBackColor = true;
            // 
            // tabControl1
            // 
            tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            tabControl1.Controls.Add(tabPage1);
            tabControl1.Controls.Add(tabPage2);
            tabControl1.Controls.Add(tabPage3);
            tabControl1.Controls.Add(tabPage4);
            tabControl1.Location = new Point(17, 15);
            tabControl1.Margin = new Padding(4);
            tabControl1.Name = "tabControl1";
            tabControl1.SelectedIndex = 0;
            tabControl1.Size = new Size(616, 450);
            tabControl1.TabIndex = 13;
            // 
            // tabPage1
            // 
            tabPage1.BackColor = SystemColors.Control;
            tabPage1.Controls.Add(groupBox2);
            tabPage1.Controls.Add(groupBox1);
            tabPage1.Location = new Point(4, 25);
            tabPage1.Margin = new Padding(4);
            tabPage1.Name = "tabPage1";
            tabPage1.Padding = new Padding(4);
            tabPage1.Size = new Size(608, 421);
            tabPage1.TabIndex = 0;
            tabPage1.Text = "图框";
            // 
            // groupBox2
            // 
            groupBox2.Controls.Add(checkBox_dyfm);
            groupBox2.Controls.Add(checkBox_sfhx);
            groupBox2.Controls.Add(checkBox_dycd);
            groupBox2.Controls.Add(label34);
            groupBox2.Controls.Add(label33);
            groupBox2.Controls.Add(label29);
            groupBox2.Controls.Add(textBox_ymybj);
            groupBox2.Controls.Add(textBox_ymzbj);
            groupBox2.Controls.Add(textBox_ymxbj);
            groupBox2.Controls.Add(textBox_dyhfgx);
            groupBox2.Controls.Add(checkBox_dymgz);
            groupBox2.Controls.Add(checkBox_spjz);
            groupBox2.Controls.Add(label30);
            groupBox2.Controls.Add(checkBox_myybt);
            groupBox2.Controls.Add(checkBox_dyzl);
            groupBox2.Controls.Add(checkBox_dysj);
            groupBox2.Controls.Add(label2);
            groupBox2.Controls.Add(textBox_yj);
            groupBox2.Controls.Add(textBox_bt);
            groupBox2.Controls.Add(textBox_ymsbj);
            groupBox2.Controls.Add(label3);
            groupBox2.Controls.Add(label11);
            groupBox2.Controls.Add(checkBox_sfA4);
            groupBox2.Location = new Point(40, 187);
            groupBox2.Margin = new Padding(4);
            groupBox2.Name = "groupBox2";
            groupBox2.Padding = new Padding(4);
            groupBox2.Size = new Size(525, 215);
            groupBox2.TabIndex = 14;
            groupBox2.TabStop = false;
            // 
            // checkBox_sfhx
            // 
            checkBox_sfhx.AutoSize = true;
            checkBox_sfhx.Location = new Point(43, 148);
            checkBox_sfhx.Margin = new Padding(4);
            checkBox_sfhx.Name = "checkBox_sfhx";
            checkBox_sfhx.Size = new Size(59, 19);
            checkBox_sfhx.TabIndex = 110;
            checkBox_sfhx.Text = "横版";
            checkBox_sfhx.UseVisualStyleBackColor = true;
            // 
            // checkBox_dycd
            // 
            checkBox_dycd.AutoSize = true;
            checkBox_dycd.Location = new Point(359, 169);
            checkBox_dycd.Margin = new Padding(4);
            checkBox_dycd.Name = "checkBox_dycd";
            checkBox_dycd.Size = new Size(59, 34);
            checkBox_dycd.TabIndex = 109;
            checkBox_dycd.Text = "打印\r\n材料表";
            checkBox_dycd.UseVisualStyleBackColor = true;
            // 
            // label34
            // 
            label34.AutoSize = true;
            label34.Location = new Point(315, 140);
            label34.Margin = new Padding(4, 0, 4, 0);
            label34.Name = "label34";
            label34.Size = new Size(22, 15);
            label34.TabIndex = 108;
            label34.Text = "主";
            // 
            // label33
            // 
            label33.AutoSize = true;
            label33.Location = new Point(245, 140);
            label33.Margin = new Padding(4, 0, 4, 0);
            label33.Name = "label33";
            label33.Size = new Size(22, 15);
            label33.TabIndex = 107;
            label33.Text = "修";
            // 
            // label29
            // 
            label29.AutoSize = true;
            label29.Location = new Point(175, 140);
            label29.Margin = new Padding(4, 0, 4, 0);
            label29.Name = "label29";
            label29.Size = new Size(22, 15);
            label29.TabIndex = 106;
            label29.Text = "校";
            // 
            // textBox_ymybj
            // 
            textBox_ymybj.Location = new Point(341, 134);
            textBox_ymybj.Margin = new Padding(4);
            textBox_ymybj.Name = "textBox_ymybj";
            textBox_ymybj.Size = new Size(35, 25);
            textBox_ymybj.TabIndex = 105;
            textBox_ymybj.Text = "2";
            textBox_ymybj.TextAlign = HorizontalAlignment.Center;
            // 
            // textBox_ymzbj
            // 
            textBox_ymzbj.Location = new Point(271, 134);
            textBox_ymzbj.Margin = new Padding(4);
            textBox_ymzbj.Name = "textBox_ymzbj";
            textBox_ymzbj.Size = new Size(35, 25);
            textBox_ymzbj.TabIndex = 104;
            textBox_ymzbj.Text = "2";
            textBox_ymzbj.TextAlign = HorizontalAlignment.Center;
            // 
            // textBox_ymxbj
            // 
            textBox_ymxbj.Location = new Point(201, 134);
            textBox_ymxbj.Margin = new Padding(4);
            textBox_ymxbj.Name = "textBox_ymxbj";
            textBox_ymxbj.Size = new Size(35, 25);
            textBox_ymxbj.TabIndex = 103;
            textBox_ymxbj.Text = "2";
            textBox_ymxbj.TextAlign = HorizontalAlignment.Center;
            // 
            // textBox_dyhfgx
            // 
            textBox_dyhfgx.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            textBox_dyhfgx.Location = new Point(113, 95);
            textBox_dyhfgx.Margin = new Padding(4);
            textBox_dyhfgx.Name = "textBox_dyhfgx";
            textBox_dyhfgx.Size = new Size(377, 25);
            textBox_dyhfgx.TabIndex = 102;
            textBox_dyhfgx.Text = "华方钢筋";
            textBox_dyhfgx.TextAlign = HorizontalAlignment.Center;
            textBox_dyhfgx.Validating += new System.ComponentModel.CancelEventHandler(textBox_dyhfgx_Validating);
            // 
            // checkBox_spjz
            // 
            checkBox_spjz.AutoSize = true;
            checkBox_spjz.Location = new Point(401, 139);
            checkBox_spjz.Margin = new Padding(4);
            checkBox_spjz.Name = "checkBox_spjz";
            checkBox_spjz.Size = new Size(89, 19);
            checkBox_spjz.TabIndex = 72;
            checkBox_spjz.Text = "四排居中";
            checkBox_spjz.UseVisualStyleBackColor = true;
            // 
            // label30
            // 
            label30.AutoSize = true;
            label30.Location = new Point(35, 92);
            label30.Margin = new Padding(4, 0, 4, 0);
            label30.Name = "label30";
            label30.Size = new Size(67, 30);
            label30.TabIndex = 101;
            label30.Text = "单元\r\n汇峰供稿";
            // 
            // checkBox_myybt
            // 
            checkBox_myybt.AutoSize = true;
            checkBox_myybt.Location = new Point(114, 169);
            checkBox_myybt.Margin = new Padding(4);
            checkBox_myybt.Name = "checkBox_myybt";
            checkBox_myybt.Size = new Size(75, 34);
            checkBox_myybt.TabIndex = 69;
            checkBox_myybt.Text = "料牌用\r\n图标题";
            checkBox_myybt.UseVisualStyleBackColor = true;
            // 
            // textBox_ymsbj
            // 
            textBox_ymsbj.Location = new Point(131, 134);
            textBox_ymsbj.Margin = new Padding(4);
            textBox_ymsbj.Name = "textBox_ymsbj";
            textBox_ymsbj.Size = new Size(35, 25);
            textBox_ymsbj.TabIndex = 71;
            textBox_ymsbj.Text = "2";
            textBox_ymsbj.TextAlign = HorizontalAlignment.Center;
            // 
            // label11
            // 
            label11.AutoSize = true;
            label11.Location = new Point(105, 140);
            label11.Margin = new Padding(4, 0, 4, 0);
            label11.Name = "label11";
            label11.Size = new Size(22, 15);
            label11.TabIndex = 70;
            label11.Text = "申";
            // 
            // checkBox_sfA4
            // 
            checkBox_sfA4.AutoSize = true;
            checkBox_sfA4.Location = new Point(43, 125);
            checkBox_sfA4.Margin = new Padding(4);
            checkBox_sfA4.Name = "checkBox_sfA4";
            checkBox_sfA4.Size = new Size(53, 19);
            checkBox_sfA4.TabIndex = 111;
            checkBox_sfA4.Text = "A4纸";
            checkBox_sfA4.UseVisualStyleBackColor = true;
            // 
            // groupBox1
            // 
            groupBox1.Controls.Add(checkBox_xszl);
            groupBox1.Controls.Add(label9);
            groupBox1.Controls.Add(checkBox_xsxh);
            groupBox1.Controls.Add(label4);
            groupBox1.Controls.Add(checkBox_kqyybb);
            groupBox1.Controls.Add(checkBox_xsjtbh);
            groupBox1.Controls.Add(label5);
            groupBox1.Controls.Add(checkBox_xszgs);
            groupBox1.Controls.Add(label10);
            groupBox1.Controls.Add(label1);
            groupBox1.Controls.Add(comboBox_djxs);
            groupBox1.Controls.Add(textBox_mgcs);
            groupBox1.Controls.Add(label8);
            groupBox1.Controls.Add(comboBox_cddw);
            groupBox1.Controls.Add(comboBox_tqd);
            groupBox1.Controls.Add(comboBox_kzdj);
            groupBox1.Controls.Add(comboBox_xlcdqz);
            groupBox1.Controls.Add(label7);
            groupBox1.Controls.Add(comboBox_jtcdqz);
            groupBox1.Location = new Point(40, 9);
            groupBox1.Margin = new Padding(4);
            groupBox1.Name = "groupBox1";
            groupBox1.Padding = new Padding(4);
            groupBox1.Size = new Size(525, 170);
            groupBox1.TabIndex = 14;
            groupBox1.TabStop = false;
            // 
            // checkBox_xszl
            // 
            checkBox_xszl.AutoSize = true;
            checkBox_xszl.Location = new Point(34, 138);
            checkBox_xszl.Margin = new Padding(4);
            checkBox_xszl.Name = "checkBox_xszl";
            checkBox_xszl.Size = new Size(89, 19);
            checkBox_xszl.TabIndex = 70;
            checkBox_xszl.Text = "隐藏重量";
            checkBox_xszl.UseVisualStyleBackColor = true;
            // 
            // tabPage2
            // 
            tabPage2.BackColor = SystemColors.Control;
            tabPage2.Controls.Add(label_dczlb);
            tabPage2.Controls.Add(textBox6);
            tabPage2.Controls.Add(progressBar1);
            tabPage2.Controls.Add(重算);
            tabPage2.Controls.Add(textBox5);
            tabPage2.Controls.Add(textBox4);
            tabPage2.Controls.Add(textBox3);
            tabPage2.Controls.Add(textBox2);
            tabPage2.Controls.Add(textBox1);
            tabPage2.Controls.Add(label6);
            tabPage2.Controls.Add(MainTable);
            tabPage2.Location = new Point(4, 25);
            tabPage2.Margin = new Padding(4);
            tabPage2.Name = "tabPage2";
            tabPage2.Padding = new Padding(4);
            tabPage2.Size = new Size(608, 421);
            tabPage2.TabIndex = 1;
            tabPage2.Text = "统计";
            // 
            // label_dczlb
            // 
            label_dczlb.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            label_dczlb.AutoSize = true;
            label_dczlb.ForeColor = Color.Blue;
            label_dczlb.Location = new Point(586, 15);
            label_dczlb.Margin = new Padding(4, 0, 4, 0);
            label_dczlb.Name = "label_dczlb";
            label_dczlb.Size = new Size(15, 15);
            label_dczlb.TabIndex = 113;
            label_dczlb.Text = "...";
            label_dczlb.Visible = false;
            label_dczlb.Click += new EventHandler(label_dczlb_Click);
            // 
            // textBox6
            // 
            textBox6.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            textBox6.Location = new Point(485, 9);
            textBox6.Margin = new Padding(4);
            textBox6.Name = "textBox6";
            textBox6.Size = new Size(97, 25);
            textBox6.TabIndex = 22;
            textBox6.TextAlign = HorizontalAlignment.Center;
            textBox6.Validating += new System.ComponentModel.CancelEventHandler(textBox1_Validating);
            // 
            // progressBar1
            // 
            progressBar1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            progressBar1.Location = new Point(7, 402);
            progressBar1.Margin = new Padding(4);
            progressBar1.Name = "progressBar1";
            progressBar1.Size = new Size(590, 15);
            progressBar1.TabIndex = 20;
            // 
            // 重算
            // 
            重算.Location = new Point(5, 6);
            重算.Margin = new Padding(4);
            重算.Name = "重算";
            重算.Size = new Size(53, 29);
            重算.TabIndex = 19;
            重算.Text = "重算";
            重算.UseVisualStyleBackColor = true;
            重算.Click += new EventHandler(重算_Click);
            // 
            // textBox5
            // 
            textBox5.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            textBox5.Location = new Point(425, 9);
            textBox5.Margin = new Padding(4);
            textBox5.Name = "textBox5";
            textBox5.Size = new Size(52, 25);
            textBox5.TabIndex = 18;
            textBox5.TextAlign = HorizontalAlignment.Center;
            textBox5.Validating += new System.ComponentModel.CancelEventHandler(textBox1_Validating);
            // 
            // textBox4
            // 
            textBox4.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            textBox4.Location = new Point(367, 9);
            textBox4.Margin = new Padding(4);
            textBox4.Name = "textBox4";
            textBox4.Size = new Size(52, 25);
            textBox4.TabIndex = 15;
            textBox4.TextAlign = HorizontalAlignment.Center;
            textBox4.Validating += new System.ComponentModel.CancelEventHandler(textBox1_Validating);
            // 
            // textBox3
            // 
            textBox3.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            textBox3.Location = new Point(309, 9);
            textBox3.Margin = new Padding(4);
            textBox3.Name = "textBox3";
            textBox3.Size = new Size(52, 25);
            textBox3.TabIndex = 14;
            textBox3.TextAlign = HorizontalAlignment.Center;
            textBox3.Validating += new System.ComponentModel.CancelEventHandler(textBox1_Validating);
            // 
            // textBox2
            // 
            textBox2.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            textBox2.Location = new Point(251, 9);
            textBox2.Margin = new Padding(4);
            textBox2.Name = "textBox2";
            textBox2.Size = new Size(52, 25);
            textBox2.TabIndex = 13;
            textBox2.TextAlign = HorizontalAlignment.Center;
            textBox2.Validating += new System.ComponentModel.CancelEventHandler(textBox1_Validating);
            // 
            // textBox1
            // 
            textBox1.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            textBox1.Location = new Point(193, 9);
            textBox1.Margin = new Padding(4);
            textBox1.Name = "textBox1";
            textBox1.Size = new Size(52, 25);
            textBox1.TabIndex = 12;
            textBox1.TextAlign = HorizontalAlignment.Center;
            textBox1.Validating += new System.ComponentModel.CancelEventHandler(textBox1_Validating);
            // 
            // label6
            // 
            label6.AutoSize = true;
            label6.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            label6.Location = new Point(61, 14);
            label6.Margin = new Padding(4, 0, 4, 0);
            label6.Name = "label6";
            label6.Size = new Size(129, 15);
            label6.TabIndex = 16;
            label6.Text = "单项验收重量≥";
            // 
            // tabPage3
            // 
            tabPage3.BackColor = SystemColors.Control;
            tabPage3.Controls.Add(steelRatioTextBox);
            tabPage3.Controls.Add(checkBox_blfmbz);
            tabPage3.Controls.Add(textBox_jtxs);
            tabPage3.Controls.Add(label28);
            tabPage3.Controls.Add(checkBox_hbxtfd);
            tabPage3.Controls.Add(checkBox_fzblgs);
            tabPage3.Controls.Add(checkBox_fzblgg);
            tabPage3.Controls.Add(groupBox4);
            tabPage3.Controls.Add(groupBox3);
            tabPage3.Controls.Add(checkBox_gjfhzh);
            tabPage3.Location = new Point(4, 25);
            tabPage3.Margin = new Padding(4);
            tabPage3.Name = "tabPage3";
            tabPage3.Padding = new Padding(4);
            tabPage3.Size = new Size(608, 421);
            tabPage3.TabIndex = 2;
            tabPage3.Text = "钢筋";
            // 
            // steelRatioTextBox
            // 
            steelRatioTextBox.CharacterCasing = CharacterCasing.Upper;
            steelRatioTextBox.Font = new Font("微软雅黑", 13.8F, FontStyle.Regular, GraphicsUnit.Point, 0);
            steelRatioTextBox.Location = new Point(464, 191);
            steelRatioTextBox.Margin = new Padding(4);
            steelRatioTextBox.Name = "textBox_gjfhzh";
            steelRatioTextBox.Size = new Size(103, 34);
            steelRatioTextBox.TabIndex = 75;
            steelRatioTextBox.Text = "OPEX";
            steelRatioTextBox.TextAlign = HorizontalAlignment.Center;
            steelRatioTextBox.Validating += new System.ComponentModel.CancelEventHandler(textBox_gjfhzh_Validating);
            // 
            // checkBox_blfmbz
            // 
            checkBox_blfmbz.AutoSize = true;
            checkBox_blfmbz.Location = new Point(337, 86);
            checkBox_blfmbz.Margin = new Padding(4);
            checkBox_blfmbz.Name = "checkBox_blfmbz";
            checkBox_blfmbz.Size = new Size(164, 19);
            checkBox_blfmbz.TabIndex = 99;
            checkBox_blfmbz.Text = "变量在符描标注";
            checkBox_blfmbz.UseVisualStyleBackColor = true;
            // 
            // textBox_jtxs
            // 
            textBox_jtxs.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            textBox_jtxs.Location = new Point(338, 163);
            textBox_jtxs.Margin = new Padding(4);
            textBox_jtxs.Name = "textBox_jtxs";
            textBox_jtxs.Size = new Size(229, 25);
            textBox_jtxs.TabIndex = 97;
            textBox_jtxs.Text = "*是速,#证,@文";
            textBox_jtxs.TextAlign = HorizontalAlignment.Center;
            textBox_jtxs.Validating += new System.ComponentModel.CancelEventHandler(textBox_jtxs_Validating);
            // 
            // label28
            // 
            label28.AutoSize = true;
            label28.Location = new Point(335, 143);
            label28.Margin = new Padding(4, 0, 4, 0);
            label28.Name = "label28";
            label28.Size = new Size(97, 15);
            label28.TabIndex = 75;
            label28.Text = "加筋图例标记";
            // 
            // checkBox_hbxtfd
            // 
            checkBox_hbxtfd.AutoSize = true;
            checkBox_hbxtfd.Location = new Point(337, 113);
            checkBox_hbxtfd.Margin = new Padding(4);
            checkBox_hbxtfd.Name = "checkBox_hbxtfd";
            checkBox_hbxtfd.Size = new Size(179, 19);
            checkBox_hbxtfd.TabIndex = 96;
            checkBox_hbxtfd.Text = "横板，向下图符朝下";
            checkBox_hbxtfd.UseVisualStyleBackColor = true;
            // 
            // checkBox_fzblgs
            // 
            checkBox_fzblgs.AutoSize = true;
            checkBox_fzblgs.Location = new Point(337, 59);
            checkBox_fzblgs.Margin = new Padding(4);
            checkBox_fzblgs.Name = "checkBox_fzblgs";
            checkBox_fzblgs.Size = new Size(119, 19);
            checkBox_fzblgs.TabIndex = 95;
            checkBox_fzblgs.Text = "反转避雷根数 ";
            checkBox_fzblgs.UseVisualStyleBackColor = true;
            // 
            // checkBox_fzblgg
            // 
            checkBox_fzblgg.AutoSize = true;
            checkBox_fzblgg.Location = new Point(337, 32);
            checkBox_fzblgg.Margin = new Padding(4);
            checkBox_fzblgg.Name = "checkBox_fzblgg";
            checkBox_fzblgg.Size = new Size(119, 19);
            checkBox_fzblgg.TabIndex = 75;
            checkBox_fzblgg.Text = "反转避雷钢个数";
            checkBox_fzblgg.UseVisualStyleBackColor = true;
            // 
            // groupBox4
            // 
            groupBox4.Controls.Add(砼含钢量);
            groupBox4.Controls.Add(label14);
            groupBox4.Controls.Add(checkBox_dysjcsj);
            groupBox4.Controls.Add(label16);
            groupBox4.Controls.Add(textBox_dgjzxzj);
            groupBox4.Controls.Add(label15);
            groupBox4.Controls.Add(label12);
            groupBox4.Controls.Add(textBox_dgjzdcd);
            groupBox4.Controls.Add(label13);
            groupBox4.Controls.Add(textBox_dgjzxcd);
            groupBox4.Controls.Add(textBox_xgjzdgs);
            groupBox4.Controls.Add(textBox_dgjzdgs);
            groupBox4.Location = new Point(28, 12);
            groupBox4.Margin = new Padding(4);
            groupBox4.Name = "groupBox4";
            groupBox4.Padding = new Padding(4);
            groupBox4.Size = new Size(261, 212);
            groupBox4.TabIndex = 94;
            groupBox4.TabStop = false;
            // 
            // 砼含钢量
            // 
            砼含钢量.Location = new Point(35, 176);
            砼含钢量.Margin = new Padding(4);
            砼含钢量.Name = "砼含钢量";
            砼含钢量.Size = new Size(91, 28);
            砼含钢量.TabIndex = 102;
            砼含钢量.Text = "砼含钢量";
            砼含钢量.UseVisualStyleBackColor = true;
            砼含钢量.Click += new EventHandler(砼含钢量_Click);
            // 
            // label14
            // 
            label14.AutoSize = true;
            label14.Location = new Point(24, 91);
            label14.Margin = new Padding(4, 0, 4, 0);
            label14.Name = "label14";
            label14.Size = new Size(112, 15);
            label14.TabIndex = 72;
            label14.Text = "等根距取值模数";
            // 
            // checkBox_dysjcsj
            // 
            checkBox_dysjcsj.AutoSize = true;
            checkBox_dysjcsj.Location = new Point(32, 1);
            checkBox_dysjcsj.Margin = new Padding(4);
            checkBox_dysjcsj.Name = "checkBox_dysjcsj";
            checkBox_dysjcsj.Size = new Size(134, 19);
            checkBox_dysjcsj.TabIndex = 58;
            checkBox_dysjcsj.Text = "电算输结点共用分";
            checkBox_dysjcsj.UseVisualStyleBackColor = true;
            // 
            // label16
            // 
            label16.AutoSize = true;
            label16.Location = new Point(24, 153);
            label16.Margin = new Padding(4, 0, 4, 0);
            label16.Name = "label16";
            label16.Size = new Size(112, 15);
            label16.TabIndex = 74;
            label16.Text = "间距\x2579钢个数";
            // 
            // textBox_dgjzxzj
            // 
            textBox_dgjzxzj.Location = new Point(151, 26);
            textBox_dgjzxzj.Margin = new Padding(4);
            textBox_dgjzxzj.Name = "textBox_dgjzxzj";
            textBox_dgjzxzj.Size = new Size(76, 25);
            textBox_dgjzxzj.TabIndex = 66;
            textBox_dgjzxzj.TextAlign = HorizontalAlignment.Center;
            textBox_dgjzxzj.Validating += new System.ComponentModel.CancelEventHandler(textBox_dgjzxzj_Validating);
            // 
            // label15
            // 
            label15.AutoSize = true;
            label15.Location = new Point(24, 122);
            label15.Margin = new Padding(4, 0, 4, 0);
            label15.Name = "label15";
            label15.Size = new Size(112, 15);
            label15.TabIndex = 73;
            label15.Text = "间距\x2579钢根数";
            // 
            // label12
            // 
            label12.AutoSize = true;
            label12.Location = new Point(24, 29);
            label12.Margin = new Padding(4, 0, 4, 0);
            label12.Name = "label12";
            label12.Size = new Size(112, 15);
            label12.TabIndex = 65;
            label12.Text = "电钢筋最小长度";
            // 
            // textBox_dgjzdcd
            // 
            textBox_dgjzdcd.Location = new Point(151, 57);
            textBox_dgjzdcd.Margin = new Padding(4);
            textBox_dgjzdcd.Name = "textBox_dgjzdcd";
            textBox_dgjzdcd.Size = new Size(76, 25);
            textBox_dgjzdcd.TabIndex = 67;
            textBox_dgjzdcd.TextAlign = HorizontalAlignment.Center;
            textBox_dgjzdcd.Validating += new System.ComponentModel.CancelEventHandler(textBox_dgjzdcd_Validating);
            // 
            // label13
            // 
            label13.AutoSize = true;
            label13.Location = new Point(24, 60);
            label13.Margin = new Padding(4, 0, 4, 0);
            label13.Name = "label13";
            label13.Size = new Size(112, 15);
            label13.TabIndex = 71;
            label13.Text = "可弯曲点/偏距";
            // 
            // textBox_dgjzxcd
            // 
            textBox_dgjzxcd.Location = new Point(151, 88);
            textBox_dgjzxcd.Margin = new Padding(4);
            textBox_dgjzxcd.Name = "textBox_dgjzxcd";
            textBox_dgjzxcd.Size = new Size(76, 25);
            textBox_dgjzxcd.TabIndex = 68;
            textBox_dgjzxcd.TextAlign = HorizontalAlignment.Center;
            textBox_dgjzxcd.Validating += new System.ComponentModel.CancelEventHandler(textBox_dgjzxcd_Validating);
            // 
            // textBox_xgjzdgs
            // 
            textBox_xgjzdgs.Location = new Point(151, 150);
            textBox_xgjzdgs.Margin = new Padding(4);
            textBox_xgjzdgs.Name = "textBox_xgjzdgs";
            textBox_xgjzdgs.Size = new Size(76, 25);
            textBox_xgjzdgs.TabIndex = 70;
            textBox_xgjzdgs.TextAlign = HorizontalAlignment.Center;
            textBox_xgjzdgs.Validating += new System.ComponentModel.CancelEventHandler(textBox_xgjzdgs_Validating);
            // 
            // textBox_dgjzdgs
            // 
            textBox_dgjzdgs.Location = new Point(151, 119);
            textBox_dgjzdgs.Margin = new Padding(4);
            textBox_dgjzdgs.Name = "textBox_dgjzdgs";
            textBox_dgjzdgs.Size = new Size(76, 25);
            textBox_dgjzdgs.TabIndex = 69;
            textBox_dgjzdgs.TextAlign = HorizontalAlignment.Center;
            textBox_dgjzdgs.Validating += new System.ComponentModel.CancelEventHandler(textBox_dgjzdgs_Validating);
            // 
            // groupBox3
            // 
            groupBox3.Controls.Add(当前列序);
            groupBox3.Controls.Add(button_Reset2);
            groupBox3.Controls.Add(原始列宽);
            groupBox3.Controls.Add(button_Save);
            groupBox3.Controls.Add(button_Reset);
            groupBox3.Controls.Add(label27);
            groupBox3.Controls.Add(tb_jietoushuoming);
            groupBox3.Controls.Add(tb_beizhu);
            groupBox3.Controls.Add(label26);
            groupBox3.Controls.Add(label17);
            groupBox3.Controls.Add(label25);
            groupBox3.Controls.Add(tb_goujianmingcheng);
            groupBox3.Controls.Add(tb_zhongliang);
            groupBox3.Controls.Add(tb_gangjinjiantu);
            groupBox3.Controls.Add(label24);
            groupBox3.Controls.Add(label18);
            groupBox3.Controls.Add(tb_zonggenshu);
            groupBox3.Controls.Add(tb_bianhao);
            groupBox3.Controls.Add(label23);
            groupBox3.Controls.Add(label19);
            groupBox3.Controls.Add(tb_genshujianshu);
            groupBox3.Controls.Add(tb_xuhao);
            groupBox3.Controls.Add(label22);
            groupBox3.Controls.Add(label20);
            groupBox3.Controls.Add(tb_xialiaochangdu);
            groupBox3.Controls.Add(tb_jibiezhijing);
            groupBox3.Controls.Add(label21);
            groupBox3.Location = new Point(28, 232);
            groupBox3.Margin = new Padding(4);
            groupBox3.Name = "groupBox3";
            groupBox3.Padding = new Padding(4);
            groupBox3.Size = new Size(551, 168);
            groupBox3.TabIndex = 93;
            groupBox3.TabStop = false;
            groupBox3.Text = "预留表格列";
            // 
            // 当前列序
            // 
            当前列序.Location = new Point(316, 113);
            当前列序.Margin = new Padding(4);
            当前列序.Name = "当前列序";
            当前列序.Size = new Size(90, 31);
            当前列序.TabIndex = 101;
            当前列序.Text = "当前列序";
            当前列序.UseVisualStyleBackColor = true;
            当前列序.Click += new EventHandler(当前列序_Click);
            // 
            // button_Reset2
            // 
            button_Reset2.Location = new Point(228, 113);
            button_Reset2.Margin = new Padding(4);
            button_Reset2.Name = "button_Reset2";
            button_Reset2.Size = new Size(80, 31);
            button_Reset2.TabIndex = 100;
            button_Reset2.Text = "重设列宽";
            button_Reset2.UseVisualStyleBackColor = true;
            button_Reset2.Click += new EventHandler(button_Reset2_Click);
            // 
            // 原始列宽
            // 
            原始列宽.Location = new Point(42, 113);
            原始列宽.Margin = new Padding(4);
            原始列宽.Name = "原始列宽";
            原始列宽.Size = new Size(90, 31);
            原始列宽.TabIndex = 99;
            原始列宽.Text = "原始列宽";
            原始列宽.UseVisualStyleBackColor = true;
            原始列宽.Click += new EventHandler(原始列宽_Click);
            // 
            // button_Save
            // 
            button_Save.Location = new Point(414, 113);
            button_Save.Margin = new Padding(4);
            button_Save.Name = "button_Save";
            button_Save.Size = new Size(90, 31);
            button_Save.TabIndex = 98;
            button_Save.Text = "保存设计";
            button_Save.UseVisualStyleBackColor = true;
            button_Save.Click += new EventHandler(button_Save_Click);
            // 
            // button_Reset
            // 
            button_Reset.Location = new Point(140, 113);
            button_Reset.Margin = new Padding(4);
            button_Reset.Name = "button_Reset";
            button_Reset.Size = new Size(80, 31);
            button_Reset.TabIndex = 97;
            button_Reset.Text = "重设平铺";
            button_Reset.UseVisualStyleBackColor = true;
            button_Reset.Click += new EventHandler(button_Reset_Click);
            // 
            // label27
            // 
            label27.AutoSize = true;
            label27.Location = new Point(397, 41);
            label27.Margin = new Padding(4, 0, 4, 0);
            label27.Name = "label27";
            label27.Size = new Size(37, 15);
            label27.TabIndex = 96;
            label27.Text = "备注";
            // 
            // tb_jietoushuoming
            // 
            tb_jietoushuoming.Location = new Point(488, 74);
            tb_jietoushuoming.Margin = new Padding(4);
            tb_jietoushuoming.Name = "tb_jietoushuoming";
            tb_jietoushuoming.Size = new Size(36, 25);
            tb_jietoushuoming.TabIndex = 95;
            tb_jietoushuoming.Text = " ";
            tb_jietoushuoming.TextAlign = HorizontalAlignment.Center;
            // 
            // tb_beizhu
            // 
            tb_beizhu.Location = new Point(442, 74);
            tb_beizhu.Margin = new Padding(4);
            tb_beizhu.Name = "tb_beizhu";
            tb_beizhu.Size = new Size(36, 25);
            tb_beizhu.TabIndex = 94;
            tb_beizhu.Text = " ";
            tb_beizhu.TextAlign = HorizontalAlignment.Center;
            // 
            // label26
            // 
            label26.AutoSize = true;
            label26.Location = new Point(120, 41);
            label26.Margin = new Padding(4, 0, 4, 0);
            label26.Name = "label26";
            label26.Size = new Size(37, 15);
            label26.TabIndex = 93;
            label26.Text = "名称";
            // 
            // label17
            // 
            label17.AutoSize = true;
            label17.Location = new Point(29, 34);
            label17.Margin = new Padding(4, 0, 4, 0);
            label17.Name = "label17";
            label17.Size = new Size(37, 30);
            label17.TabIndex = 76;
            label17.Text = " 序号";
            // 
            // label25
            // 
            label25.AutoSize = true;
            label25.Location = new Point(485, 34);
            label25.Margin = new Padding(4, 0, 4, 0);
            label25.Name = "label25";
            label25.Size = new Size(37, 30);
            label25.TabIndex = 92;
            label25.Text = "结头\r\n说明";
            // 
            // tb_goujianmingcheng
            // 
            tb_goujianmingcheng.Location = new Point(28, 74);
            tb_goujianmingcheng.Margin = new Padding(4);
            tb_goujianmingcheng.Name = "tb_goujianmingcheng";
            tb_goujianmingcheng.Size = new Size(36, 25);
            tb_goujianmingcheng.TabIndex = 75;
            tb_goujianmingcheng.Text = " ";
            tb_goujianmingcheng.TextAlign = HorizontalAlignment.Center;
            // 
            // tb_zhongliang
            // 
            tb_zhongliang.Location = new Point(397, 74);
            tb_zhongliang.Margin = new Padding(4);
            tb_zhongliang.Name = "tb_zhongliang";
            tb_zhongliang.Size = new Size(36, 25);
            tb_zhongliang.TabIndex = 91;
            tb_zhongliang.Text = " ";
            tb_zhongliang.TextAlign = HorizontalAlignment.Center;
            // 
            // tb_gangjinjiantu
            // 
            tb_gangjinjiantu.Location = new Point(73, 74);
            tb_gangjinjiantu.Margin = new Padding(4);
            tb_gangjinjiantu.Name = "tb_gangjinjiantu";
            tb_gangjinjiantu.Size = new Size(36, 25);
            tb_gangjinjiantu.TabIndex = 77;
            tb_gangjinjiantu.Text = " ";
            tb_gangjinjiantu.TextAlign = HorizontalAlignment.Center;
            // 
            // label24
            // 
            label24.AutoSize = true;
            label24.Location = new Point(442, 41);
            label24.Margin = new Padding(4, 0, 4, 0);
            label24.Name = "label24";
            label24.Size = new Size(37, 15);
            label24.TabIndex = 90;
            label24.Text = "重量";
            // 
            // label18
            // 
            label18.AutoSize = true;
            label18.Location = new Point(73, 34);
            label18.Margin = new Padding(4, 0, 4, 0);
            label18.Name = "label18";
            label18.Size = new Size(37, 30);
            label18.TabIndex = 78;
            label18.Text = "钢筋\r\n简图";
            // 
            // tb_zonggenshu
            // 
            tb_zonggenshu.Location = new Point(350, 74);
            tb_zonggenshu.Margin = new Padding(4);
            tb_zonggenshu.Name = "tb_zonggenshu";
            tb_zonggenshu.Size = new Size(36, 25);
            tb_zonggenshu.TabIndex = 89;
            tb_zonggenshu.Text = " ";
            tb_zonggenshu.TextAlign = HorizontalAlignment.Center;
            // 
            // tb_bianhao
            // 
            tb_bianhao.Location = new Point(118, 74);
            tb_bianhao.Margin = new Padding(4);
            tb_bianhao.Name = "tb_bianhao";
            tb_bianhao.Size = new Size(36, 25);
            tb_bianhao.TabIndex = 79;
            tb_bianhao.Text = " ";
            tb_bianhao.TextAlign = HorizontalAlignment.Center;
            // 
            // label23
            // 
            label23.AutoSize = true;
            label23.Location = new Point(348, 34);
            label23.Margin = new Padding(4, 0, 4, 0);
            label23.Name = "label23";
            label23.Size = new Size(37, 30);
            label23.TabIndex = 88;
            label23.Text = "总\r\n根数";
            // 
            // label19
            // 
            label19.AutoSize = true;
            label19.Location = new Point(161, 41);
            label19.Margin = new Padding(4, 0, 4, 0);
            label19.Name = "label19";
            label19.Size = new Size(37, 15);
            label19.TabIndex = 80;
            label19.Text = "编号";
            // 
            // tb_genshujianshu
            // 
            tb_genshujianshu.Location = new Point(304, 74);
            tb_genshujianshu.Margin = new Padding(4);
            tb_genshujianshu.Name = "tb_genshujianshu";
            tb_genshujianshu.Size = new Size(36, 25);
            tb_genshujianshu.TabIndex = 87;
            tb_genshujianshu.Text = " ";
            tb_genshujianshu.TextAlign = HorizontalAlignment.Center;
            // 
            // tb_xuhao
            // 
            tb_xuhao.Location = new Point(165, 74);
            tb_xuhao.Margin = new Padding(4);
            tb_xuhao.Name = "tb_xuhao";
            tb_xuhao.Size = new Size(36, 25);
            tb_xuhao.TabIndex = 81;
            tb_xuhao.Text = "1023";
            tb_xuhao.TextAlign = HorizontalAlignment.Center;
            // 
            // label22
            // 
            label22.AutoSize = true;
            label22.Location = new Point(302, 34);
            label22.Margin = new Padding(4, 0, 4, 0);
            label22.Name = "label22";
            label22.Size = new Size(37, 30);
            label22.TabIndex = 86;
            label22.Text = "根\r\n数";
            // 
            // label20
            // 
            label20.AutoSize = true;
            label20.Location = new Point(208, 34);
            label20.Margin = new Padding(4, 0, 4, 0);
            label20.Name = "label20";
            label20.Size = new Size(37, 30);
            label20.TabIndex = 82;
            label20.Text = "机编\r\n直径";
            // 
            // tb_xialiaochangdu
            // 
            tb_xialiaochangdu.Location = new Point(257, 74);
            tb_xialiaochangdu.Margin = new Padding(4);
            tb_xialiaochangdu.Name = "tb_xialiaochangdu";
            tb_xialiaochangdu.Size = new Size(36, 25);
            tb_xialiaochangdu.TabIndex = 85;
            tb_xialiaochangdu.Text = " ";
            tb_xialiaochangdu.TextAlign = HorizontalAlignment.Center;
            // 
            // tb_jibiezhijing
            // 
            tb_jibiezhijing.Location = new Point(212, 74);
            tb_jibiezhijing.Margin = new Padding(4);
            tb_jibiezhijing.Name = "tb_jibiezhijing";
            tb_jibiezhijing.Size = new Size(36, 25);
            tb_jibiezhijing.TabIndex = 83;
            tb_jibiezhijing.Text = " ";
            tb_jibiezhijing.TextAlign = HorizontalAlignment.Center;
            // 
            // label21
            // 
            label21.AutoSize = true;
            label21.Location = new Point(254, 34);
            label21.Margin = new Padding(4, 0, 4, 0);
            label21.Name = "label21";
            label21.Size = new Size(37, 30);
            label21.TabIndex = 84;
            label21.Text = "下料\r\n长度";
            // 
            // checkBox_gjfhzh
            // 
            checkBox_gjfhzh.AutoSize = true;
            checkBox_gjfhzh.Location = new Point(338, 192);
            checkBox_gjfhzh.Name = "checkBox_gjfhzh";
            checkBox_gjfhzh.Size = new Size(119, 34);
            checkBox_gjfhzh.TabIndex = 100;
            checkBox_gjfhzh.Text = "钢筋符号转换\r\n合并规格";
            checkBox_gjfhzh.UseVisualStyleBackColor = true;
            // 
            // tabPage4
            // 
            tabPage4.BackColor = SystemColors.Control;
            tabPage4.Controls.Add(groupBox7);
            tabPage4.Controls.Add(groupBox6);
            tabPage4.Controls.Add(groupBox5);
            tabPage4.Location = new Point(4, 25);
            tabPage4.Name = "tabPage4";
            tabPage4.Padding = new Padding(3);
            tabPage4.Size = new Size(608, 421);
            tabPage4.TabIndex = 3;
            tabPage4.Text = "设置";
            // 
            // groupBox7
            // 
            groupBox7.Controls.Add(textBox_2wmnr);
            groupBox7.Controls.Add(label38);
            groupBox7.Controls.Add(自定义料牌样式);
            groupBox7.Controls.Add(comboBox_lpbj);
            groupBox7.Controls.Add(label35);
            groupBox7.Controls.Add(checkBox_lpxszl);
            groupBox7.Controls.Add(textBox_lpyj);
            groupBox7.Controls.Add(label31);
            groupBox7.Controls.Add(comboBox_lpys);
            groupBox7.Controls.Add(label32);
            groupBox7.Controls.Add(checkBox_lpxsfgzf);
            groupBox7.Location = new Point(38, 258);
            groupBox7.Name = "groupBox7";
            groupBox7.Size = new Size(530, 151);
            groupBox7.TabIndex = 104;
            groupBox7.TabStop = false;
            groupBox7.Text = "料牌方向 料牌背景";
            // 
            // textBox_2wmnr
            // 
            textBox_2wmnr.Location = new Point(111, 59);
            textBox_2wmnr.Margin = new Padding(4);
            textBox_2wmnr.Name = "textBox_2wmnr";
            textBox_2wmnr.Size = new Size(381, 25);
            textBox_2wmnr.TabIndex = 80;
            textBox_2wmnr.Text = "是速:锁险:把一切美丽的梦都留在心里";
            textBox_2wmnr.TextAlign = HorizontalAlignment.Center;
            textBox_2wmnr.Leave += new EventHandler(textBox_2wmnr_Leave);
            // 
            // label38
            // 
            label38.AutoSize = true;
            label38.Location = new Point(36, 64);
            label38.Margin = new Padding(4, 0, 4, 0);
            label38.Name = "label38";
            label38.Size = new Size(75, 15);
            label38.TabIndex = 79;
            label38.Text = "条码内容";
            // 
            // 自定义料牌样式
            // 
            自定义料牌样式.Location = new Point(253, 24);
            自定义料牌样式.Name = "自定义料牌样式";
            自定义料牌样式.Size = new Size(90, 30);
            自定义料牌样式.TabIndex = 78;
            自定义料牌样式.Text = "料牌样式";
            自定义料牌样式.UseVisualStyleBackColor = true;
            自定义料牌样式.Click += new EventHandler(自定义料牌样式_Click);
            // 
            // comboBox_lpbj
            // 
            comboBox_lpbj.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
            comboBox_lpbj.FormattingEnabled = true;
            comboBox_lpbj.Items.AddRange(new object[] { "1234", "1241", "1373", "8347", "luo.bmp", "0" });
            comboBox_lpbj.Location = new Point(428, 26);
            comboBox_lpbj.Margin = new Padding(4);
            comboBox_lpbj.Name = "comboBox_lpbj";
            comboBox_lpbj.Size = new Size(62, 25);
            comboBox_lpbj.TabIndex = 76;
            comboBox_lpbj.Text = "1234";
            // 
            // label35
            // 
            label35.AutoSize = true;
            label35.Location = new Point(353, 31);
            label35.Margin = new Padding(4, 0, 4, 0);
            label35.Name = "label35";
            label35.Size = new Size(67, 15);
            label35.TabIndex = 77;
            label35.Text = "备选背景";
            // 
            // checkBox_lpxszl
            // 
            checkBox_lpxszl.AutoSize = true;
            checkBox_lpxszl.Location = new Point(128, 124);
            checkBox_lpxszl.Name = "checkBox_lpxszl";
            checkBox_lpxszl.Size = new Size(119, 19);
            checkBox_lpxszl.TabIndex = 2;
            checkBox_lpxszl.Text = "显示料牌边框";
            checkBox_lpxszl.UseVisualStyleBackColor = true;
            // 
            // textBox_lpyj
            // 
            textBox_lpyj.Location = new Point(111, 90);
            textBox_lpyj.Margin = new Padding(4);
            textBox_lpyj.Name = "textBox_lpyj";
            textBox_lpyj.Size = new Size(381, 25);
            textBox_lpyj.TabIndex = 74;
            textBox_lpyj.TextAlign = HorizontalAlignment.Center;
            // 
            // label31
            // 
            label31.AutoSize = true;
            label31.Location = new Point(36, 95);
            label31.Margin = new Padding(4, 0, 4, 0);
            label31.Name = "label31";
            label31.Size = new Size(67, 15);
            label31.TabIndex = 73;
            label31.Text = "料牌右下";
            // 
            // comboBox_lpys
            // 
            comboBox_lpys.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
            comboBox_lpys.FormattingEnabled = true;
            comboBox_lpys.Location = new Point(111, 26);
            comboBox_lpys.Margin = new Padding(4);
            comboBox_lpys.Name = "comboBox_lpys";
            comboBox_lpys.Size = new Size(125, 25);
            comboBox_lpys.TabIndex = 71;
            comboBox_lpys.Text = "12";
            comboBox_lpys.SelectedIndexChanged += new EventHandler(comboBox_lpys_SelectedIndexChanged);
            // 
            // label32
            // 
            label32.AutoSize = true;
            label32.Location = new Point(36, 31);
            label32.Margin = new Padding(4, 0, 4, 0);
            label32.Name = "label32";
            label32.Size = new Size(67, 15);
            label32.TabIndex = 75;
            label32.Text = "料牌插入";
            // 
            // checkBox_lpxsfgzf
            // 
            checkBox_lpxsfgzf.AutoSize = true;
            checkBox_lpxsfgzf.Location = new Point(283, 124);
            checkBox_lpxsfgzf.Name = "checkBox_lpxsfgzf";
            checkBox_lpxsfgzf.Size = new Size(149, 19);
            checkBox_lpxsfgzf.TabIndex = 3;
            checkBox_lpxsfgzf.Text = "料牌先放反就转180";
            checkBox_lpxsfgzf.UseVisualStyleBackColor = true;
            // 
            // groupBox6
            // 
            groupBox6.Controls.Add(checkBox_sclbdgbwz);
            groupBox6.Controls.Add(钢筋符号解释);
            groupBox6.Controls.Add(加工单价);
            groupBox6.Controls.Add(checkBox_arqjwjj);
            groupBox6.Controls.Add(checkBox_xhmcybz);
            groupBox6.Controls.Add(textBox_yslxs);
            groupBox6.Controls.Add(checkBox_crjgbjl);
            groupBox6.Controls.Add(checkBox_xlcdcycts);
            groupBox6.Controls.Add(label37);
            groupBox6.Controls.Add(checkBox_szsdklbgb);
            groupBox6.Location = new Point(302, 15);
            groupBox6.Name = "groupBox6";
            groupBox6.Size = new Size(266, 230);
            groupBox6.TabIndex = 103;
            groupBox6.TabStop = false;
            groupBox6.Text = "钢筋范围";
            // 
            // checkBox_sclbdgbwz
            // 
            checkBox_sclbdgbwz.AutoSize = true;
            checkBox_sclbdgbwz.Location = new Point(28, 147);
            checkBox_sclbdgbwz.Margin = new Padding(4);
            checkBox_sclbdgbwz.Name = "checkBox_sclbdgbwz";
            checkBox_sclbdgbwz.Size = new Size(164, 19);
            checkBox_sclbdgbwz.TabIndex = 109;
            checkBox_sclbdgbwz.Text = "输出料表钢筋规格位置";
            checkBox_sclbdgbwz.UseVisualStyleBackColor = true;
            // 
            // 钢筋符号解释
            // 
            钢筋符号解释.Location = new Point(24, 198);
            钢筋符号解释.Name = "钢筋符号解释";
            钢筋符号解释.Size = new Size(119, 26);
            钢筋符号解释.TabIndex = 108;
            钢筋符号解释.Text = "钢筋符号解释";
            钢筋符号解释.UseVisualStyleBackColor = true;
            钢筋符号解释.Click += new EventHandler(钢筋符号解释_Click);
            // 
            // 加工单价
            // 
            加工单价.Location = new Point(152, 198);
            加工单价.Name = "加工单价";
            加工单价.Size = new Size(85, 26);
            加工单价.TabIndex = 102;
            加工单价.Text = "加工单价";
            加工单价.UseVisualStyleBackColor = true;
            加工单价.Click += new EventHandler(加工单价_Click);
            // 
            // checkBox_arqjwjj
            // 
            checkBox_arqjwjj.AutoSize = true;
            checkBox_arqjwjj.Location = new Point(28, 75);
            checkBox_arqjwjj.Name = "checkBox_arqjwjj";
            checkBox_arqjwjj.Size = new Size(204, 19);
            checkBox_arqjwjj.TabIndex = 103;
            checkBox_arqjwjj.Text = "按汇峰加工价而不是";
            checkBox_arqjwjj.UseVisualStyleBackColor = true;
            // 
            // checkBox_xhmcybz
            // 
            checkBox_xhmcybz.AutoSize = true;
            checkBox_xhmcybz.Location = new Point(28, 99);
            checkBox_xhmcybz.Margin = new Padding(4);
            checkBox_xhmcybz.Name = "checkBox_xhmcybz";
            checkBox_xhmcybz.Size = new Size(179, 19);
            checkBox_xhmcybz.TabIndex = 98;
            checkBox_xhmcybz.Text = "形化名称依一级钢筋替代";
            checkBox_xhmcybz.UseVisualStyleBackColor = true;
            // 
            // textBox_yslxs
            // 
            textBox_yslxs.Location = new Point(139, 170);
            textBox_yslxs.Margin = new Padding(4);
            textBox_yslxs.Name = "textBox_yslxs";
            textBox_yslxs.Size = new Size(98, 25);
            textBox_yslxs.TabIndex = 105;
            textBox_yslxs.Text = "*是速,#证";
            textBox_yslxs.TextAlign = HorizontalAlignment.Center;
            textBox_yslxs.Validating += new System.ComponentModel.CancelEventHandler(textBox_yslxs_Validating);
            // 
            // checkBox_crjgbjl
            // 
            checkBox_crjgbjl.AutoSize = true;
            checkBox_crjgbjl.Location = new Point(28, 51);
            checkBox_crjgbjl.Name = "checkBox_crjgbjl";
            checkBox_crjgbjl.Size = new Size(204, 19);
            checkBox_crjgbjl.TabIndex = 0;
            checkBox_crjgbjl.Text = "成熟加工版总长显签名工艺";
            checkBox_crjgbjl.UseVisualStyleBackColor = true;
            // 
            // checkBox_xlcdcycts
            // 
            checkBox_xlcdcycts.AutoSize = true;
            checkBox_xlcdcycts.Location = new Point(28, 27);
            checkBox_xlcdcycts.Margin = new Padding(4);
            checkBox_xlcdcycts.Name = "checkBox_xlcdcycts";
            checkBox_xlcdcycts.Size = new Size(194, 19);
            checkBox_xlcdcycts.TabIndex = 101;
            checkBox_xlcdcycts.Text = "下料长度长于最长定尺报提示";
            checkBox_xlcdcycts.UseVisualStyleBackColor = true;
            // 
            // label37
            // 
            label37.AutoSize = true;
            label37.Location = new Point(49, 175);
            label37.Margin = new Padding(4, 0, 4, 0);
            label37.Name = "label37";
            label37.Size = new Size(82, 15);
            label37.TabIndex = 104;
            label37.Text = "预算联系词组";
            // 
            // checkBox_szsdklbgb
            // 
            checkBox_szsdklbgb.AutoSize = true;
            checkBox_szsdklbgb.Location = new Point(28, 123);
            checkBox_szsdklbgb.Margin = new Padding(4);
            checkBox_szsdklbgb.Name = "checkBox_szsdklbgb";
            checkBox_szsdklbgb.Size = new Size(179, 19);
            checkBox_szsdklbgb.TabIndex = 100;
            checkBox_szsdklbgb.Text = "输出数据库料表工表";
            checkBox_szsdklbgb.UseVisualStyleBackColor = true;
            // 
            // groupBox5
            // 
            groupBox5.Controls.Add(checkBox_dcztp);
            groupBox5.Controls.Add(checkBox_dcxlsx);
            groupBox5.Controls.Add(checkBox_dcjttp);
            groupBox5.Controls.Add(checkBox_tjtthst);
            groupBox5.Controls.Add(checkBox_hzllbblbz);
            groupBox5.Controls.Add(textBox_xczdzj);
            groupBox5.Controls.Add(checkBox_ykhfghz);
            groupBox5.Controls.Add(checkBox_tjstsl);
            groupBox5.Controls.Add(label36);
            groupBox5.Controls.Add(checkBox_tjbl2xs);
            groupBox5.Location = new Point(38, 15);
            groupBox5.Name = "groupBox5";
            groupBox5.Size = new Size(237, 230);
            groupBox5.TabIndex = 102;
            groupBox5.TabStop = false;
            groupBox5.Text = "统计范围";
            // 
            // checkBox_dcjttp
            // 
            checkBox_dcjttp.AutoSize = true;
            checkBox_dcjttp.Location = new Point(8, 203);
            checkBox_dcjttp.Margin = new Padding(4);
            checkBox_dcjttp.Name = "checkBox_dcjttp";
            checkBox_dcjttp.Size = new Size(119, 19);
            checkBox_dcjttp.TabIndex = 107;
            checkBox_dcjttp.Text = "导出机替图纸";
            checkBox_dcjttp.UseVisualStyleBackColor = true;
            checkBox_dcjttp.Visible = false;
            // 
            // checkBox_dcztp
            // 
            checkBox_dcztp.AutoSize = true;
            checkBox_dcztp.Location = new Point(126, 203);
            checkBox_dcztp.Margin = new Padding(4);
            checkBox_dcztp.Name = "checkBox_dcztp";
            checkBox_dcztp.Size = new Size(104, 19);
            checkBox_dcztp.TabIndex = 108;
            checkBox_dcztp.Text = "导出主筋图纸";
            checkBox_dcztp.UseVisualStyleBackColor = true;
            checkBox_dcztp.Visible = false;
            // 
            // checkBox_tjtthst
            // 
            checkBox_tjtthst.AutoSize = true;
            checkBox_tjtthst.Location = new Point(30, 102);
            checkBox_tjtthst.Name = "checkBox_tjtthst";
            checkBox_tjtthst.Size = new Size(134, 19);
            checkBox_tjtthst.TabIndex = 102;
            checkBox_tjtthst.Text = "同型号同图号唐";
            checkBox_tjtthst.UseVisualStyleBackColor = true;
            checkBox_tjtthst.Click += new EventHandler(checkBox_tjtthst_Click);
            // 
            // checkBox_hzllbblbz
            // 
            checkBox_hzllbblbz.AutoSize = true;
            checkBox_hzllbblbz.Location = new Point(30, 52);
            checkBox_hzllbblbz.Name = "checkBox_hzllbblbz";
            checkBox_hzllbblbz.Size = new Size(164, 19);
            checkBox_hzllbblbz.TabIndex = 100;
            checkBox_hzllbblbz.Text = "合止路不以不路止忽";
            checkBox_hzllbblbz.UseVisualStyleBackColor = true;
            // 
            // textBox_xczdzj
            // 
            textBox_xczdzj.Location = new Point(130, 150);
            textBox_xczdzj.Margin = new Padding(4);
            textBox_xczdzj.Name = "textBox_xczdzj";
            textBox_xczdzj.Size = new Size(46, 25);
            textBox_xczdzj.TabIndex = 102;
            textBox_xczdzj.Text = "0";
            textBox_xczdzj.TextAlign = HorizontalAlignment.Center;
            textBox_xczdzj.Validating += new System.ComponentModel.CancelEventHandler(textBox_xczdzj_Validating);
            // 
            // checkBox_ykhfghz
            // 
            checkBox_ykhfghz.AutoSize = true;
            checkBox_ykhfghz.Location = new Point(30, 27);
            checkBox_ykhfghz.Name = "checkBox_ykhfghz";
            checkBox_ykhfghz.Size = new Size(179, 19);
            checkBox_ykhfghz.TabIndex = 1;
            checkBox_ykhfghz.Text = "粤中合全各较和反颇哈省括";
            checkBox_ykhfghz.UseVisualStyleBackColor = true;
            // 
            // checkBox_tjstsl
            // 
            checkBox_tjstsl.AutoSize = true;
            checkBox_tjstsl.Location = new Point(30, 77);
            checkBox_tjstsl.Name = "checkBox_tjstsl";
            checkBox_tjstsl.Size = new Size(134, 19);
            checkBox_tjstsl.TabIndex = 99;
            checkBox_tjstsl.Text = "统计输入图纸青笔";
            checkBox_tjstsl.UseVisualStyleBackColor = true;
            checkBox_tjstsl.Click += new EventHandler(checkBox_tjstsl_Click);
            // 
            // label36
            // 
            label36.AutoSize = true;
            label36.Location = new Point(30, 154);
            label36.Margin = new Padding(4, 0, 4, 0);
            label36.Name = "label36";
            label36.Size = new Size(97, 15);
            label36.TabIndex = 79;
            label36.Text = "选材自动追加";
            // 
            // checkBox_tjbl2xs
            // 
            checkBox_tjbl2xs.AutoSize = true;
            checkBox_tjbl2xs.Location = new Point(30, 127);
            checkBox_tjbl2xs.Name = "checkBox_tjbl2xs";
            checkBox_tjbl2xs.Size = new Size(142, 19);
            checkBox_tjbl2xs.TabIndex = 4;
            checkBox_tjbl2xs.Text = "统计不料以下钢筋";
            checkBox_tjbl2xs.UseVisualStyleBackColor = true;
            // 
            // label_xsbcysz
            // 
            label_xsbcysz.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            label_xsbcysz.AutoSize = true;
            label_xsbcysz.ForeColor = Color.Blue;
            label_xsbcysz.Location = new Point(562, 480);
            label_xsbcysz.Margin = new Padding(4, 0, 4, 0);
            label_xsbcysz.Name = "label_xsbcysz";
            label_xsbcysz.Size = new Size(23, 15);
            label_xsbcysz.TabIndex = 109;
            label_xsbcysz.Text = "...";
            label_xsbcysz.Click += new EventHandler(label_xsbcysz_Click);
            // 
            // 重置
            // 
            重置.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            重置.Font = new Font("微软雅黑", 10.5F, FontStyle.Regular, GraphicsUnit.Point, 134);
            重置.ForeColor = Color.Blue;
            重置.Location = new Point(151, 471);
            重置.Margin = new Padding(4);
            重置.Name = "重置";
            重置.Size = new Size(100, 33);
            重置.TabIndex = 110;
            重置.Text = "重置";
            重置.UseVisualStyleBackColor = true;
            重置.Click += new EventHandler(重置_Click);
            // 
            // 确定
            // 
            确定.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            确定.Font = new Font("微软雅黑", 10.5F, FontStyle.Regular, GraphicsUnit.Point, 134);
            确定.ForeColor = Color.Blue;
            确定.Location = new Point(286, 471);
            确定.Margin = new Padding(4);
            确定.Name = "确定";
            确定.Size = new Size(100, 33);
            确定.TabIndex = 111;
            确定.Text = "确定";
            确定.UseVisualStyleBackColor = true;
            确定.Click += new EventHandler(确定_Click);
            // 
            // 取消
            // 
            取消.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            取消.Font = new Font("微软雅黑", 10.5F, FontStyle.Regular, GraphicsUnit.Point, 134);
            取消.ForeColor = Color.Blue;
            取消.Location = new Point(421, 471);
            取消.Margin = new Padding(4);
            取消.Name = "取消";
            取消.Size = new Size(100, 33);
            取消.TabIndex = 112;
            取消.Text = "取消";
            取消.UseVisualStyleBackColor = true;
            取消.Click += new EventHandler(取消_Click);
            // 
            // checkBox_dcxlsx
            // 
            checkBox_dcxlsx.AutoSize = true;
            checkBox_dcxlsx.Location = new Point(30, 177);
            checkBox_dcxlsx.Margin = new Padding(4);
            checkBox_dcxlsx.Name = "checkBox_dcxlsx";
            checkBox_dcxlsx.Size = new Size(169, 19);
            checkBox_dcxlsx.TabIndex = 109;
            checkBox_dcxlsx.Text = "导出下料工作表";
            checkBox_dcxlsx.UseVisualStyleBackColor = true;
            // 
            // MainTable
            // 
            dataGridViewCellStyle47.BackColor = Color.FromArgb(237, 255, 240);
            MainTable.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle47;
            MainTable.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            MainTable.BackgroundColor = SystemColors.Window;
            dataGridViewCellStyle48.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle48.BackColor = SystemColors.Control;
            dataGridViewCellStyle48.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            dataGridViewCellStyle48.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle48.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle48.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle48.WrapMode = DataGridViewTriState.True;
            MainTable.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle48;
            MainTable.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle49.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle49.BackColor = SystemColors.Window;
            dataGridViewCellStyle49.Font = new Font("微软雅黑", 10.5F);
            dataGridViewCellStyle49.ForeColor = SystemColors.ControlText;
            dataGridViewCellStyle49.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle49.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle49.WrapMode = DataGridViewTriState.True;
            MainTable.DefaultCellStyle = dataGridViewCellStyle49;
            MainTable.ImeMode = ImeMode.NoControl;
            MainTable.Location = new Point(7, 41);
            MainTable.Name = "tyb1";
            dataGridViewCellStyle50.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle50.BackColor = SystemColors.Control;
            dataGridViewCellStyle50.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            dataGridViewCellStyle50.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle50.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle50.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle50.WrapMode = DataGridViewTriState.True;
            MainTable.RowHeadersDefaultCellStyle = dataGridViewCellStyle50;
            MainTable.RowHeadersWidth = 40;
            MainTable.RowTemplate.DefaultCellStyle.SelectionForeColor = Color.Black;
            MainTable.RowTemplate.Height = 23;
            MainTable.Size = new Size(591, 360);
            MainTable.TabIndex = 21;
            // 
            // TableSetupForm
            // 
            AutoScaleDimensions = new SizeF(8F, 15F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(662, 519);
            Controls.Add(取消);
            Controls.Add(确定);
            Controls.Add(重置);
            Controls.Add(label_xsbcysz);
            Controls.Add(tabControl1);
            Icon = ((Icon)(resources.GetObject("$this.Icon")));
            Margin = new Padding(4);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "TableSetupForm";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "settings";
            TopMost = true;
            Load += new EventHandler(TableSetupForm_Load);
            tabControl1.ResumeLayout(false);
            tabPage1.ResumeLayout(false);
            groupBox2.ResumeLayout(false);
            groupBox2.PerformLayout();
            groupBox1.ResumeLayout(false);
            groupBox1.PerformLayout();
            tabPage2.ResumeLayout(false);
            tabPage2.PerformLayout();
            tabPage3.ResumeLayout(false);
            tabPage3.PerformLayout();
            groupBox4.ResumeLayout(false);
            groupBox4.PerformLayout();
            groupBox3.ResumeLayout(false);
            groupBox3.PerformLayout();
            tabPage4.ResumeLayout(false);
            groupBox7.ResumeLayout(false);
            groupBox7.PerformLayout();
            groupBox6.ResumeLayout(false);
            groupBox6.PerformLayout();
            groupBox5.ResumeLayout(false);
            groupBox5.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)MainTable).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
