/*
 * Round-trips a two-row table through NPOI_Edit into a temporary .xls file, then reopens it with
 * NPOI's HSSF reader to check the resulting layout. The calls run in order: create book, create
 * sheet, fill, print setup, save.
 */
using System.Data;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using toxls;
using Xunit;

namespace Tests.Toxls
{
    public class NpoiEditTests
    {
        [Fact]
        public void WritesAStyledSheetFromATable()
        {
            var dt = new DataTable();
            dt.Columns.Add("编号");
            dt.Columns.Add("长度");
            dt.Rows.Add("KL1", "3000");
            dt.Rows.Add("KL2", "-2.5");
            var path = Path.Combine(Path.GetTempPath(), "npoi_edit_test.xls");

            var ed = new NPOI_Edit();
            ed.CreateBook();
            ed.CreateSheet("明细");
            // The asserts below expect the title in row 0, the header in row 2, data from row 3,
            // and the note in row 5 right after the two data rows.
            ed.DataTableToExcel(dt, new[] { "编号", "长度" }, new[] { 100, 80 }, 20, "钢筋明细", "备注", "普通12");
            ed.PrintSetup();
            ed.Save(path);

            using (var fs = File.OpenRead(path))
            {
                var sheet = new HSSFWorkbook(fs).GetSheet("明细");
                Assert.Equal("钢筋明细", sheet.GetRow(0).GetCell(0).StringCellValue);
                Assert.Equal(1, sheet.NumMergedRegions);
                Assert.Equal("长度", sheet.GetRow(2).GetCell(1).StringCellValue);
                // Numeric text such as "3000" and "-2.5" reads back as a number, while "KL2" stays
                // a string.
                Assert.Equal(CellType.Numeric, sheet.GetRow(3).GetCell(1).CellType);
                Assert.Equal(3000, sheet.GetRow(3).GetCell(1).NumericCellValue);
                Assert.Equal(CellType.String, sheet.GetRow(4).GetCell(0).CellType);
                Assert.Equal(-2.5, sheet.GetRow(4).GetCell(1).NumericCellValue);
                Assert.Equal("备注", sheet.GetRow(5).GetCell(0).StringCellValue);
                // Column width 100 is read back as 100 × 35 = 3500 units.
                Assert.Equal(100 * 35, sheet.GetColumnWidth(0));
                Assert.True(sheet.GetRow(0).GetCell(0).CellStyle.GetFont(sheet.Workbook).IsBold);
            }
            // Runs only when every assert passes, so a failed run leaves the file behind.
            File.Delete(path);
        }
    }
}
