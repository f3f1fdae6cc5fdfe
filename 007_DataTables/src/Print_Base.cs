using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Ediagram;
using liaopai;
using Publics;

namespace DataTables
{
    /// <summary>The size of one label.</summary>
    public class LpSize
    {
        public float width, height;
    }

    /// <summary>
    /// The base of the label and cover printers: Prepare builds the print document from the
    /// settings (paper, margins) and the subclass's steps; Preview shows it.
    /// </summary>
    public abstract class Print_Base
    {
        public DataGridView dgvPrint, dgv3;
        public List<LaPaiMember> Fm_list = new List<LaPaiMember>();
        public LpSize Lp_xy = new LpSize();
        public int currentRow, currentPage = 1, totalPage = 1, geshu = 1, staPage = 1, PLeft, PTop, PHeigh, PBottom;
        public Brush DrawBrush = Brushes.Black;
        public Pen p = new Pen(Color.Black, 1);
        public string shy = "", fyy = "", time = DateTime.Now.ToString("yyyy-MM-dd"), B_bh = "", B_dh = "", B_lb = "", B_lc = "";
        public Image shyqm, fyyqm;
        public List_diagram lis;
        protected StringFormat sfCenter = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center };

        public virtual void HeadTextSplit() { }
        public virtual void ComputeTotalPage() { }
        public virtual void YeMaFanWei() { ymfw(1); }
        public virtual void SetPageRange() { YeMaFanWei(); }
        public abstract void dgvPrinter_PrintPage(object sender, PrintPageEventArgs e);

        /// <summary>The print document: A4 when SfA4, landscape when Sfhx, margins from the settings.</summary>
        public PrintDocument Prepare()
        {
            PrintDocument doc = new PrintDocument();
            if (TableSetup.SfA4) doc.DefaultPageSettings.PaperSize = new PaperSize("A4", 827, 1169);
            doc.DefaultPageSettings.Landscape = TableSetup.Sfhx;
            PHeigh = doc.DefaultPageSettings.Bounds.Height;
            PLeft = TableSetup.Lb_ymzbj;
            PTop = TableSetup.Lb_ymsbj;
            PBottom = TableSetup.Lb_ymxbj;
            currentRow = 0;
            HeadTextSplit();
            ComputeTotalPage();
            SetPageRange();
            // Mono prints on a PostScript graphics where libgdiplus converts lines and a string's
            // clip from the page unit (Display, 1/100 inch) to points, but takes a string's place
            // as points already: a string drawn in a rectangle lands 100/72 too far out and is
            // clipped away. In points everything agrees, and scaling by 0.72 turns the drawing's
            // 1/100 inch into points (its text to the size Mono's preview shows).
            doc.PrintPage += (s, e) =>
            {
                if (Type.GetType("Mono.Runtime") == null || doc.PrintController.IsPreview) return;
                e.Graphics.PageUnit = GraphicsUnit.Point;
                e.Graphics.ResetTransform();
                e.Graphics.ScaleTransform(0.72f, 0.72f);
            };
            doc.PrintPage += dgvPrinter_PrintPage;
            return doc;
        }

        public void Preview()
        {
            using (PrintPreviewDialog d = new PrintPreviewDialog { Document = Prepare() })
                d.ShowDialog();
        }

        /// <summary>Reads a label style: the first line "size,width,height", then one item a line.</summary>
        public void OpenFile(string path)
        {
            Fm_list.Clear();
            foreach (string line in File.ReadAllLines(path).Where(l => l.Trim() != "" && !l.StartsWith("#")))
            {
                string[] s = line.Split(',');
                if (s[0] == "size")
                {
                    Lp_xy.width = float.Parse(s[1], System.Globalization.CultureInfo.InvariantCulture);
                    Lp_xy.height = float.Parse(s[2], System.Globalization.CultureInfo.InvariantCulture);
                }
                else Fm_list.Add(LaPaiMember.Parse(line));
            }
        }

        /// <summary>Loads the images the label's image items name (files under the config folder).</summary>
        public void yjwzhtp()
        {
            foreach (LaPai_Image im in Fm_list.OfType<LaPai_Image>())
                im.Image = File.Exists(EssInfo.confPath + im.Text) ? Image.FromFile(EssInfo.confPath + im.Text) : null;
        }

        /// <summary>The label heading parts after the list title in Lb_bt ("title_delivery_level_kind_board").</summary>
        public void liaopaibiaoti()
        {
            string[] s = (TableSetup.Lb_bt + "____").Split('_');
            B_dh = s[1];
            B_lc = s[2];
            B_lb = s[3];
            B_bh = s[4];
        }

        /// <summary>Starts at page staPage of perPage labels a page.</summary>
        public void ymfw(int perPage)
        {
            currentPage = Math.Max(staPage, 1);
            currentRow = (currentPage - 1) * perPage;
        }

        /// <summary>Back to row n once a run ends, so the same document can be printed after its preview.</summary>
        public void dayinjiyingbianju(int n)
        {
            currentRow = n;
        }

        public Image toBitmap(ZXing.Common.BitMatrix m)
        {
            Bitmap b = new Bitmap(m.Width, m.Height);
            for (int x = 0; x < m.Width; x++)
                for (int y = 0; y < m.Height; y++)
                    b.SetPixel(x, y, m[x, y] ? Color.Black : Color.White);
            return b;
        }

        /// <summary>The cover's margins and centred text.</summary>
        public void bianju_wenziduiqi()
        {
            PLeft = TableSetup.Lb_ymzbj;
            PTop = TableSetup.Lb_ymsbj;
            sfCenter.Alignment = StringAlignment.Center;
        }

        /// <summary>
        /// The cover page: the list title, the cover texts of GlobalSetup.has_fmsj and the summary grid
        /// dgv3 as a table.
        /// </summary>
        public void DaYinFengMian(PrintPageEventArgs e)
        {
            Graphics g = e.Graphics;
            int width = e.PageBounds.Width - PLeft - TableSetup.Lb_ymybj, y = PTop;
            using (Font title = new Font("宋体", 24, FontStyle.Bold))
                g.DrawString(TableSetup.Lb_bt.Split('_')[0], title, DrawBrush, new RectangleF(PLeft, y, width, 60), sfCenter);
            y += 80;
            Font f = new Font("宋体", 12);
            if (GlobalSetup.has_fmsj != null)
                foreach (DictionaryEntry d in GlobalSetup.has_fmsj.Cast<DictionaryEntry>().OrderBy(d => d.Key + ""))
                {
                    g.DrawString(d.Key + "：" + d.Value, f, DrawBrush, PLeft, y);
                    y += 25;
                }
            y += 10;
            int cw = width / Math.Max(dgv3.ColumnCount, 1);
            for (int r = -1; r < dgv3.RowCount; r++)
            {
                if (r >= 0 && dgv3.Rows[r].IsNewRow) continue;
                for (int c = 0; c < dgv3.ColumnCount; c++)
                {
                    Rectangle cell = new Rectangle(PLeft + c * cw, y, cw, 25);
                    g.DrawRectangle(p, cell);
                    g.DrawString(r < 0 ? dgv3.Columns[c].HeaderText : dgv3[c, r].Value + "", f, DrawBrush, cell, sfCenter);
                }
                y += 25;
            }
        }
    }
}
