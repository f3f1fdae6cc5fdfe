/*
 * Settings dialog that reorders the columns of a grid passed in from outside, resets stored column
 * widths, and copies values typed into six text boxes down whole columns of its own eight-column
 * table. The column order is rebuilt in button_Save_Click, and the two preset buttons and the
 * current-order button all end by calling it. That method writes the new order to
 * GlobalSetup.ColumnNames and to each grid column's DisplayIndex. tb_arr is only filled in the
 * Load handler, so every column-order handler depends on Load having run first. The recompute
 * button calls baocunshezhi and then runs Length_WeightCompute once for each DT_ file it finds
 * under the current folder.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text.RegularExpressions;
using Publics;
using NPOI.SS.UserModel;
using NPOI.HSSF.UserModel;
using NPOI.XSSF.UserModel;
using Ediagram;
using NPOI.HSSF.Util;
using System.Web.Script.Serialization;
using Microsoft.Win32;

namespace DataTables
{
    public partial class TableSetupForm : Form
    {
        /// <summary>
        /// lbmc is split on '》' in 重算_Click, and only the part before the first '》' is used as a
        /// folder name under EssInfo.gjbPath.
        /// </summary>
        public string xiangmu, lbmc;
        /// <summary>
        /// dataGrid is the grid whose columns are reordered and whose column names fill
        /// GlobalSetup.ColumnNames; dgv_hz is only stored here.
        /// </summary>
        private DataGridView dataGrid, dgv_hz;
        /// <summary>
        /// Set to true by unit combo changes, by cell edits in MainTable and by accepted text box
        /// values.
        /// </summary>
        private bool tableUpdated = false;
        /// <summary>
        /// Null until TableSetupForm_Load runs; the order of its eleven boxes is the order of
        /// dataGrid's columns when the column order is reset.
        /// </summary>
        private TextBox[] tb_arr = null;
        /// <summary>
        /// Its MaxJsonLength is raised to Int32.MaxValue in the constructor.
        /// </summary>
        private JavaScriptSerializer jsonSerializer = new JavaScriptSerializer();
        bool reset = false;

        private IContainer components = null;
        private Label label2;
        private Label label3;
        private Label label4;
        private Label label5;
        private Label label7;
        private Label label8;
        private Label label9;
        private Label label10;
        private CheckBox checkBox_dymgz;
        private CheckBox checkBox_kqyybb;
        private TextBox textBox_mgcs;
        private ComboBox comboBox_tqd;
        private ComboBox comboBox_kzdj;
        private ComboBox comboBox_xlcdqz;
        private ComboBox comboBox_cddw;
        private CheckBox checkBox_xsjtbh;
        private ComboBox comboBox_djxs;
        private CheckBox checkBox_dyzl;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabPage2;
        private Label label6;
        private TextBox textBox4;
        private TextBox textBox3;
        private TextBox textBox2;
        private TextBox textBox1;
        private CheckBox checkBox_xsxh;
        private CheckBox checkBox_xszgs;
        private TextBox textBox_yj;
        private TextBox textBox_bt;
        private CheckBox checkBox_dysj;
        private CheckBox checkBox_dyfm;
        private ComboBox comboBox_jtcdqz;
        private Label label1;
        private TextBox textBox_ymsbj;
        private Label label11;
        private CheckBox checkBox_myybt;
        private GroupBox groupBox2;
        private GroupBox groupBox1;
        private TextBox textBox5;
        private TabPage tabPage3;
        private Label label16;
        private Label label15;
        private Label label14;
        private Label label13;
        private TextBox textBox_xgjzdgs;
        private TextBox textBox_dgjzdgs;
        private TextBox textBox_dgjzxcd;
        private TextBox textBox_dgjzdcd;
        private Label label12;
        private TextBox textBox_dgjzxzj;
        private CheckBox checkBox_dysjcsj;
        private CheckBox checkBox_xszl;
        private CheckBox checkBox_spjz;
        /// <summary>
        /// Each tb_ box holds a 1-based target position for one column, and the text after the
        /// 3-character "tb_" prefix of the box's Name is used as that column's name in
        /// button_Save_Click.
        /// </summary>
        private TextBox tb_goujianmingcheng;
        private Label label17;
        private GroupBox groupBox4;
        private GroupBox groupBox3;
        private Label label25;
        private TextBox tb_zhongliang;
        private TextBox tb_gangjinjiantu;
        private Label label24;
        private Label label18;
        private TextBox tb_zonggenshu;
        private TextBox tb_bianhao;
        private Label label23;
        private Label label19;
        private TextBox tb_genshujianshu;
        private TextBox tb_xuhao;
        private Label label22;
        private Label label20;
        private TextBox tb_xialiaochangdu;
        private TextBox tb_jibiezhijing;
        private Label label21;
        private TextBox tb_beizhu;
        private Label label26;
        private Label label27;
        private TextBox tb_jietoushuoming;
        private Button button_Save;
        private Button button_Reset;
        private CheckBox checkBox_fzblgs;
        private CheckBox checkBox_fzblgg;
        private CheckBox checkBox_hbxtfd;
        private Label label28;
        private TextBox textBox_jtxs;
        private CheckBox checkBox_xhmcybz;
        private CheckBox checkBox_blfmbz;
        private Button 原始列宽;
        private TextBox textBox_dyhfgx;
        private Label label30;
        private Button 重算;
        private ProgressBar progressBar1;
        private TextBox textBox_lpyj;
        private Label label31;
        private ComboBox comboBox_lpys;
        private Label label32;
        /// <summary>
        /// Own eight-column table built in Load; textBox1 to textBox6 write their values down its
        /// columns 2 to 7.
        /// </summary>
        private TongYongBiao MainTable;
        private TabPage tabPage4;
        private CheckBox checkBox_ykhfghz;
        private CheckBox checkBox_crjgbjl;
        private CheckBox checkBox_lpxsfgzf;
        private CheckBox checkBox_lpxszl;
        private CheckBox checkBox_tjbl2xs;
        private Label label34;
        private Label label33;
        private Label label29;
        private TextBox textBox_ymybj;
        private TextBox textBox_ymzbj;
        private TextBox textBox_ymxbj;
        private Label label_xsbcysz;
        private CheckBox checkBox_tjstsl;
        private CheckBox checkBox_szsdklbgb;
        private TextBox textBox6;
        private GroupBox groupBox7;
        private GroupBox groupBox6;
        private CheckBox checkBox_xlcdcycts;
        private GroupBox groupBox5;
        private ComboBox comboBox_lpbj;
        private Label label35;
        private Button 自定义料牌样式;
        private CheckBox checkBox_hzllbblbz;
        private TextBox textBox_xczdzj;
        private Label label36;
        private Button 加工单价;
        private CheckBox checkBox_arqjwjj;
        private TextBox textBox_yslxs;
        private Label label37;
        private TextBox textBox_2wmnr;
        private Label label38;
        private CheckBox checkBox_dycd;
        private CheckBox checkBox_tjtthst;
        private Button button_Reset2;
        internal Button 重置;
        internal Button 确定;
        internal Button 取消;
        private Label label_dczlb;
        private TextBox steelRatioTextBox;
        private CheckBox checkBox_gjfhzh;
        private Button 当前列序;
        private CheckBox checkBox_sfhx;
        private CheckBox checkBox_sfA4;
        private CheckBox checkBox_dcjttp;
        private Button 钢筋符号解释;
        private CheckBox checkBox_dcztp;
        private Button 砼含钢量;
        private CheckBox checkBox_sclbdgbwz;
        private CheckBox checkBox_dcxlsx;

        /// <summary>
        /// Stores both grids and connects MainTable's CellEndEdit so that edits mark the form as
        /// changed. Setting tabPage4.Parent to null takes that page out of tabControl1, so it is
        /// not shown.
        /// </summary>
        public TableSetupForm(DataGridView dgv, DataGridView dgv_hz)
        {
            InitializeComponent();
            this.dataGrid = dgv;
            this.dgv_hz = dgv_hz;
            jsonSerializer.MaxJsonLength = Int32.MaxValue;
            MainTable.number = false;

            MainTable.CellEndEdit += new DataGridViewCellEventHandler(dataGridView1_CellEndEdit);
            tabPage4.Parent = null;
        }

        private void TableSetupForm_Load(object sender, EventArgs e)
        {
            try
            {
                // The order of this array sets which dataGrid column each box stands for: the
                // reset buttons and 当前列序 use its index i as column index i.
                tb_arr = new TextBox[] { tb_goujianmingcheng, tb_gangjinjiantu, tb_bianhao, tb_xuhao, tb_jibiezhijing, tb_xialiaochangdu, tb_genshujianshu, tb_zonggenshu,
            tb_zhongliang, tb_beizhu, tb_jietoushuoming};
                // GlobalSetup.xitongbiaoshi selects which extra controls are shown: "dc" shows
                // label_dczlb, and "jbpt" shows the two checkboxes.
                if (GlobalSetup.xitongbiaoshi == "dc")
                {
                    label_dczlb.Visible = true;
                }
                if (Publics.GlobalSetup.xitongbiaoshi == "jbpt")
                {
                    checkBox_dcjttp.Visible = true;
                    checkBox_dcztp.Visible = true;
                }
                string[] dbz, biaotou;
                int[] biaotoukuandu;

                // The three arrays run in parallel, one entry per column for a total of eight.
                // Column 2 ("归属") uses the TongYongBiao_Text type and the others use Text. These
                // column indexes are the targets that textBox1_Validating writes to.
                dbz = new string[] { "Text", "Text", "TongYongBiao_Text", "Text", "Text", "Text", "Text", "Text" };
                biaotou = new string[] { "序号", "项目", "归属", "料牌名称", "料牌样板", "各种信息", "筛选序号", "明细表行号" };
                biaotoukuandu = new int[] { 40, 56, 44, 44, 44, 44, 44, 80 };
                MainTable.NewTable_noSort(dbz, biaotou, biaotoukuandu, 23, 0);

                SetValve();
                ToolTip tt = new ToolTip();
                tt.SetToolTip((Control)textBox_mgcs, "将上文强制上进行琢行计算将耗费较长时间");
                tt.SetToolTip((Control)textBox1, "自动通用表A16，A17，A18\r\n是属性表及宁钢企业要求备料清单表的（修改钢号，统计件数）\r\n如果有多个料单，也适用最后一个料单，名称自动添加（A）,（B）,（C）...");
                tt.SetToolTip((Control)textBox2, "自动通用表EH6的归属\r\n如果是多个料单，归属统用最后一个料单");
                tt.SetToolTip((Control)textBox3, "自动通用表EH10单元格设置用料清单\r\n如果有多个料单，用料清单的圆钢长度自动加+100mm，其余构件加上纵误差\r\n最后一个料单对应的【用料清单】工作表中自动按钢号汇总统计。\r\n注意：修改过程中切勿再次改动单元格（如：钢号，圆钢长度，构件长度……）");
                tt.SetToolTip((Control)textBox4, "A18内容自定义，可用 $DT[]$各种信息 表达式计算后输出");
                tt.SetToolTip((Control)textBox5, "明细表【A3】可自定义【操作=修改明细表固定样式】中 $DT[]$筛选序号 \r\n例如：=\"第\" &IF($DT[]$筛选序号=0,\"\",$DT[]$筛选序号) & \"页/共\" &$NP&\"页\"");
                tt.SetToolTip((Control)textBox6, "明细表【A3】可自定义【操作=修改明细表固定样式】中 页码，页数\r\n例如：=“第” &页码&”页/共&页数&页”\r\n");

                tt.SetToolTip((Control)textBox_dyhfgx, "直径25，构件长度4912mm以下，可这样填写：80:4880,20:4912");
                tt.SetToolTip((Control)textBox_yslxs, "用料清单在各种方式下的显示顺序： 明间-1,边间-2,楼盖东西-3,楼盖非东西-4,小于-5,大于-6");
                tt.SetToolTip((Control)textBox_2wmnr, "自定义选择“两张图”或“只有一张料单”的组合中分类名称，两个变量长钢筋,短钢筋\r\n例如：\r\n=拉结钢筋&短钢筋" + "\r\n最终将筛选分类名称等于“拉结钢筋”或“短钢筋”的钢筋显示上图");

                tt.SetToolTip((Control)steelRatioTextBox, "钢筋规格之间组合替换，可以说将所有钢筋规格符号先全部替换成*号在进行组合\r\n如：钢筋规格等于\"1冷拉φ8@150\"\r\n组合\"冷拉*冷拉\"将钢筋规格变成：\"1@150\"");
                tt.SetToolTip((Control)button_Save, "改变列序经常会失效使用保存按钮重新设置列序");
                tt.SetToolTip((Control)当前列序, "依窗口中列名序号填写，从1开始");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }
        /// <summary>
        /// The cap value needs both combos, so each of the two handlers only recomputes
        /// textBox_mgcs when the other combo is not empty.
        /// </summary>
        private void comboBox_kzdj_SelectedIndexChanged(object sender, EventArgs e)
        {//监测拆分widow中控制等级的变化，变化则更新帽钢参数
            if (comboBox_tqd.Text != "")
            {
                textBox_mgcs.Text = Methods.huoqumaogucanshu(comboBox_kzdj.Text, comboBox_tqd.Text);
            }
        }
        private void comboBox_tqd_SelectedIndexChanged(object sender, EventArgs e)
        {//变化则更新帽钢参数
            if (comboBox_kzdj.Text != "")
            {
                textBox_mgcs.Text = Methods.huoqumaogucanshu(comboBox_kzdj.Text, comboBox_tqd.Text);
            }
        }

        /// <summary>
        /// Keeps the rounding combo consistent with the unit. For cm, a value such as "5整" is cut
        /// back to "5". For mm, a single character such as "5" becomes "5整". For 厘米, a single
        /// character other than "无" gets "舍" appended. The connector-length rounding is also set to
        /// "无" for cm and mm.
        /// </summary>
        private void comboBox_cddw_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (comboBox_cddw.Text == "cm" || comboBox_cddw.Text == "mm")
            {
                comboBox_jtcdqz.Text = "无";
                if (comboBox_cddw.Text == "cm" && comboBox_xlcdqz.Text.Length > 1)
                {
                    comboBox_xlcdqz.Text = comboBox_xlcdqz.Text.Substring(0, 1);
                }
                if (comboBox_cddw.Text == "mm" && comboBox_xlcdqz.Text.Length == 1)
                {
                    comboBox_xlcdqz.Text = comboBox_xlcdqz.Text + "整";
                }
            }
            else if (comboBox_cddw.Text == "厘米" && comboBox_xlcdqz.Text.Length == 1)
            {
                if (comboBox_xlcdqz.Text != "无")
                    comboBox_xlcdqz.Text = comboBox_xlcdqz.Text + "舍";
            }

            tableUpdated = true;
        }

        private void comboBox_xlcdqz_SelectedIndexChanged(object sender, EventArgs e)
        {
            tableUpdated = true;
        }

        private void dataGridView1_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            tableUpdated = true;
        }

        /// <summary>
        /// Shared Validating handler for textBox1 to textBox6. The sender's Name picks the
        /// MainTable column: textBox2 to 3, textBox3 to 4, textBox4 to 5, textBox5 to 6, textBox6
        /// to 7, and any other box to 2. Empty text leaves the table untouched.
        /// </summary>
        private void textBox1_Validating(object sender, CancelEventArgs e)
        {
            TextBox t = (TextBox)sender;
            if (string.IsNullOrEmpty(t.Text))
                return;
            int hs1 = 2;
            if (t.Name == "textBox2")
                hs1 = 3;
            else if (t.Name == "textBox3")
                hs1 = 4;
            else if (t.Name == "textBox4")
                hs1 = 5;
            else if (t.Name == "textBox5")
                hs1 = 6;
            else if (t.Name == "textBox6")
                hs1 = 7;
            // Columns 2 to 4 accept only ASCII letters, digits and '￠'. On failure a default text
            // is put back and the method returns, so no rows are written for that attempt.
            if (hs1 > 1 && hs1 < 5)
            {
                if (!Regex.IsMatch(t.Text, "^[A-Za-z0-9￠]*$"))
                {
                    System.Windows.Forms.MessageBox.Show("钢号，员工装拆算，圆钢长度 :\n\n通用表中一个方格内输入的内容必须为、字母+数字，如：A20\r\n包含其他汉字或符号则不可以否则可能导致对应的表格内出现问题。", "错误", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    if (hs1 == 2)
                        t.Text = "φ￠A@";
                    else if (hs1 == 3)
                        t.Text = "FR";
                    else if (hs1 == 4)
                        t.Text = "+100";
                    return;
                }
            }
            else if (hs1 == 5)
            {
                if (!Regex.IsMatch(t.Text, "^[A-Za-z0-9￠￡&]*$"))
                {
                    System.Windows.Forms.MessageBox.Show("构件件数 :1,员工型号/号 :\n\n通用表中一个方格内输入的内容必须为、字母+数字+符号，如：A20»\r\n包含其他汉字则不可以否则可能导致对应的表格内出现问题: 或修改排版的表格中的公式格式", "错误", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    t.Text = "¹,ª";
                    return;
                }
            }
            else if (hs1 == 6)
            {
                // For column 6, a number above 0.29 is rejected even if it is well formed. For
                // example, "0.3" gives 0.3 > 0.29, so the box is reset to "0.29" and nothing is
                // copied.
                if (!Regex.IsMatch(t.Text, "^([0-9]+\\.[0-9]+)|([0-9]+)$") || DataGridViewHelper.TextToNum(t.Text) > 0.29)
                {//构件高度不等于！空，不为数字
                    MessageBox.Show("构件高度 :\n\n通用表中一个方格内输入的内容必须为数字，构件高度必须小于0.29m（包括料单长度）\n否则可能导致对应的表格高度超出实际，从而影响该筐中其他构件的高度，最终导致该筐超限。", "错误", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    t.Text = "0.29";
                    return;
                }
            }
            else if (hs1 == 7)
            {
                // The pattern needs digits only, with no leading zero. "12" passes, while "0" and
                // "05" fail and are replaced by "5".
                if (!Regex.IsMatch(t.Text, "^(?!0)([0-9]+)$"))
                {
                    MessageBox.Show(" 钢筋种数：通用表中一个方格内输入的内容必须为数字 ，且不为0 \n\n否则可能导致部分钢筋出现在其他筐的现象，影响合并件数、总吊次\n\n或修改排版的表格中的公式格式", "错误", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    t.Text = "5";
                    return;
                }
            }
            // e.Cancel is never set, so focus can leave the box either way; only accepted text
            // reaches this loop. The loop stops one row short of RowCount, so the last row is not
            // written.
            for (int i = 0; i < MainTable.RowCount - 1; i++)
            {
                MainTable[hs1, i].Value = t.Text;
            }
            tableUpdated = true;
        }

        /// <summary>
        /// Puts dataGrid back in its own column order: column i gets DisplayIndex i and box i shows
        /// i + 1. GlobalSetup.ColumnNames is rebuilt from all of the grid's columns, including
        /// those past the eleven boxes.
        /// </summary>
        private void button_Reset_Click(object sender, EventArgs e)
        {
            GlobalSetup.ColumnNames.Clear();
            for (int i = 0; i < dataGrid.ColumnCount; i++)
            {//让列按默认序列顺序
                if (i < tb_arr.Length)
                    tb_arr[i].Text = (i + 1) + "";
                dataGrid.Columns[i].DisplayIndex = i;

                GlobalSetup.ColumnNames.Add(dataGrid.Columns[i].Name);

            }
        }

        private void button_Reset2_Click(object sender, EventArgs e)
        {
            // jh gives the first five boxes the positions 1, 5, 3, 2, 4: name 1, diagram 5, number
            // 3, sequence 2, grade/diameter 4. The remaining boxes keep 6 to 11. The save handler
            // then applies the result.
            int[] jh = { 0, 4, 2, 1, 3 };
            for (int i = 0; i < jh.Length; i++)
            {
                tb_arr[i].Text = (jh[i] + 1) + "";
            }
            for (int i = 5; i < tb_arr.Length; i++)
            {
                tb_arr[i].Text = (i + 1) + "";
            }
            button_Save_Click(null, null);
        }

        //按清单中当前的列序重新填写列排列的索引
        private void 当前列序_Click(object sender, EventArgs e)
        {
            // Reads back the grid's current visible order into the boxes before saving. The box at
            // index i gets column i's DisplayIndex plus one, so a column shown third gets "3".
            for (int i = 0; i < tb_arr.Length; i++)
            {

                tb_arr[i].Text = (dataGrid.Columns[i].DisplayIndex + 1) + "";
            }
            button_Save_Click(null, null);
        }

        //设置清单中的列排列的索引
        private void button_Save_Click(object sender, EventArgs e)
        {
            try
            {
                //将本地设置列索引和格式程序中的设置列索引统一索引格式
                System.Data.DataTable t1 = new System.Data.DataTable();
                t1.Columns.Add("索引", typeof(int));
                t1.Columns.Add("列名", typeof(string));
                for (int i = 0; i < tb_arr.Length; i++)
                {
                    DataRow dr = t1.NewRow();
                    // The box text goes into an int column; text that cannot be converted throws
                    // and ends in the message box below.
                    dr["索引"] = tb_arr[i].Text;
                    dr["列名"] = tb_arr[i].Name.Substring(3);
                    t1.Rows.Add(dr);
                }
                // The two fixed names are appended after the box rows, so with eleven boxes they
                // get indexes 12 and 13 and sort to the end unless a box uses the same number.
                string[] lz = { "筐数", "构件尺寸" };//程序中设置的列索引格式
                for (int i = 0; i < lz.Length; i++)
                {//遍历，将在本地设置中没有的设置添加到本地设置中
                    DataRow dr = t1.NewRow();
                    dr["索引"] = t1.Rows.Count + 1;
                    dr["列名"] = lz[i];
                    t1.Rows.Add(dr);
                }
                // Sorting the DefaultView and copying it with ToTable gives the rows in ascending
                // position order. For example, boxes holding 2 and 1 swap the first two names.
                t1.DefaultView.Sort = "索引 asc";
                DataTable t2 = t1.DefaultView.ToTable();
                //设置
                GlobalSetup.ColumnNames.Clear();
                for (int i = 0; i < t2.Rows.Count; i++)
                {
                    GlobalSetup.ColumnNames.Add(t2.Rows[i]["列名"] + "");
                }
                // The grid's other columns follow in their order, so the list has every column.
                foreach (DataGridViewColumn c in dataGrid.Columns)
                    if (!GlobalSetup.ColumnNames.Contains(c.Name)) GlobalSetup.ColumnNames.Add(c.Name);

                for (int i = 0; i < dataGrid.ColumnCount; i++)
                {//修改列索引
                    // DisplayIndex is assigned from 0 upward, so each move only shifts columns
                    // that have not been placed yet, and the final order matches Lb_lmpl. A name
                    // the grid lacks throws into the catch below.
                    dataGrid.Columns[GlobalSetup.ColumnNames[i]].DisplayIndex = i;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        //恢复备料清单的默认列宽
        private void 原始列宽_Click(object sender, EventArgs e)
        {
            // Two sets of thirteen widths; the checked set widens entries 0, 1 and 9 (100 to 150,
            // 180 to 300, 160 to 250). Only GlobalSetup.ColumnWidths is replaced here; no grid
            // column is resized by this method.
            int[] ge;
            if (!checkBox_sfhx.Checked)
                ge = new int[] { 100, 180, 50, 45, 45, 70, 55, 50, 60, 160, 60, 150, 150 };
            else ge = new int[] { 150, 300, 50, 45, 45, 70, 55, 50, 60, 250, 60, 150, 150 };
            GlobalSetup.ColumnWidths = new List<int>(ge);
        }
        //按当前设置重新计算各料单的长度和重量
        private void 重算_Click(object sender, EventArgs e)
        {
            // A blank unit stops the recompute with a prompt, and the confirmation dialog is shown
            // only when a unit is set.
            if (comboBox_cddw.Text.Trim() == "")
            {
                MessageBox.Show("请在\"长度单位\"下拉列表框中选择设置的长度单位！\r\n注意：上方列表框选择的是数据表中的原始单位，\r\n在此需要选择在锁定后将要采用的长度单位！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            else
            {
                DialogResult result;
                result = MessageBox.Show("将依据常规米筐规格和当前设置重新生成结果。确定继续吗？", "险！", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                if (result == DialogResult.Yes)
                {
                    // baocunshezhi runs before any file is processed, so each computation below
                    // sees the form's current settings.
                    baocunshezhi();
                    List<string> lb_liang = new List<string>();
                    // Collects the DT_* file names under gjbPath plus the part of lbmc before '》'.
                    // For example, lbmc "A》B" searches the folder gjbPath + "A".
                    DataGridViewHelper.FindFiles(EssInfo.gjbPath + lbmc.Split('》')[0], "DT_*", lb_liang);
                    // The bar's maximum equals the file count, so one step per file fills it
                    // exactly; it is hidden again once the loop ends.
                    progressBar1.Maximum = lb_liang.Count;
                    progressBar1.Value = 0;
                    progressBar1.Visible = true;
                    for (int j = 0; j < lb_liang.Count; j++)
                    {
                        // Each name is passed on with "DT_" removed.
                        MingXiBiao.Length_WeightCompute(lb_liang[j].Replace("DT_",""));
                        progressBar1.Value += 1;
                    }
                    progressBar1.Visible = false;
                }
            }
        }
    }


}
