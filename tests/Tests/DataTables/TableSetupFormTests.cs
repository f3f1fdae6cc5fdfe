using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using DataTables;
using Publics;
using Xunit;

namespace Tests.DataTables
{
    [Collection("Settings")]
    public class TableSetupFormTests
    {
        static readonly string[] Names = { "goujianmingcheng", "gangjinjiantu", "bianhao", "xuhao", "jibiezhijing", "xialiaochangdu",
            "genshujianshu", "zonggenshu", "zhongliang", "beizhu", "jietoushuoming", "筐数", "构件尺寸" };

        /// <summary>The host's detail list: the ordered columns, plus the length column when withLength.</summary>
        static DataGridView HostGrid(bool withLength)
        {
            DataGridView g = new DataGridView();
            foreach (string n in Names) g.Columns.Add(n, n);
            if (withLength) g.Columns.Add("长度", "长度");
            g.Rows.Add();
            g["jibiezhijing", 0].Value = "C12";
            g["zonggenshu", 0].Value = "10";
            if (withLength) g["长度", 0].Value = "3000";
            return g;
        }

        static TableSetupForm Open(DataGridView host)
        {
            TableSetupForm f = new TableSetupForm(host, new DataGridView()) { lbmc = "甲》乙》丙" };
            f.Show();
            Application.DoEvents();
            return f;
        }

        static void Defaults(string dir)
        {
            EssInfo.dqszPath = dir;
            TableSetup.SetValue();
            GlobalSetup.ColumnNames = new List<string>();
            GlobalSetup.ColumnWidths = new List<int>();
        }

        [Fact]
        public void OkSavesTheSettingsAndReopeningShowsThem()
        {
            string dir = Ui.TempDir();
            Defaults(dir);
            DataGridView host = HostGrid(true);
            using ModalReplies replies = new ModalReplies();   // answers the dialog's message boxes
            TableSetupForm f = Open(host);
            Ui.Field<TextBox>(f, "textBox_bt").Text = "新料单_D1_L2";
            Ui.Field<CheckBox>(f, "checkBox_dysj").Checked = false;
            Ui.Field<TextBox>(f, "textBox_ymsbj").Text = "25";
            Ui.Field<ComboBox>(f, "comboBox_xlcdqz").Text = "50";
            Ui.Field<TongYongBiao>(f, "MainTable")[1, 3].Value = "0.9";  // 12 mm: 0.9 kg/m
            Ui.Field<Button>(f, "确定").PerformClick();
            Application.DoEvents();
            Assert.Empty(replies.Captions);   // no box complains about a value the dialog itself showed
            Assert.True(f.IsDisposed);
            Assert.Equal("27.00", host["zhongliang", 0].Value);       // 3 m x 10 x 0.9
            Assert.Equal("长度(mmmm)", host.Columns["长度"].HeaderText);

            TableSetup.SetValue();
            TableSetup.XmlDeserialize(dir + "tableSetup.xml");
            TableSetup.gangjinzhongliang(new JavaScriptSerializer().Deserialize<List<string[]>>(TableSetup.Llzl));
            Assert.Equal(3, TableSetup.Lb_xlcdqztz);
            TableSetupForm again = Open(HostGrid(true));
            Assert.Equal("新料单_D1_L2", Ui.Field<TextBox>(again, "textBox_bt").Text);
            Assert.False(Ui.Field<CheckBox>(again, "checkBox_dysj").Checked);
            Assert.Equal("25", Ui.Field<TextBox>(again, "textBox_ymsbj").Text);
            Assert.Equal("50", Ui.Field<ComboBox>(again, "comboBox_xlcdqz").Text);
            Assert.Equal("0.9", Ui.Field<TongYongBiao>(again, "MainTable")[1, 3].Value);
            again.Close();
        }

        [Fact]
        public void ResetRestoresTheDefaultsAndTheColumnPresets()
        {
            Defaults(Ui.TempDir());
            TableSetup.Lb_bt = "改过的标题";
            TableSetup.Has_gjzl["6"] = "9";
            using ModalReplies replies = new ModalReplies();   // answers the dialog's message boxes
            TableSetupForm f = Open(HostGrid(false));
            Assert.Equal("改过的标题", Ui.Field<TextBox>(f, "textBox_bt").Text);
            Ui.Field<Button>(f, "重置").PerformClick();
            Assert.Equal("钢筋配料单", Ui.Field<TextBox>(f, "textBox_bt").Text);
            Assert.Equal("0.222", Ui.Field<TongYongBiao>(f, "MainTable")[1, 0].Value);
            Assert.Equal(13, GlobalSetup.ColumnNames.Count);
            Assert.Equal(new List<int> { 100, 180, 50, 45, 45, 70, 55, 50, 60, 160, 60, 150, 150 }, GlobalSetup.ColumnWidths);
            f.Close();
        }

        [Fact]
        public void ColumnOrderFromTheNumberedBoxes()
        {
            Defaults(Ui.TempDir());
            DataGridView host = HostGrid(false);
            using ModalReplies replies = new ModalReplies();   // answers the dialog's message boxes
            TableSetupForm f = Open(host);
            Ui.Call(f, "button_Reset2_Click", null, null);   // 1 5 3 2 4 6 7 ...
            Assert.Equal(new[] { "goujianmingcheng", "xuhao", "bianhao", "jibiezhijing", "gangjinjiantu" }, GlobalSetup.ColumnNames.GetRange(0, 5));
            Assert.Equal(new[] { "筐数", "构件尺寸" }, GlobalSetup.ColumnNames.GetRange(11, 2));
            f.Close();
        }

        [Fact]
        public void BulkFillCopiesEachBoxIntoItsOwnColumnAndRejectsBadValues()
        {
            Defaults(Ui.TempDir());
            using ModalReplies replies = new ModalReplies();   // answers the dialog's message boxes
            TableSetupForm f = Open(HostGrid(false));
            TongYongBiao table = Ui.Field<TongYongBiao>(f, "MainTable");
            TextBox stock = Ui.Field<TextBox>(f, "textBox6");
            stock.Text = "12000";
            Ui.Call(f, "textBox1_Validating", stock, new CancelEventArgs());
            Assert.Equal("12000", table[7, 0].Value);
            Assert.Equal("0", table[2, 0].Value);

            TextBox loss = Ui.Field<TextBox>(f, "textBox5");
            TextBox length = Ui.Field<TextBox>(f, "textBox_dgjzxcd");
            loss.Text = "abc";
            Ui.Call(f, "textBox1_Validating", loss, new CancelEventArgs());
            length.Text = "";
            Ui.Call(f, "textBox_dgjzxcd_Validating", length, new CancelEventArgs());
            Assert.Contains("错误", replies.Captions);
            Assert.Contains("提示!", replies.Captions);
            Assert.Equal("0.29", loss.Text);
            Assert.Equal("0", table[6, 0].Value);
            Assert.Equal("1500", length.Text);
            f.Close();
        }
    }
}
