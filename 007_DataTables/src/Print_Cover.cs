/*
 * Prints a one-page cover: header splitting delegates to bianju_wenziduiqi, page counting and
 * range setup are empty, and the print handler calls DaYinFengMian only when dgv3 has more than
 * one row.
 */
using Publics;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Data.OleDb;
using System.Runtime.CompilerServices;
using System.Drawing.Printing;
using xls = NPOI.HSSF.UserModel;
using xss = NPOI.XSSF.UserModel;

namespace DataTables
{
    public class Print_Cover : Print_Base
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void HeadTextSplit()
        {
            bianju_wenziduiqi();

        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void ComputeTotalPage()
        {
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void SetPageRange()
        {
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void dgvPrinter_PrintPage(object sende, PrintPageEventArgs e)
        {
            // A grid with exactly one row skips drawing and yields an empty page.
            if (dgv3 != null && dgv3.RowCount > 1)
            {
                DaYinFengMian(e);
            }
            // Always false, so printing stops after this single page.
            e.HasMorePages = false;
        }
    }
}
