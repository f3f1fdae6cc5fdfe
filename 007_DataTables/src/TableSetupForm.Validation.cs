/*
 * Handles the table setup form's buttons and the Validating handlers for its text boxes. Reset
 * loads default values into TableSetup and GlobalSetup, refreshes the form, saves, and sets flags.
 * Cancel reads the reset flag and, when it is set, reloads LasetTableSetup.cfg before closing.
 * Confirm needs a non-blank length unit before it saves and closes. The validators normalize the
 * text or show a message box and write back a fixed default value.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Web.Script.Serialization;
using System.Text.RegularExpressions;
using System.Text;
using Publics;

namespace DataTables
{
    public partial class TableSetupForm : Form
    {
        /// <summary>
        /// 默认初始设置
        /// 重置
        /// </summary>
        private void 重置_Click(object sender, System.EventArgs e)
        {
            TableSetup.SetValue();
            // One empty entry a grid column, so SetValve numbers the order boxes.
            GlobalSetup.ColumnNames = Enumerable.Repeat("", dataGrid.ColumnCount).ToList();
            // Must run after ColumnNames is rebuilt above, so the order boxes match the grid's
            // current column count.
            SetValve();
            // The save and column-width handlers are called directly with null sender and args, so
            // they must not use those parameters.
            button_Save_Click(null, null);
            原始列宽_Click(null, null);
            tableUpdated = true;
            // 取消_Click reads this flag to decide whether to reload the saved settings file.
            reset = true;
            TableSetup.Up_szgl = true; //数值管理
        }
        /// <summary>
        /// 确定
        /// </summary>
        private void 确定_Click(object sender, System.EventArgs e)
        {
            // Trim makes text of only spaces count as empty; the early return keeps the form open
            // without saving.
            if (comboBox_cddw.Text.Trim() == "")
            {
                MessageBox.Show("长度单位不能为空!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            // Settings are saved before Close, so closing never skips the save.
            baocunshezhi();
            Close();
        }
        /// <summary>
        /// 取消
        /// </summary>
        private void 取消_Click(object sender, System.EventArgs e)
        {
            if (reset)
            {
                TableSetup.XmlDeserialize(EssInfo.dqszPath + "LasetTableSetup.cfg");
                // Llzl holds a JSON array of string arrays, which is turned back into rows before
                // the weights are rebuilt.
                List<string[]> deserialize = jsonSerializer.Deserialize<List<string[]>>(TableSetup.Llzl); //理论重量
                TableSetup.gangjinzhongliang(deserialize);//必要
                // A loaded value under 30 is replaced by 45, e.g. 20 becomes 45, while 30 is kept.
                if (TableSetup.Lb_hg < 30) TableSetup.Lb_hg = 45;
                button_Save_Click(null, null);
                // Length and weight are recomputed only when the M_Lable header does not already
                // contain the reloaded length unit.
                if (!dataGrid.Columns["M_Lable"].HeaderText.Contains(TableSetup.Lb_cddw))
                {
                    Length_WeightCompute();
                }
            }
            Close();
        }
        /// <summary>
        ///  导出长度重量表
        /// </summary>
        private void label_dczlb_Click(object sender, EventArgs e)
        {
            List<string> savelist = new List<string>();
            int ColumnCount = MainTable.ColumnCount;
            string[] longstring = new string[ColumnCount];
            // The last grid row is skipped, so a grid with one row exports an empty file.
            for (int b = 0; b < MainTable.RowCount - 1; b++)
            {
                longstring = new string[ColumnCount];
                for (int col = 0; col < ColumnCount; col++)
                {
                    // string.Concat turns a null cell value into an empty string, so empty cells
                    // still produce their comma slot.
                    longstring[col] = string.Concat(MainTable[col, b].Value);
                }
                savelist.Add(string.Join(",", longstring));
            }
            // The false argument overwrites any existing file, and Encoding.UTF8 writes a byte
            // order mark at the start.
            StreamWriter writer = new StreamWriter(EssInfo.szPath + @"长度重量表.csv", false, System.Text.Encoding.UTF8);   //文件；末尾换行
            foreach (string text2 in savelist)
                writer.WriteLine(text2);
            writer.Close();
            MessageBox.Show("已导出长度重量表!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }
        /// <summary>
        /// 钢筋符号解释
        /// </summary>
        private void 钢筋符号解释_Click(object sender, System.EventArgs e)
        {
            SymbolExplainForm SEF = new SymbolExplainForm();
            SEF.ShowDialog();
        }
        /// <summary>
        /// 砼含钢量
        /// </summary>
        private void 砼含钢量_Click(object sender, System.EventArgs e)
        {
            ContentsForm CF = new ContentsForm();
            CF.ShowDialog();
        }
        /// <summary>
        /// 改变量单位
        /// </summary>
        private void textBox_jtxs_Validating(object sender, CancelEventArgs e)
        {
            List<string> jtxs_math = new List<string>();
            // The pattern needs at least two digits per number, so a lone "5" is not matched;
            // "150, 200 x300" becomes "150;200;300".
            Regex reg = new Regex(@"\d+(\.)?\d+");
            for (Match ma = reg.Match(textBox_jtxs.Text); ma.Success; ma = ma.NextMatch())
            {
                jtxs_math.Add(ma.Value);
            }
            if (jtxs_math.Count > 0)
                textBox_jtxs.Text = string.Join(";", jtxs_math);
            else
            {
                MessageBox.Show("请输入纯数字!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                textBox_jtxs.Text = "150;200;250;300";
            }
        }
        /// <summary>
        /// 钢筋符合组合
        /// </summary>
        private void textBox_gjfhzh_Validating(object sender, CancelEventArgs e)
        {
            // Empty text is allowed; otherwise each term is digits followed by P or F, joined by +
            // or -, e.g. "18P+14F".
            if (steelRatioTextBox.TextLength > 0 && !Regex.IsMatch(steelRatioTextBox.Text, @"^[0-9]+[PF]([+-][0-9]+[PF])*$"))
            {
                MessageBox.Show("请输入正确的格式!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                steelRatioTextBox.Text = "18P14F";
            }
        }
        /// <summary>
        /// 大概径允许误差
        /// </summary>
        private void textBox_dgjzxzj_Validating(object sender, CancelEventArgs e)    //大概径允许误差
        {
            TextBox txb = (TextBox)sender;
            // The unescaped dot matches any character, so only empty text fails this check.
            if (!Regex.IsMatch(txb.Text, "^([0-9]|.)+$"))
            {
                MessageBox.Show("请输入纯数字!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                txb.Text = "4%";
            }
        }
        /// <summary>
        /// 大概径允许尺寸-距离
        /// </summary>
        private void textBox_dgjzdcd_Validating(object sender, CancelEventArgs e)
        {
            TextBox txb = (TextBox)sender;
            // Accepts exactly three characters: 0, then 5 to 9, then 0 or 5, i.e. 050, 055 up to
            // 095.
            if (!Regex.IsMatch(txb.Text, @"^0[5-9][05]$"))
            {
                MessageBox.Show("应使用005至095数值!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                txb.Text = "070";
            }
        }
        /// <summary>
        /// 大概径允许尺寸-长度
        /// </summary>
        private void textBox_dgjzxcd_Validating(object sender, CancelEventArgs e)
        {
            TextBox txb = (TextBox)sender;
            // Digits only and at least one; "1500.5" or an empty box is rejected.
            if (!Regex.IsMatch(txb.Text, @"^[0-9]+$"))
            {
                MessageBox.Show("应使用数值!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                txb.Text = "1500";
            }
        }
        /// <summary>
        /// 大概径钢筋根数
        /// </summary>
        private void textBox_dgjzdgs_Validating(object sender, CancelEventArgs e)/*大概径钢筋根数*/
        {
            TextBox txb = (TextBox)sender;
            // Accepts one digit from 1 to 9, either alone or with a leading 0, so "3" and "03"
            // pass, while "0", "00" and "10" fail.
            if (!Regex.IsMatch(txb.Text, @"^([1-9]|0[1-9])$"))
            {
                MessageBox.Show("应使用9-1数值!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                txb.Text = "03";
            }
        }
        /// <summary>
        /// 细概径钢筋根数
        /// </summary>
        private void textBox_xgjzdgs_Validating(object sender, CancelEventArgs e)
        {
            TextBox txb = (TextBox)sender;
            // Same shape as the coarse count check, but 0 and 00 are also accepted.
            if (!Regex.IsMatch(txb.Text, @"^([0-9]|0[0-9])$"))
            {
                MessageBox.Show("应使用9-0数值!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                txb.Text = "01";
            }
        }
        /// <summary>
        /// 细概径尺寸指定值
        /// </summary>
        private void textBox_xczdzj_Validating(object sender, CancelEventArgs e)
        {
            TextBox txb = (TextBox)sender;
            // As with the error box, the dot matches any character, so only empty text is
            // rejected.
            if (!Regex.IsMatch(txb.Text, "^([0-9]|.)+$"))
            {
                MessageBox.Show("请输入正确的格式!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                txb.Text = "500";
            }
        }
        /// <summary>
        /// 用钢量系数
        /// </summary>
        private void textBox_yslxs_Validating(object sender, CancelEventArgs e)  //用钢量系数
        {
            // Text of six characters or fewer is left unchecked and is not copied into TableSetup.
            if (textBox_yslxs.TextLength > 6)
            {
                List<float> yslxs_math = new List<float>();
                Regex reg = new Regex(@"\d+(\.)?\d+");
                for (Match ma = reg.Match(textBox_yslxs.Text); ma.Success; ma = ma.NextMatch())
                {
                    yslxs_math.Add(float.Parse(ma.Value));
                }
                // Exactly four numbers of two or more digits are needed, e.g. "0.940 0.960 0.986
                // 0.942" sets Yslxs1 to Yslxs4 and displays "0.94;0.96;0.986;0.942", because float
                // formatting drops trailing zeros.
                if (yslxs_math.Count == 4)
                {
                    TableSetup.Yslxs1 = yslxs_math[0];
                    TableSetup.Yslxs2 = yslxs_math[1];
                    TableSetup.Yslxs3 = yslxs_math[2];
                    TableSetup.Yslxs4 = yslxs_math[3];
                    textBox_yslxs.Text = string.Join<float>(";", yslxs_math);
                }
                else
                {
                    MessageBox.Show("请输入正确的格式!", "提示!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    textBox_yslxs.Text = "0.940;0.960;0.986;0.942";
                }
            }
        }
        /// <summary>
        /// 顶焊缝隙
        /// </summary>
        private void textBox_dyhfgx_Validating(object sender, CancelEventArgs e)
        {
            // Text of one character or less is left unchanged.
            if (textBox_dyhfgx.TextLength > 1)
            {
                textBox_dyhfgx.Text = textBox_dyhfgx.Text.Trim();
                // Only runs of two or more spaces are collapsed; tabs and single spaces stay as
                // they are.
                textBox_dyhfgx.Text = Regex.Replace(textBox_dyhfgx.Text, "  +", " "); //空格替换为一个
            }
        }
        /// <summary>
        /// 清理所有正在使用的资源
        /// </summary>
        /// <param name="disposing">如果应释放托管资源,则为true;否则为false</param>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit dispose, never when the
            // finalizer runs.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
