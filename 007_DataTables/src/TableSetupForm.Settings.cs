/*
 * Moves settings between the static TableSetup object and the controls of this settings form, and
 * adds the form's event handlers. SetValve fills the controls from TableSetup and rebuilds
 * MainTable. baocunshezhi reads the controls back, parses the numeric fields, derives some
 * dependent values and writes TableSetup to tableSetup.xml under EssInfo.dqszPath.
 * LoadMaterialStyles fills the lpys style list from .ini files in EssInfo.confPath, and several
 * handlers restore defaults or keep paired options consistent. The tableUpdated flag is cleared
 * when loading ends; if it is true at save time, MainTable is serialized and lengths and weights
 * are recomputed.
 */
using Ediagram;
using liaopai;
using Publics;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace DataTables
{
	public partial class TableSetupForm : Form
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void comboBox_jtcdqz_Leave(object sender, EventArgs e)
		{
			// When the cddw choice is "其他", the text is forced to "有标选" whatever was typed;
			// otherwise only empty text or "0" is replaced.
			if (comboBox_jtcdqz.Text == "" || comboBox_jtcdqz.Text == "0" || comboBox_cddw.Text == "其他")
			{
				comboBox_jtcdqz.Text = "有标选";
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void comboBox_xlcdqz_Leave(object sender, EventArgs e)
		{
			// Same default rule as the jtcdqz box, but it does not depend on the cddw choice.
			if (comboBox_xlcdqz.Text == "" || comboBox_xlcdqz.Text == "0")
			{
				comboBox_xlcdqz.Text = "归上刀";
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void label_xsbcysz_Click(object sender, EventArgs e)
		{
			// Assigning Parent adds tabPage4 to tabControl1's pages, so the page can be selected
			// even if it was detached.
			tabPage4.Parent = tabControl1;
			tabControl1.SelectedTab = tabPage4;
			LoadMaterialStyles();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void comboBox_lpys_SelectedIndexChanged(object sender, EventArgs e)
		{
			// An empty name or "系统样式" means the built-in style: the custom-style button is hidden
			// and two layout choices are offered. Any other style name shows the button and offers
			// six choices. SetValve calls this with null arguments so that the lpbj list matches a
			// loaded style.
			if (comboBox_lpys.Text == "系统样式" || comboBox_lpys.Text == "")
			{
				自定义料牌样式.Visible = false;
				comboBox_lpbj.Items.Clear();
				comboBox_lpbj.Items.Add("标准(1)");
				comboBox_lpbj.Items.Add("标准(2)");
				return;
			}
			自定义料牌样式.Visible = true;
			comboBox_lpbj.Items.Clear();
			comboBox_lpbj.Items.Add("不变");
			comboBox_lpbj.Items.Add("调整一");
			comboBox_lpbj.Items.Add("调整二");
			comboBox_lpbj.Items.Add("调整三");
			comboBox_lpbj.Items.Add("调整四");
			comboBox_lpbj.Items.Add("调整五");
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void 自定义料牌样式_Click(object sender, EventArgs e)
		{
			// has_fmsj is shared through GlobalSetup and created on first use. Entries are added
			// only when their guard key is missing, because Hashtable.Add throws on a duplicate
			// key.
			if (GlobalSetup.has_fmsj == null)
			{
				GlobalSetup.has_fmsj = new Hashtable();
			}
			if (GlobalSetup.has_fmsj["项目名称"] == null)
			{
				// Parts 0 to 2 of lbmc become name, spec and remark. A fourth part is joined back
				// onto the remark with the separator, so "A》B》C》D" gives the remark "C》D"; later
				// parts are not used.
				string[] array = lbmc.Split('》');
				GlobalSetup.has_fmsj.Add("项目名称", TableSetup.Lb_xmmc);
				GlobalSetup.has_fmsj.Add("材料名称", array[0]);
				GlobalSetup.has_fmsj.Add("规      格", array[1]);
				GlobalSetup.has_fmsj.Add("备注", array[2] + ((array.Length > 3) ? ("》" + array[3]) : ""));
			}
			// The whole block of label entries is guarded by "编号" alone. The 一般说明 text is taken
			// from textBox_lpyj only on the first click that adds it.
			if (GlobalSetup.has_fmsj["编号"] == null)
			{
				GlobalSetup.has_fmsj.Add("编号", "编      号：");
				GlobalSetup.has_fmsj.Add("扶手长度", "扶手长度：");
				GlobalSetup.has_fmsj.Add("扶手绳孔距", "扶手绳孔距：");
				GlobalSetup.has_fmsj.Add("扶手直径", "扶手圆孔径：");
				GlobalSetup.has_fmsj.Add("栏杆间距", "高度：");
				GlobalSetup.has_fmsj.Add("栏杆扁铁", "扶手厚度：");
				GlobalSetup.has_fmsj.Add("传动绳直径", "传动绳直径：");
				GlobalSetup.has_fmsj.Add("一般说明", textBox_lpyj.Text);
			}
			// The list is cleared first because LoadMaterialStyles only appends, so repeated
			// clicks would otherwise duplicate the entries.
			comboBox_lpys.Items.Clear();
			LoadMaterialStyles();
			// The selected style's own .ini file is used only if its name is longer than one
			// character and the file exists. For example, "料牌样式2" with its file present opens
			// confPath + "料牌样式2.ini"; anything else falls back to 料牌样式.ini.
			string fileName = (comboBox_lpys.Text.Length > 1 && File.Exists(EssInfo.confPath + comboBox_lpys.Text + ".ini")) ? (EssInfo.confPath + comboBox_lpys.Text + ".ini") : (EssInfo.confPath + "料牌样式.ini");
			// The editor is shown modelessly and kept on top, so this form stays usable while it
			// is open.
			CoverForm coverForm = new CoverForm(fileName, "自定义料牌", 11.81f);
			coverForm.TopMost = true;
			coverForm.Show();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void LoadMaterialStyles()
		{
			// Reconciles the combo text with TableSetup.Lb_lpys. An empty combo takes the stored
			// name if that name's file exists. A different typed name is stored if its file exists
			// and is cleared if not, so this method only ever stores a name whose file exists.
			if (comboBox_lpys.Text == "" && TableSetup.Lb_lpys != "" && File.Exists(EssInfo.confPath + TableSetup.Lb_lpys + ".ini"))
			{
				comboBox_lpys.Text = TableSetup.Lb_lpys;
			}
			else if (comboBox_lpys.Text != "" && TableSetup.Lb_lpys != comboBox_lpys.Text)
			{
				if (File.Exists(EssInfo.confPath + comboBox_lpys.Text + ".ini"))
				{
					TableSetup.Lb_lpys = comboBox_lpys.Text;
				}
				else
				{
					comboBox_lpys.Text = "";
				}
			}
			// Two fixed entries come first, then every file in confPath whose name contains
			// "料牌样式". The last four characters are cut off each name, which removes ".ini":
			// "料牌样式A.ini" is listed as "料牌样式A".
			comboBox_lpys.Items.Add("系统样式");
			comboBox_lpys.Items.Add("自定义样式一(56 kB)");
			DirectoryInfo dirs = new DirectoryInfo(EssInfo.confPath);
			foreach (FileInfo file in dirs.GetFiles())
			{
				if (file.Name.Contains("料牌样式"))
				{
					comboBox_lpys.Items.Add(file.Name.Substring(0, file.Name.Length - 4));
				}
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void 加工单价_Click(object sender, EventArgs e)
		{
			// Each click opens a new, independent window.
			JiaGongDanJia form = new JiaGongDanJia();
			form.Show();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void textBox_2wmnr_Leave(object sender, EventArgs e)
		{
			// Keeps only the lines made of digits, a hyphen and any text, each ending in CRLF, and
			// drops all other lines. "1-a\r\nxyz\r\n2-b\r\n" becomes "1-a\r\n2-b\r\n". A final
			// line without a trailing CRLF is dropped as well.
			if (textBox_2wmnr.TextLength > 1)
			{
				List<string> list = new List<string>();
				// '.' does not match '\n', so each match stays within a single line.
				for (Match match = new Regex("([0-9]+-.*\r\n)", RegexOptions.IgnoreCase).Match(textBox_2wmnr.Text); match.Success; match = match.NextMatch())
				{
					list.Add(match.Value);
				}
				textBox_2wmnr.Text = string.Join("", list);
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void checkBox_tjstsl_Click(object sender, EventArgs e)
		{
			// Click is raised after Checked has toggled, so checking this box clears the other
			// one. Unchecking it leaves the other box alone, and setting Checked from code raises
			// no Click, so the two handlers cannot loop.
			if (checkBox_tjstsl.Checked)
			{
				checkBox_tjtthst.Checked = false;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void checkBox_tjtthst_Click(object sender, EventArgs e)
		{
			if (checkBox_tjtthst.Checked)
			{
				checkBox_tjstsl.Checked = false;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void label9_MouseDown(object sender, MouseEventArgs e)
		{
			// Only a right button press does anything.
			if (e.Button == MouseButtons.Right)
			{
				// Methods.getInof is called first when EssInfo.sh is shorter than 15 characters.
				// The next check needs more than 15 characters, so a length of exactly 15 does
				// nothing.
				if (EssInfo.sh.Length < 15)
				{
					Methods.getInof();
				}
				if (EssInfo.sh.Length > 15 && Methods.IsConnected())
				{
					// A positive result turns label_xsbcysz pale green; any other result leaves
					// its color unchanged.
					int num = EssInfo.Service.jmsxf(EssInfo.sh);
					if (num > 0)
					{
						label_xsbcysz.ForeColor = Color.PaleGreen;
					}
				}
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void SetValve()
		{
			comboBox_kzdj.Text = TableSetup.Kzdj;
			comboBox_tqd.Text = TableSetup.Tqd;
			// The mgcs value is derived again from Kzdj and Tqd, not read back from the stored
			// Mgcs.
			textBox_mgcs.Text = Methods.huoqumaogucanshu(TableSetup.Kzdj, TableSetup.Tqd);
			// A Djxs value above 2 is shown with a suffix appended: 3 becomes "3（推荐0.5）", while
			// 0.5 is shown as "0.5".
			comboBox_djxs.Text = TableSetup.Djxs + ((TableSetup.Djxs > 2f) ? "（推荐0.5）" : "");
			comboBox_cddw.Text = TableSetup.Lb_cddw;
			comboBox_jtcdqz.Text = TableSetup.Lb_jtcdqz + "";
			comboBox_xlcdqz.Text = TableSetup.Lb_xlcdqz + "";
			textBox1.Text = TableSetup.Gujin;
			textBox4.Text = TableSetup.Yanshenlv;
			checkBox_kqyybb.Checked = TableSetup.Kqyybb;
			checkBox_xszgs.Checked = TableSetup.Xszgs;
			checkBox_xsxh.Checked = TableSetup.Xsxh;
			checkBox_xszl.Checked = TableSetup.Xszl;
			checkBox_xsjtbh.Checked = TableSetup.Xsjtbh;
			checkBox_myybt.Checked = TableSetup.Myybt;
			checkBox_dyfm.Checked = TableSetup.Dyfm;
			checkBox_dymgz.Checked = TableSetup.Dygmz;
			checkBox_dycd.Checked = TableSetup.Dycd;
			checkBox_dyzl.Checked = TableSetup.Dyzl;
			checkBox_dysj.Checked = TableSetup.Dysj;
			checkBox_sfA4.Checked = TableSetup.SfA4;
			checkBox_sfhx.Checked = TableSetup.Sfhx;
			checkBox_spjz.Checked = TableSetup.Spjz;
			textBox_bt.Text = TableSetup.Lb_bt;
			textBox_yj.Text = TableSetup.Lb_yj;
			textBox_ymsbj.Text = TableSetup.Lb_ymsbj + "";
			textBox_ymxbj.Text = TableSetup.Lb_ymxbj + "";
			textBox_ymzbj.Text = TableSetup.Lb_ymzbj + "";
			textBox_ymybj.Text = TableSetup.Lb_ymybj + "";
			checkBox_fzblgg.Checked = TableSetup.Fzblgg;
			checkBox_fzblgs.Checked = TableSetup.Fzblgs;
			checkBox_blfmbz.Checked = TableSetup.Blfmbz;
			checkBox_hbxtfd.Checked = TableSetup.Hbxtfd;
			checkBox_xhmcybz.Checked = TableSetup.Xhmcybz;
			checkBox_dysjcsj.Checked = TableSetup.Dysjcsj;
			textBox_dgjzxzj.Text = TableSetup.Dgjzxzj + "";
			// The value is padded with zeros to three digits, so 50 is shown as "050".
			textBox_dgjzdcd.Text = TableSetup.Dgjzdcd.ToString("000");
			textBox_dgjzxcd.Text = TableSetup.Dgjzxcd + "";
			textBox_dgjzdgs.Text = TableSetup.Dgjzdgs + "";
			textBox_xgjzdgs.Text = TableSetup.Xgjzdgs + "";
			textBox_jtxs.Text = TableSetup.Jtxs;
			checkBox_gjfhzh.Checked = TableSetup.Gjfhzh;
			steelRatioTextBox.Text = TableSetup.GjfhzhStr;
			textBox_dyhfgx.Text = TableSetup.Dyhfgx;
			checkBox_crjgbjl.Checked = TableSetup.Crjgbjl;
			checkBox_arqjwjj.Checked = TableSetup.Arqjwjj;
			checkBox_ykhfghz.Checked = TableSetup.Ykhfghz;
			textBox_lpyj.Text = TableSetup.Lb_lpyj;
			comboBox_lpys.Text = TableSetup.Lb_lpys;
			comboBox_lpbj.Text = TableSetup.Lb_lpbj;
			checkBox_lpxsfgzf.Checked = TableSetup.Lpxsfgzf;
			checkBox_lpxszl.Checked = TableSetup.Lpxszl;
			checkBox_hzllbblbz.Checked = TableSetup.Hzllbblbz;
			checkBox_tjbl2xs.Checked = TableSetup.Tjbl2xs;
			checkBox_tjstsl.Checked = TableSetup.Tjstsl;
			checkBox_tjtthst.Checked = TableSetup.Tjtthst;
			checkBox_szsdklbgb.Checked = TableSetup.Szsdklbgb;
			checkBox_sclbdgbwz.Checked = TableSetup.Sclbdgbwz;
			checkBox_xlcdcycts.Checked = TableSetup.Xlcdcycts;
			checkBox_dcjttp.Checked = TableSetup.Dcjttp;
			checkBox_dcztp.Checked = TableSetup.Dcztp;
			checkBox_dcxlsx.Checked = TableSetup.Dcxlsx;
			// The four values are joined with colons: 1, 2, 3 and 4 give "1:2:3:4".
			textBox_yslxs.Text = TableSetup.Yslxs1 + ":" + TableSetup.Yslxs2 + ":" + TableSetup.Yslxs3 + ":" + TableSetup.Yslxs4;
			textBox_xczdzj.Text = TableSetup.Xczdzj + "";
			textBox_2wmnr.Text = TableSetup.Ewmnr;
			comboBox_lpys_SelectedIndexChanged(null, null);
			// Column positions are filled only when the stored name list has as many entries as
			// the grid has columns. Each box gets the 1-based position of its own name minus its
			// first three characters. A name found at index 2 shows "3", and a name that is not
			// found shows "0".
			if (GlobalSetup.ColumnNames != null && GlobalSetup.ColumnNames.Count == dataGrid.ColumnCount)
			{
				for (int i = 0; i < tb_arr.Length; i++)
				{
					tb_arr[i].Text = GlobalSetup.ColumnNames.IndexOf(tb_arr[i].Name.Substring(3)) + 1 + "";
				}
			}
			// SetDataGridview runs after the text boxes are set, so it overwrites textBox1 and
			// textBox4 with first-row table values.
			SetDataGridview();
			// Cleared last, so a later save re-serializes MainTable only if something sets the
			// flag after loading.
			tableUpdated = false;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void SetDataGridview()
		{
			MainTable.Rows.Clear();
			List<float> list = new List<float>();
			// Keys are parsed as floats and sorted so that rows appear in ascending numeric order.
			// Keys "12", "8" and "10" give the rows 8, 10, 12.
			foreach (DictionaryEntry item in TableSetup.Has_gjzl)
			{
				list.Add(float.Parse(item.Key + ""));
			}
			list.Sort();
			for (int i = 0; i < list.Count; i++)
			{
				MainTable.Rows.Add();
				// The key text is rebuilt from the float. Lookups in the other hashtables succeed
				// only when this text matches the stored key, as "12" → 12 → "12" does.
				string key = list[i] + "";
				MainTable[0, i].Value = key;
				MainTable[1, i].Value = TableSetup.Has_gjzl[key];
				MainTable[2, i].Value = TableSetup.Has_gkcd[key];
				MainTable[3, i].Value = TableSetup.Has_lgwg[key];
				MainTable[4, i].Value = TableSetup.Has_bjwg[key];
				MainTable[5, i].Value = TableSetup.Has_jsdkj[key];
				MainTable[6, i].Value = TableSetup.Has_gjsh[key];
				MainTable[7, i].Value = TableSetup.Has_yccd[key];
			}
			// The text boxes show columns 2 to 7 of the first, smallest-key row.
			textBox1.Text = MainTable[2, 0].Value + "";
			textBox2.Text = MainTable[3, 0].Value + "";
			textBox3.Text = MainTable[4, 0].Value + "";
			textBox4.Text = MainTable[5, 0].Value + "";
			textBox5.Text = MainTable[6, 0].Value + "";
			textBox6.Text = MainTable[7, 0].Value + "";
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void baocunshezhi()
		{
			// Moving the focus raises Leave on the control being edited, so its default-restoring
			// handler runs before the values are read.
			textBox_bt.Focus();
			comboBox_cddw_SelectedIndexChanged(null, null);
			TableSetup.Kzdj = comboBox_kzdj.Text;
			TableSetup.Tqd = comboBox_tqd.Text;
			TableSetup.Mgcs = textBox_mgcs.Text;
			TableSetup.Djxs = DataGridViewHelper.TextToNum(comboBox_djxs.Text);
			// For the "台阶式电动扶梯" project the four fields are used as typed. Otherwise they are
			// joined with '》' and passed through Methods.lbszxr. Either way, entries 1 and 2 must
			// parse as integers.
			string[] array = ((xiangmu != null && xiangmu == "台阶式电动扶梯") ? new string[4]
			{
				comboBox_cddw.Text,
				comboBox_jtcdqz.Text,
				comboBox_xlcdqz.Text,
				textBox_yj.Text
			} : Methods.lbszxr(comboBox_cddw.Text + "》" + comboBox_jtcdqz.Text + "》" + comboBox_xlcdqz.Text + "》" + textBox_yj.Text));
			TableSetup.Lb_cddw = array[0];
			// "Yd" gives a factor of 10 and any other unit gives 1. Length_WeightCompute passes
			// this factor to List_diagram.SetDanwei.
			if (TableSetup.Lb_cddw == "Yd")
			{
				TableSetup.Lb_cddwxs = 10;
			}
			else
			{
				TableSetup.Lb_cddwxs = 1;
			}
			TableSetup.Lb_jtcdqz = int.Parse(array[1]);
			TableSetup.Lb_xlcdqz = int.Parse(array[2]);
			TableSetup.Lb_yj = array[3];
			TableSetup.Gujin = textBox1.Text;
			TableSetup.Yanshenlv = textBox4.Text;
			TableSetup.Kqyybb = checkBox_kqyybb.Checked;
			TableSetup.Xszgs = checkBox_xszgs.Checked;
			TableSetup.Xsxh = checkBox_xsxh.Checked;
			TableSetup.Xszl = checkBox_xszl.Checked;
			TableSetup.Xsjtbh = checkBox_xsjtbh.Checked;
			TableSetup.Myybt = checkBox_myybt.Checked;
			TableSetup.Dyfm = checkBox_dyfm.Checked;
			TableSetup.Dygmz = checkBox_dymgz.Checked;
			TableSetup.Dycd = checkBox_dycd.Checked;
			TableSetup.Dyzl = checkBox_dyzl.Checked;
			TableSetup.Dysj = checkBox_dysj.Checked;
			TableSetup.SfA4 = checkBox_sfA4.Checked;
			TableSetup.Sfhx = checkBox_sfhx.Checked;
			TableSetup.Spjz = checkBox_spjz.Checked;
			TableSetup.Lb_bt = textBox_bt.Text;
			// Empty or non-numeric margin text keeps the previously stored value.
			int margin;
			if (int.TryParse(textBox_ymsbj.Text, out margin)) { TableSetup.Lb_ymsbj = margin; }
			if (int.TryParse(textBox_ymxbj.Text, out margin)) { TableSetup.Lb_ymxbj = margin; }
			if (int.TryParse(textBox_ymzbj.Text, out margin)) { TableSetup.Lb_ymzbj = margin; }
			if (int.TryParse(textBox_ymybj.Text, out margin)) { TableSetup.Lb_ymybj = margin; }
			TableSetup.Fzblgg = checkBox_fzblgg.Checked;
			TableSetup.Fzblgs = checkBox_fzblgs.Checked;
			TableSetup.Blfmbz = checkBox_blfmbz.Checked;
			TableSetup.Hbxtfd = checkBox_hbxtfd.Checked;
			TableSetup.Xhmcybz = checkBox_xhmcybz.Checked;
			TableSetup.Dysjcsj = checkBox_dysjcsj.Checked;
			// Unlike the margin fields, these use int.Parse, which throws on empty or non-numeric
			// text. The XML below is then not written.
			TableSetup.Dgjzxzj = int.Parse(textBox_dgjzxzj.Text);
			TableSetup.Dgjzdcd = int.Parse(textBox_dgjzdcd.Text);
			TableSetup.Dgjzxcd = int.Parse(textBox_dgjzxcd.Text);
			TableSetup.Dgjzdgs = int.Parse(textBox_dgjzdgs.Text);
			TableSetup.Xgjzdgs = int.Parse(textBox_xgjzdgs.Text);
			TableSetup.Jtxs = textBox_jtxs.Text;
			TableSetup.Gjfhzh = checkBox_gjfhzh.Checked;
			TableSetup.GjfhzhStr = steelRatioTextBox.Text;
			// Text of two characters or fewer switches the option off. Longer text that matches
			// the pattern is split into GjfhzhS; text that does not match leaves GjfhzhS unchanged
			// and the option on.
			if (TableSetup.Gjfhzh)
			{
				if (TableSetup.GjfhzhStr.Length > 2)
				{
					// Example: "ABL-L-12" gives group 1 "AB", group 3 "L" and group 5 "L-12". The
					// greedy first group is pushed back until a letter L is followed by an
					// optional separator run and "L-" plus digits at the end of the text.
					string pattern = "^(.*)([·-]*([lL]))([·-]*([lL]-\\d+))$";
					if (Regex.IsMatch(TableSetup.GjfhzhStr, pattern))
					{
						Match match = Regex.Match(TableSetup.GjfhzhStr, pattern);
						TableSetup.GjfhzhS[0] = match.Groups[1].Value;
						TableSetup.GjfhzhS[1] = match.Groups[3].Value;
						TableSetup.GjfhzhS[2] = match.Groups[5].Value;
					}
				}
				else
				{
					TableSetup.Gjfhzh = false;
				}
			}
			TableSetup.Dyhfgx = textBox_dyhfgx.Text;
			TableSetup.Crjgbjl = checkBox_crjgbjl.Checked;
			TableSetup.Arqjwjj = checkBox_arqjwjj.Checked;
			TableSetup.Ykhfghz = checkBox_ykhfghz.Checked;
			TableSetup.Lb_lpyj = textBox_lpyj.Text;
			TableSetup.Lb_lpys = comboBox_lpys.Text;
			TableSetup.Lb_lpbj = comboBox_lpbj.Text;
			TableSetup.Lpxsfgzf = checkBox_lpxsfgzf.Checked;
			TableSetup.Lpxszl = checkBox_lpxszl.Checked;
			TableSetup.Hzllbblbz = checkBox_hzllbblbz.Checked;
			TableSetup.Tjbl2xs = checkBox_tjbl2xs.Checked;
			TableSetup.Tjstsl = checkBox_tjstsl.Checked;
			TableSetup.Tjtthst = checkBox_tjtthst.Checked;
			TableSetup.Szsdklbgb = checkBox_szsdklbgb.Checked;
			TableSetup.Sclbdgbwz = checkBox_sclbdgbwz.Checked;
			TableSetup.Xlcdcycts = checkBox_xlcdcycts.Checked;
			TableSetup.Dcjttp = checkBox_dcjttp.Checked;
			TableSetup.Dcztp = checkBox_dcztp.Checked;
			TableSetup.Dcxlsx = checkBox_dcxlsx.Checked;
			TableSetup.Xczdzj = int.Parse(textBox_xczdzj.Text);
			TableSetup.Ewmnr = textBox_2wmnr.Text;
			// MainTable is round-tripped through JSON into a list of string arrays for
			// gangjinzhongliang. Lengths and weights are recomputed even when MainTable has no
			// columns.
			if (tableUpdated)
			{
				if (MainTable.ColumnCount > 0)
				{
					TableSetup.Llzl = DataGridViewHelper.DataGridViewToJson(MainTable);
					TableSetup.gangjinzhongliang(jsonSerializer.Deserialize<List<string[]>>(TableSetup.Llzl));
				}
				Length_WeightCompute();
			}
			// A xlcdqz of 50 sets the adjustment to 3; any other value sets it to 0.
			if (TableSetup.Lb_xlcdqz == 50)
			{
				TableSetup.Lb_xlcdqztz = 3;
			}
			else
			{
				TableSetup.Lb_xlcdqztz = 0;
			}
			MingXiBiao.zhidingliexu_liekuan(dataGrid);
			MingXiBiao.zhidingliexu_liekuan(dgv_hz);
			// The file is written last, after every field and derived value has been set.
			TableSetup.XmlSerialize(EssInfo.dqszPath + "tableSetup.xml");
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Length_WeightCompute()
		{
			// The unit is put into the header, so "Yd" gives "长度(Ydmm)".
			dataGrid.Columns["长度"].HeaderText = "长度(" + TableSetup.Lb_cddw + "mm)";
			List_diagram.SetDanwei(TableSetup.Lb_cddwxs, TableSetup.Lb_jtcdqz, TableSetup.Lb_cddw == "Yd");
			// Rows from 0 to RowCount-2 are recomputed; the last grid row is excluded.
			MingXiBiao.Length_WeightCompute(dataGrid, 0, dataGrid.RowCount - 2);
			TableSetup.bool_save = true;
		}
	}
}
