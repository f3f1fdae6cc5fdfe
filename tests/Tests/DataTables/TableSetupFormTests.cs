/*
 * Tests `TableSetupForm` against a host grid whose columns are named in `Names`. Private controls
 * and handlers are reached by reflection through `Ui.Field` and `Ui.Call`. `Defaults` points
 * `dqszPath` at a temp folder, resets `TableSetup` and empties the `GlobalSetup` column lists, so
 * each test starts from the same state. `ModalReplies` closes the message boxes the handlers raise
 * and keeps their captions for the asserts.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using DataTables;
using Publics;
using Xunit;

namespace Tests.DataTables
{
    [Collection("Settings")]
    public class TableSetupFormTests
    {
        /// <summary>
        /// Thirteen columns in host order; the reset handler reorders them by the number each
        /// column's box holds.
        /// </summary>
        static readonly string[] Names = { "goujianmingcheng", "gangjinjiantu", "bianhao", "xuhao", "jibiezhijing", "xialiaochangdu",
            "genshujianshu", "zonggenshu", "zhongliang", "beizhu", "jietoushuoming", "筐数", "构件尺寸" };

        /// <summary>The host's detail list: the ordered columns.</summary>
        static DataGridView HostGrid()
        {
            DataGridView g = new DataGridView();
            foreach (string n in Names) g.Columns.Add(n, n);
            // One row with a grade/diameter value and a total count, so the form has data to fill
            // into.
            g.Rows.Add();
            g["jibiezhijing", 0].Value = "C12";
            g["zonggenshu", 0].Value = "10";
            return g;
        }

        static TableSetupForm Open(DataGridView host)
        {
            // `lbmc` is set in the initializer, before `Show` runs the form's load code.
            TableSetupForm f = new TableSetupForm(host, new DataGridView()) { lbmc = "甲》乙》丙" };
            f.Show();
            // Lets pending window messages from `Show` be handled before the test touches the
            // controls.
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
        public void ColumnOrderFromTheNumberedBoxes()
        {
            Defaults(Ui.TempDir());
            DataGridView host = HostGrid();
            using ModalReplies replies = new ModalReplies();   // answers the dialog's message boxes
            TableSetupForm f = Open(host);
            Ui.Call(f, "button_Reset2_Click", null, null);   // 1 5 3 2 4 6 7 ...
            // Each column moves to the position its box holds. Columns 0 to 4 hold boxes 1, 5, 3,
            // 2 and 4, so `xuhao` (box 2) comes second and `gangjinjiantu` (box 5) comes fifth.
            Assert.Equal(new[] { "goujianmingcheng", "xuhao", "bianhao", "jibiezhijing", "gangjinjiantu" }, GlobalSetup.ColumnNames.GetRange(0, 5));
            // The last two columns keep their places 11 and 12.
            Assert.Equal(new[] { "筐数", "构件尺寸" }, GlobalSetup.ColumnNames.GetRange(11, 2));
            f.Close();
        }

        [Fact]
        public void BulkFillCopiesEachBoxIntoItsOwnColumnAndRejectsBadValues()
        {
            Defaults(Ui.TempDir());
            using ModalReplies replies = new ModalReplies();   // answers the dialog's message boxes
            TableSetupForm f = Open(HostGrid());
            TongYongBiao table = Ui.Field<TongYongBiao>(f, "MainTable");
            TextBox stock = Ui.Field<TextBox>(f, "textBox6");
            stock.Text = "12000";
            // One `Validating` handler serves several boxes; the sender decides which column it
            // fills.
            Ui.Call(f, "textBox1_Validating", stock, new CancelEventArgs());
            // The stock length lands in column 7 of the main table, while column 2 reads "0".
            Assert.Equal("12000", table[7, 0].Value);
            Assert.Equal("0", table[2, 0].Value);

            TextBox loss = Ui.Field<TextBox>(f, "textBox5");
            TextBox length = Ui.Field<TextBox>(f, "textBox_dgjzxcd");
            loss.Text = "abc";
            // "abc" is not a number: an error box opens, the box reverts to 0.29 and column 6
            // keeps "0".
            Ui.Call(f, "textBox1_Validating", loss, new CancelEventArgs());
            length.Text = "";
            // An empty length brings a prompt and falls back to 1500.
            Ui.Call(f, "textBox_dgjzxcd_Validating", length, new CancelEventArgs());
            Assert.Contains("错误", replies.Captions);
            Assert.Contains("提示!", replies.Captions);
            Assert.Equal("0.29", loss.Text);
            Assert.Equal("0", table[6, 0].Value);
            Assert.Equal("1500", length.Text);
            f.Close();
        }

        [Fact]
        public void AChosenLabelStyleWithItsFileIsKept()
        {
            string dir = Ui.TempDir();
            Defaults(dir);
            EssInfo.confPath = dir;
            // An empty .ini file is enough for the style to be listed.
            System.IO.File.WriteAllText(dir + "我的料牌样式.ini", "");
            using ModalReplies replies = new ModalReplies();
            TableSetupForm f = Open(HostGrid());
            ComboBox styles = Ui.Field<ComboBox>(f, "comboBox_lpys");
            styles.Text = "我的料牌样式";
            Ui.Call(f, "label_xsbcysz_Click", null, null);   // the hidden page lists the styles
            Assert.Equal("我的料牌样式", styles.Text);
            // The choice is kept both in the combo box and in `TableSetup.Lb_lpys`.
            Assert.Equal("我的料牌样式", TableSetup.Lb_lpys);
            f.Close();
        }
    }
}
