using System.Drawing;
using System.Windows.Forms;

namespace DataTables
{
    /// <summary>The general-purpose table: a grid built from column lists, numbering its rows in the row header.</summary>
    public class TongYongBiao : DataGridView
    {
        /// <summary>Whether the row header shows the row number.</summary>
        public bool number = true;

        /// <summary>
        /// Replaces the columns with unsortable text columns ("Text" and "TongYongBiao_Text" are both
        /// text) with the given headers and widths; rows get rowHeight, and the first frozen columns stay
        /// in view when scrolling.
        /// </summary>
        public void NewTable_noSort(string[] types, string[] heads, int[] widths, int rowHeight, int frozen)
        {
            Columns.Clear();
            for (int i = 0; i < heads.Length; i++)
            {
                DataGridViewTextBoxColumn c = new DataGridViewTextBoxColumn();
                c.Name = heads[i];
                c.HeaderText = heads[i];
                c.Width = widths[i];
                c.SortMode = DataGridViewColumnSortMode.NotSortable;
                c.Frozen = i < frozen;
                Columns.Add(c);
            }
            RowTemplate.Height = rowHeight;
        }

        protected override void OnRowPostPaint(DataGridViewRowPostPaintEventArgs e)
        {
            base.OnRowPostPaint(e);
            if (number && RowHeadersVisible)
            {
                Rectangle r = new Rectangle(e.RowBounds.Left, e.RowBounds.Top, RowHeadersWidth, e.RowBounds.Height);
                TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), RowHeadersDefaultCellStyle.Font ?? Font, r,
                    RowHeadersDefaultCellStyle.ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
        }
    }
}
