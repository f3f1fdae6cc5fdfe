/*
 * Tests the label and cover printers without a printer by drawing each page into an 850×1100
 * bitmap. `Print` calls `Prepare` and then drives `dgvPrinter_PrintPage` the way the print loop
 * does, until it reports no more pages. `Decode` reads a barcode from one region with ZXing, and
 * `Inked` checks whether a region holds any dark pixel. `Settings` resets `TableSetup`, then sets
 * the title, ID, label style and paging that the printers read, and points `confPath` at the
 * shipped Doc/config folder.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Ediagram;
using Publics;
using Xunit;
using ZXing;

namespace Tests.DataTables
{
    [Collection("Settings")]
    public class PrintTests
    {
        /// <summary>
        /// Two segments in pen 2; `Labels` converts them into the diagram bytes of each row's first
        /// column.
        /// </summary>
        const string Sketch = "[{\"Pen\":2,\"X1\":0,\"Y1\":0,\"X2\":150,\"Y2\":0,\"Text\":\"3000\"},{\"Pen\":2,\"X1\":150,\"Y1\":0,\"X2\":150,\"Y2\":40,\"Text\":\"500\"}]";

        static DataGridView Labels(int rows)
        {
            DataGridView g = new DataGridView();
            foreach (string c in new[] { "gjjt", "xh", "gzyt", "clhd", "khd", "zg", "jzzl", "kyj", "gzdw", "gjh", "hangNo", "jsak" })
                g.Columns.Add(c, c);
            // Row i carries i as its sequence number and "G" plus i in the `gjh` column, so each
            // label differs.
            for (int i = 1; i <= rows; i++)
                g.Rows.Add(List_diagram.ExWrite(List_diagram.ExceltoJiantu(Sketch)), i + "", "HRB400", "A12", "3*8mm", "26.64", "2.66", "", "", "G" + i, i + "", "10");
            return g;
        }

        static void Settings(string style, string pages)
        {
            TableSetup.SetValue();
            TableSetup.Lb_bt = "料单_FH1_L3_KL_B";
            TableSetup.C_ID = "C9";
            TableSetup.Lb_lpys = style;
            TableSetup.Lb_lpbj = pages;
            EssInfo.confPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Doc", "config") + "/";
        }

        /// <summary>Prints every page of the document into bitmaps.</summary>
        static List<Bitmap> Print(Print_Base printer)
        {
            PrintDocument doc = printer.Prepare();
            List<Bitmap> pages = new List<Bitmap>();
            PrintPageEventArgs e;
            do
            {
                Bitmap page = new Bitmap(850, 1100);
                Graphics g = Graphics.FromImage(page);
                g.Clear(Color.White);
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor;   // square modules, as a printer's resolution gives
                // The margin box is inset 40 pixels on every side of the 850×1100 page.
                e = new PrintPageEventArgs(g, new Rectangle(40, 40, 770, 1020), new Rectangle(0, 0, 850, 1100), doc.DefaultPageSettings);
                // Each call draws one page and sets `HasMorePages` when another page follows.
                printer.dgvPrinter_PrintPage(doc, e);
                g.Dispose();
                pages.Add(page);
            } while (e.HasMorePages && pages.Count < 20);
            return pages;
        }

        static bool Inked(Bitmap b, Rectangle r)
        {
            // Any pixel with brightness under 0.5 counts as ink; the loop stops at the first one
            // found.
            for (int x = r.Left; x < r.Right; x++)
                for (int y = r.Top; y < r.Bottom; y++)
                    if (b.GetPixel(x, y).GetBrightness() < 0.5) return true;
            return false;
        }

        static Result Decode(Bitmap b, Rectangle r, BarcodeFormat format)
        {
            // Limiting the reader to one format and setting `TryHarder` lets it find the barcode
            // in a small crop.
            BarcodeReader reader = new BarcodeReader { Options = { PossibleFormats = new[] { format }, TryHarder = true } };
            // Only the cropped region is decoded, so a match proves where on the page the barcode
            // was drawn.
            return reader.Decode(b.Clone(r, b.PixelFormat));
        }

        [Fact]
        public void LabelsInColumnsAndRowsPerPage()
        {
            Settings("系统样式", "标准*2*1");
            Print_Card3 printer = new Print_Card3 { dgvPrint = Labels(3) };
            List<Bitmap> pages = Print(printer);
            // Three labels fill two pages: two on the first page side by side, one on the second.
            Assert.Equal(2, printer.totalPage);
            Assert.Equal(2, pages.Count);
            // The second label's barcode is found in the right half of page one (x from 440).
            Assert.Equal("B0002", Decode(pages[0], new Rectangle(440, 230, 300, 60), BarcodeFormat.CODE_39).Text);
            Assert.Equal("B0003", Decode(pages[1], new Rectangle(40, 230, 300, 60), BarcodeFormat.CODE_39).Text);
            // The right half of page two stays blank, because the third label is alone there.
            Assert.False(Inked(pages[1], new Rectangle(445, 45, 390, 240)));
        }

        [Fact]
        public void AnEmptySummaryLeavesTheCoverBlank()
        {
            Settings("系统样式", "不分页");
            DataGridView summary = new DataGridView();
            summary.Columns.Add("a", "直径");
            // The summary grid has a header but no rows.
            List<Bitmap> pages = Print(new Print_Cover { dgv3 = summary });
            Assert.Single(pages);
            // The whole page is scanned, so no header or frame may be drawn either.
            Assert.False(Inked(pages[0], new Rectangle(0, 0, 850, 1100)));
        }

        [Fact]
        public void TheStyleEditorSavesAStyleTheLabelsFollow()
        {
            Settings("我的料牌样式", "不分页");
            string dir = Ui.TempDir();
            EssInfo.confPath = dir;
            // The editor writes its style to this .ini path; `confPath` points at the same folder
            // so the printer can load it.
            CoverForm editor = new CoverForm(dir + "我的料牌样式.ini", "自定义料牌", 11.81f);
            editor.Show();
            // Two layout items with their coordinates; the second carries the barcode text.
            editor.Items.Rows.Add("R", "100", "300", "300", "400", "0", "");
            editor.Items.Rows.Add("S", "120", "320", "280", "380", "0", "条码");
            editor.Save.PerformClick();
            editor.Close();
            // Saving also writes a .lpys file beside the .ini, three lines long for the two items.
            Assert.Equal(3, File.ReadAllLines(dir + "我的料牌样式.lpys").Length);

            Bitmap page = Print(new Print_Card3 { dgvPrint = Labels(1) })[0];
            // The barcode lands where the saved layout put it, and the top 300 pixels stay empty.
            Assert.Equal("B0001", Decode(page, new Rectangle(130, 330, 400, 100), BarcodeFormat.CODE_39).Text);
            Assert.False(Inked(page, new Rectangle(0, 0, 850, 300)));

            TableSetup.Lb_lpys = "没有的样式";
            // A style name with no file makes `Prepare` throw instead of printing with some other
            // layout.
            Assert.Throws<FileNotFoundException>(() => new Print_Card3 { dgvPrint = Labels(1) }.Prepare());
        }
    }
}
