/*
 * Lets the form be resized from a 10-pixel band along its edges by answering Windows hit-test
 * queries, and opens an EForm from a ribbon button.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BasePlate
{
	public partial class MForm : Form
	{
		/// <summary>The project file's type, also its extension.</summary>
		private const string EGC = "EGC";
		private const string Filter = "S-E夹角板文件(*." + EGC + ")|*." + EGC;
		protected override void WndProc(ref Message m)
		{
			base.WndProc(ref m);
			const int WM_NCHITTEST = 0x84;
			Point pt;
			if (m.Msg != WM_NCHITTEST) {
				return;
			}
			// LParam packs screen X in the low 16 bits and Y in the high 16; the short casts keep
			// negative multi-monitor coordinates.
			pt = new Point(unchecked((short)(long)m.LParam), unchecked((short)((long)m.LParam >> 16)));
			pt = PointToClient(pt);
			// Codes 10 to 17 are the standard hit-test values for edges and corners; a maximized
			// window keeps the default result.
			if(this.WindowState!=FormWindowState.Maximized){
				if (pt.X < 10) {
					if (pt.Y < 10) {
						// A point at (3, 4) is in the top-left corner, so 13 lets that corner be
						// dragged.
						m.Result = (IntPtr)13;
					}
					else if (pt.Y > this.Height - 10) {
						m.Result = (IntPtr)16;
					}
					else {
						m.Result = (IntPtr)10;
					}
				}
				else if (pt.X > this.Width - 10) {
					if (pt.Y < 10) {
						m.Result = (IntPtr)14;
					}
					else if (pt.Y > this.Height - 10) {
						m.Result = (IntPtr)17;
					}
					else {
						m.Result = (IntPtr)11;
					}
				}
				else if (10 < pt.X && pt.X < this.Width - 10) {
					if (pt.Y < 10) {
						m.Result = (IntPtr)12;
					}
					else if (pt.Y > this.Height - 10) {
						m.Result = (IntPtr)15;
					}
				}
			}
		}
		void ribbonButton24_Click(object sender, EventArgs e){
			EForm form=new EForm();
			form.Show();
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
