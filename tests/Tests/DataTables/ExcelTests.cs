/*
 * Tests the `EJ_NPOI` Excel round trips: exporting a grid, exporting a work order with its cover
 * sheet, and importing an .xlsx work order into a serialized `E_Table`. Each export runs through
 * `Export` and writes into a fresh `Ui.TempDir` folder. The test then reads the written .xls back
 * with NPOI and checks cells by row and column index. The class joins the "Settings" collection
 * because it writes static settings such as `TableSetup.ExcelPath` and `EssInfo.gjbPath`, which
 * other classes in that collection also read.
 */
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using DataTables;
using Ediagram;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using Publics;
using Xunit;

namespace Tests.DataTables
{
    [Collection("Settings")]
    public class ExcelTests
    {
        /// <summary>
        /// Two line segments with endpoints, a pen number and a label. The import test reads the
        /// second segment's "500" back out of the stored diagram.
        /// </summary>
        const string Sketch = "[{\"Pen\":1,\"X1\":0,\"Y1\":0,\"X2\":300,\"Y2\":0,\"Text\":\"3000\"},{\"Pen\":1,\"X1\":300,\"Y1\":0,\"X2\":300,\"Y2\":50,\"Text\":\"500\"}]";

        /// <summary>Runs an export; opening the folder in the file manager fails under Mono, after the file is written.</summary>
        static void Export(System.Action export)
        {
            // Only `Win32Exception` is swallowed, so any other failure of the export still fails
            // the test.
            try { export(); }
            catch (Win32Exception) { }
        }

        static HSSFWorkbook Read(string path)
        {
            // The `HSSFWorkbook` constructor reads the whole stream, so the file can be closed
            // before the workbook is used.
            using (FileStream fs = File.OpenRead(path)) return new HSSFWorkbook(fs);
        }

        [Fact]
        public void GridExportWritesTitleHeadersBodyAndPageSetup()
        {
            DataGridView dgv = new DataGridView();
            dgv.Columns.Add("a", "编号");
            dgv.Columns.Add("b", "长度");
            dgv.Rows.Add("KL1", "3000");
            string file = Ui.TempDir() + @"\grid.xls";
            Export(() => new EJ_NPOI().DataGridViewToExcel(file, dgv, "钢筋统计", "备注", "统计", "普通12", true));
            ISheet sheet = Read(file).GetSheet("统计");
            // The title sits in row 0, the headers in row 2 and the body starts at row 3.
            Assert.Equal("钢筋统计", sheet.GetRow(0).GetCell(0).StringCellValue);
            Assert.Equal("长度", sheet.GetRow(2).GetCell(1).StringCellValue);
            // The grid cell holds the text "3000", but it reads back as a numeric cell, so the
            // export writes number-like text as numbers.
            Assert.Equal(3000, sheet.GetRow(3).GetCell(1).NumericCellValue);
            Assert.Equal(55, sheet.PrintSetup.PaperSize);   // A4 transverse
            Assert.True(sheet.PrintSetup.Landscape);
            // The right footer prints the page number over the page count.
            Assert.Equal("&P/&N   ", sheet.Footer.Right);
        }

        [Fact]
        public void WorkOrderExportWritesSectionsSketchesAndTheCoverNotes()
        {
            string dir = Ui.TempDir();
            TableSetup.SetValue();
            TableSetup.ExcelPath = dir;
            DataTable dt = new DataTable();
            foreach (string c in new[] { "ID", "DSCP", "DSUOM", "Quantity", "T0", "GD", "D0" }) dt.Columns.Add(c);
            // This column holds each row's `RowProp` bytes, so it is typed object rather than
            // string.
            dt.Columns.Add("Aproperty", typeof(object));
            // A section heading row, marked as merged with `Classify` 2; it is expected at sheet
            // row 3, column 0.
            dt.Rows.Add("一、基础", "", "", "", "", "", "", RowProp.Write_RowProp(new RowProp { Merge = true, Classify = 2 }, ""));
            // A bar row whose `RowProp` carries the sketch; the export draws that sketch into the
            // ID cell.
            dt.Rows.Add("1", "Φ12", "@200", "12.5", "", "", "x", RowProp.Write_RowProp(new RowProp(), Sketch));
            List<string> cols = new List<string> { "ID", "DSCP", "DSUOM", "Quantity", "T0", "GD", "D0" };

            // With `AllowUserToAddRows` off, the grid holds only the two rows added below and no
            // blank new-row.
            DataGridView summary = new DataGridView { AllowUserToAddRows = false };
            summary.Columns.Add("a", "项目");
            summary.Columns.Add("b", "金额");
            summary.Rows.Add("钢筋", "100");
            summary.Rows.Add("人工", "20.5");
            // The positions matter: the eighth item comes back as the process line on cover row
            // 13. The ninth is split at its newline onto rows 14 and 15, each line indented by six
            // spaces.
            ArrayList cover = new ArrayList { new Bitmap(40, 20), new Bitmap(20, 20), summary, "工程", "1万", "007", "2024", "绑扎", "第一行\n第二行", "签字" };

            // The backslash-separated name becomes nested folders under `ExcelPath`, and its last
            // part becomes the sheet name.
            Export(() => new EJ_NPOI().gangjinmingxibiao(new List<DataTable> { dt }, new List<string> { @"公司\项目\一号表" }, cols, cols,
                new List<int> { 60, 100, 60, 60, 40, 40, 40 }, cover));

            // `Single` fails unless exactly one .xls was written anywhere under the folder.
            string file = Directory.GetFiles(dir, "*.xls", SearchOption.AllDirectories).Single();
            // Backslashes are turned into slashes so the prefix check passes whether the
            // subfolders were created or the backslashes stayed in the file name.
            Assert.StartsWith(Path.Combine(dir, "公司", "项目", "一号表"), file.Replace('\\', '/'));
            HSSFWorkbook book = Read(file);
            ISheet sheet = book.GetSheet("一号表");
            Assert.Equal("钢筋配料单", sheet.GetRow(0).GetCell(0).StringCellValue);
            Assert.Equal("一、基础", sheet.GetRow(3).GetCell(0).StringCellValue);
            Assert.Equal(12.5, sheet.GetRow(4).GetCell(3).NumericCellValue);
            Assert.Single(((HSSFPatriarch)sheet.DrawingPatriarch).Children);   // the sketch in the ID cell
            // Column index 6 is the D0 column.
            Assert.True(sheet.IsColumnHidden(6));

            ISheet front = book.GetSheet("准备工作");
            Assert.Equal("工艺措施：绑扎", front.GetRow(13).GetCell(0).StringCellValue);
            Assert.Equal("      第一行", front.GetRow(14).GetCell(0).StringCellValue);
            Assert.Equal("      第二行", front.GetRow(15).GetCell(0).StringCellValue);
        }

