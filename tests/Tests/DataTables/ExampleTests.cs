/*
 * Runs the toolbar jobs of the DataTables example form on its sample list. Each test's constructor
 * deletes the files earlier runs leave (saved settings, the Excel folder, .5e orders), reloads
 * TableSetup, empties GlobalSetup's column lists and opens a fresh ExampleForm; Dispose closes
 * every open form and deletes the same files again. Tests press toolbar items by text, handle
 * modal boxes through ModalReplies, and check the list and summary grids, exported and imported
 * files, cutting plans and printed PDFs. The Settings collection keeps these tests from running in
 * parallel with others in it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using DataTables;
using DataTablesExample;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using Publics;
using Xunit;
using ZXing;

namespace Tests.DataTables
{
    /// <summary>The library's jobs started from its example's buttons, on the sample list the example ships.</summary>
    [Collection("Settings")]
    public class ExampleTests : IDisposable
    {
        /// <summary>
        /// Building holds the .5e files the imports write and Order reads back.
        /// </summary>
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory, Building = Path.Combine(Dir, "Doc", "Building");
        ExampleForm form;

        public ExampleTests()
        {
            // Cleaning before SetValue keeps settings saved by an earlier run from being read.
            Clean();
            TableSetup.SetValue();
            GlobalSetup.ColumnNames = new List<string>();
            GlobalSetup.ColumnWidths = new List<int>();
            form = Start();
        }

        static ExampleForm Start()
        {
            ExampleForm f = new ExampleForm();
            f.Show();
            // DoEvents lets the form finish showing before a test presses anything.
            Application.DoEvents();
            return f;
        }

        public void Dispose()
        {
            // ToList copies the list first, since closing a form removes it from OpenForms during
            // the loop.
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Close();
            Clean();
        }

        static void Clean()
        {
            // File.Delete does not throw when the file is absent, so a first run with no saved
            // settings is fine.
            File.Delete(Path.Combine(Dir, "Doc", "config", "tableSetup.xml"));
            if (Directory.Exists(Path.Combine(Dir, "Excel"))) Directory.Delete(Path.Combine(Dir, "Excel"), true);
            foreach (string f in Directory.GetFiles(Building, "*.5e")) File.Delete(f);
        }

        void Click(string text)
        {
            form.Bar.Items.Cast<ToolStripItem>().First(i => i.Text == text).PerformClick();
            Application.DoEvents();
        }

        TableSetupForm Settings()
        {
            Click("料表设置");
            // Last is the settings form the click just opened.
            return Application.OpenForms.OfType<TableSetupForm>().Last();
        }

        static E_Table Order(string file)
        {
            // Reads back an E_Table that an import wrote as a binary-serialized file.
            using (FileStream fs = File.OpenRead(Path.Combine(Building, file))) return (E_Table)new BinaryFormatter().Deserialize(fs);
        }

        [Fact]
        public void SettingsAreSavedAndReadByTheNextRunAndResetRestoresTheDefaults()
        {
            using ModalReplies replies = new ModalReplies();
            TableSetupForm f = Settings();
            Ui.Field<TextBox>(f, "textBox_bt").Text = "示例配料单_D1";
            Ui.Field<TextBox>(f, "textBox_ymsbj").Text = "25";
            Ui.Field<TextBox>(f, "textBox_ymxbj").Text = "";   // an emptied margin keeps its value
            Ui.Field<TongYongBiao>(f, "MainTable")[1, 3].Value = "0.9";  // 12 mm: 0.9 kg/m
            Ui.Field<Button>(f, "确定").PerformClick();
            Assert.True(f.IsDisposed);
            Assert.Equal("25.20", form.List["zhongliang", 0].Value);   // 3.5 m x 8 x 0.9
            Assert.Equal("56.52", form.Summary["zhongliang", 0].Value);

            // Closing, reloading TableSetup and starting a new form stands in for the next run,
            // which reads the saved settings.
            form.Close();
            TableSetup.SetValue();
            form = Start();
            f = Settings();
            Assert.Equal("示例配料单_D1", Ui.Field<TextBox>(f, "textBox_bt").Text);
            Assert.Equal("25", Ui.Field<TextBox>(f, "textBox_ymsbj").Text);
            // The emptied margin comes back as 40.
            Assert.Equal("40", Ui.Field<TextBox>(f, "textBox_ymxbj").Text);
            Assert.Equal("0.9", Ui.Field<TongYongBiao>(f, "MainTable")[1, 3].Value);

            // Reset orders all the list's columns, more than its numbered boxes, with no complaint.
            Ui.Field<Button>(f, "重置").PerformClick();
            Assert.Equal("钢筋配料单", Ui.Field<TextBox>(f, "textBox_bt").Text);
            Assert.Equal("0.888", Ui.Field<TongYongBiao>(f, "MainTable")[1, 3].Value);
            Assert.Equal(form.List.ColumnCount, GlobalSetup.ColumnNames.Count);
            // Thirteen widths, in the list's column order.
            Assert.Equal(new List<int> { 100, 180, 50, 45, 45, 70, 55, 50, 60, 160, 60, 150, 150 }, GlobalSetup.ColumnWidths);
            Assert.Empty(replies.Captions);

            Ui.Field<ComboBox>(f, "comboBox_cddw").Text = "";
            Ui.Field<Button>(f, "确定").PerformClick();
            Assert.Equal(new[] { "提示!" }, replies.Captions);   // the length unit may not be blank
            Assert.False(f.IsDisposed);
            Ui.Field<Button>(f, "取消").PerformClick();
            Assert.True(f.IsDisposed);
        }

        [Fact]
        public void TheWorkOrderExportIsImportedBackAndSoIsTheAppendix()
        {
            using (new ModalReplies())   // opening the folder afterwards fails under Mono
                Click("导出Excel");
            // Single: the export must leave exactly one .xls under the Excel folder.
            string file = Directory.GetFiles(Path.Combine(Dir, "Excel"), "*.xls", SearchOption.AllDirectories).Single();
            // Backslashes are turned into slashes so the prefix matches on either path separator.
            Assert.StartsWith(Path.Combine(Dir, "Excel", "示例工程", "1号楼"), file.Replace('\\', '/'));
            ISheet sheet;
            using (FileStream fs = File.OpenRead(file)) sheet = new HSSFWorkbook(fs).GetSheet("基础");
            Assert.Equal("KL1 C12", sheet.GetRow(3).GetCell(1).StringCellValue);
            // 12.64 is also the C8 weight the cover prints.
            Assert.Equal(12.64, sheet.GetRow(6).GetCell(3).NumericCellValue);
            Assert.Equal(4, ((HSSFPatriarch)sheet.DrawingPatriarch).Children.Count);   // the sketches

            using (ModalReplies replies = new ModalReplies(file))
            {
                Click("导入工单");
                Assert.Equal(new[] { "请选择Excel数据工单", "成功" }, replies.Captions);
            }
            // The file name joins project, building and sheet with 》.
            E_Table order = Order("示例工程》1号楼》基础.5e");
            Assert.Equal("1", order.Uid);
            Assert.Equal(new object[] { "KL1 C12", "KL1 C12", "KZ1 C16", "KZ1 C8" }, order.Table.Rows.Cast<DataRow>().Select(r => r["DISPLNAME"]));
            Assert.Equal("12.64", order.Table.Rows[3]["MEASQTY"]);

            using (new ModalReplies(Path.Combine(Dir, "附录.xls")))
                Click("导入附录");
            DataTable appendix = Order("附录三.5e").Table;
            Assert.Equal(new object[] { "101-1", "101-2", "101-3" }, appendix.Rows.Cast<DataRow>().Select(r => r["Apic"]));
            Assert.Equal("55.76", appendix.Rows[0]["STD"]);
        }

        [Fact]
        public void EachDiametersBarsAreCutFromOneOrTwoStockLengths()
        {
            foreach (string stock in new[] { "9000", "6000/9000" })
            {
                form.Stock.Text = stock;
                Click("下料优化");
                DataTable plan = (DataTable)Application.OpenForms.Cast<Form>().Last().Controls.OfType<DataGridView>().Single().DataSource;
                Dictionary<string, int> cut = new Dictionary<string, int>();
                foreach (DataRow r in plan.Rows)
                {
                    int used = 0;
                    // Each part is "length:count" and parts are joined by '+'; "3500:2+1600:3"
                    // adds 2 to C12:3500 (with C12 as the row's grade) and uses 7000 + 4800 =
                    // 11800.
                    foreach (string part in (r["加工项1根数或等长"] + "").Split('+'))
                    {
                        string key = r["级别直径"] + ":" + part.Split(':')[0];
                        int len = int.Parse(part.Split(':')[0]), n = int.Parse(part.Split(':')[1]);
                        cut[key] = (cut.ContainsKey(key) ? cut[key] : 0) + n;
                        used += len * n;
                    }
                    // The lengths cut may not exceed the row's stock bars times the stock length.
                    Assert.True(used <= int.Parse(r["加工项1"] + "") * int.Parse(r["定尺"] + ""), "over its bars: " + r["加工项1根数或等长"]);
                }
                // The totals per diameter and length are the same whichever stock is offered.
                Assert.Equal(new Dictionary<string, int> { { "C12:3500", 8 }, { "C12:5800", 6 }, { "C16:2900", 8 }, { "C8:1600", 20 } }, cut);
                // Every stock length offered is used, compared in numeric order.
                Assert.Equal(stock.Split('/'), plan.Rows.Cast<DataRow>().Select(r => r["定尺"] + "").Distinct().OrderBy(int.Parse));
            }
            // From stock shorter than some bars only the bars that fit are cut, and no error is shown.
            foreach (string stock in new[] { "3000", "2000/3000" })
            {
                form.Stock.Text = stock;
                using (ModalReplies replies = new ModalReplies())
                {
                    Click("下料优化");
                    Assert.Empty(replies.Captions);
                }
                DataTable plan = (DataTable)Application.OpenForms.Cast<Form>().Last().Controls.OfType<DataGridView>().Single().DataSource;
                // Stock of 3000 or less is shorter than the C12 bars (3500, 5800), so only C16
                // (2900) and C8 (1600) appear.
                Assert.Equal(new[] { "C16", "C8" }, plan.Rows.Cast<DataRow>().Select(r => r["级别直径"] + "").Distinct().OrderBy(s => s));
            }
        }

        [Fact]
        public void LabelsPreviewAndPrintWithTheirTextsAndCodes()
        {
            using (ModalReplies replies = new ModalReplies())
            {
                Click("料牌预览");
                Assert.Single(replies.Captions);   // the preview, and no error box
            }
            // The time is taken before the click and handed to Ui.Printed with a text the label
            // carries.
            DateTime start = DateTime.Now;
            Click("打印料牌");
            string pdf = Ui.Printed(start, "HRB400");
            Assert.Equal(new[] { "No.1", "C12", "HRB400", "24.86" }, Ui.PdfText(pdf).Split().Where(s => s != "").Take(4));
            using (Bitmap page = Ui.PdfPage(pdf))
            {
                BarcodeReader reader = new BarcodeReader { Options = { PossibleFormats = new[] { BarcodeFormat.QR_CODE }, TryHarder = true } };
                Assert.StartsWith("/P//1/3/12/4*2/WL3000,500*12*4*2/48/HRB400/24.86?", reader.Decode(page).Text);
                // The same page is decoded again, this time for a Code 39 barcode only.
                reader.Options.PossibleFormats = new[] { BarcodeFormat.CODE_39 };
                Assert.Equal("0001", reader.Decode(page).Text);
            }
        }

        [Fact]
        public void TheCoverPreviewsAndPrintsTheSummaryCells()
        {
            using (ModalReplies replies = new ModalReplies())
            {
                Click("封面预览");
                Assert.Single(replies.Captions);
            }
            DateTime start = DateTime.Now;
            Click("打印封面");
            Assert.Equal(new[] { "钢筋配料单", "级别直径", "总根数", "重量(kg)", "C12", "14", "55.76", "C16", "8", "36.66", "C8", "20", "12.64" },
                Ui.PdfText(Ui.Printed(start, "钢筋配料单")).Split().Where(s => s != ""));

            // A list of one diameter: its summary has one row, which the cover prints too.
            foreach (DataGridViewRow r in form.List.Rows)
                if (!r.IsNewRow) r.Cells["jibiezhijing"].Value = "C20";
            Settings().Close();
            start = DateTime.Now;
            Click("打印封面");
            // All 42 bars are now C20: 14 + 8 + 20 = 42 and 55.76 + 36.66 + 12.64 = 105.06.
            Assert.Equal(new[] { "钢筋配料单", "级别直径", "总根数", "重量(kg)", "C20", "42", "105.06" },
                Ui.PdfText(Ui.Printed(start, "C20")).Split().Where(s => s != ""));
        }
    }
}