        [Fact]
        public void WorkOrderImportReadsSketchesSectionsAndPictures()
        {
            string dir = Ui.TempDir();
            // The import writes its .5e file into this folder.
            EssInfo.gjbPath = dir;
            XSSFWorkbook book = new XSSFWorkbook();
            ISheet sheet = book.CreateSheet("Sheet1");
            // The second header carries the table's uid and number after '&' separators, as
            // name:value pairs; they come back as `Uid` "42" and `Bianhao` "7".
            string[] heads = { "Hpic", "ID&uid:42&bianhao:7", "DSCP", "DSUOM", "Quantity", "Pupr", "quanW", "Prmny", "Laupr", "LaumnyA", "LaumnyB" };
            // The header row is sheet row 2, and rows 3 to 5 below it become the three table rows.
            IRow head = sheet.CreateRow(2);
            // The first header cell is left undefined, as a sheet without a picture column has it.
            for (int i = 1; i < heads.Length; i++) head.CreateCell(i).SetCellValue(heads[i]);
            // A row with text only in column 0 is read as a section label.
            IRow label = sheet.CreateRow(3);
            label.CreateCell(0).SetCellValue("一、基础");
            IRow bar = sheet.CreateRow(4);
            // Column 1 falls under the ID header, and its JSON text is read as the bar's sketch.
            bar.CreateCell(1).SetCellValue(Sketch);
            bar.CreateCell(2).SetCellValue("Φ12");
            bar.CreateCell(4).SetCellValue("12.5");
            // A row with no text that holds the anchored picture; it becomes the table's third
            // row.
            sheet.CreateRow(5).CreateCell(2).SetCellValue("");
            MemoryStream png = new MemoryStream();
            new Bitmap(8, 8).Save(png, System.Drawing.Imaging.ImageFormat.Png);
            int pic = book.AddPicture(png.ToArray(), PictureType.PNG);
            sheet.CreateDrawingPatriarch().CreatePicture(new XSSFClientAnchor(0, 0, 0, 0, 0, 5, 1, 6), pic);
            // `TempDir` ends with a slash, so plain concatenation gives a path inside the folder.
            string file = dir + "order.xlsx";
            using (FileStream fs = File.Create(file)) book.Write(fs);

            // `ModalReplies` types this path into the file dialog and closes the result message
            // box.
            using (ModalReplies replies = new ModalReplies(file))
            {
                Assert.True(EJ_NPOI.GetTableFromExcel("甲》乙》丙"));
                // The captions arrive in order: the file dialog first, then the closing message
                // box.
                Assert.Equal(new[] { "请选择Excel数据工单", "成功" }, replies.Captions);
            }
            E_Table et;
            using (FileStream fs = File.OpenRead(dir + "甲》乙》Sheet1.5e")) et = (E_Table)new BinaryFormatter().Deserialize(fs);
            Assert.Equal("42", et.Uid);
            Assert.Equal("7", et.Bianhao);
            DataTable t = et.Table;
            Assert.Equal(3, t.Rows.Count);
            Assert.Equal("一、基础", t.Rows[0]["COMMENTS"]);
            // The label row keeps `Classify` 2, as the exported heading had.
            Assert.Equal(2, RowProp.Read_RowProp((byte[])t.Rows[0]["Aproperty"], 0, 0).Classify);
            // The sketch text was converted into diagram bytes in the DID column; `Lines[1]` is
            // the second segment.
            Assert.Equal("500", List_diagram.ExRead((byte[])t.Rows[1]["DID"]).Lines[1].Text);
            Assert.Equal("12.5", t.Rows[1]["MEASQTY"]);
            // The picture row gets `Classify` 3, and its COMMENTS cell holds the image as Base64.
            Assert.Equal(3, RowProp.Read_RowProp((byte[])t.Rows[2]["Aproperty"], 0, 0).Classify);
            Assert.Equal(8, DataGridViewHelper.Base64ToBitmap((string)t.Rows[2]["COMMENTS"]).Width);
        }
    }
}
