/*
 * Lets the form be resized by dragging near its edges, unless maximized: after default handling, a
 * hit-test that lands within 10 pixels of an edge or corner gets its result replaced with the
 * matching resize code, and Dispose releases the components container.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace BasePlate
{
    public partial class EForm : Form
    {
        protected override void WndProc(ref Message m)
        {
            // Base runs first so m.Result holds the default answer; the code below overwrites it
            // only inside the edge bands.
            base.WndProc(ref m);
            const int wmNcHitTest = 132;
            const int htLeft = 10;
            const int htRight = 11;
            const int htTop = 12;
            const int htTopLeft = 13;
            const int htTopRight = 14;
            const int htBottom = 15;
            const int htBottomLeft = 16;
            const int htBottomRight = 17;
            if (this.WindowState != FormWindowState.Maximized)
            {
                if (m.Msg == wmNcHitTest)
                {
                    // LParam packs screen x in the low 16 bits and y in the high 16; the short
                    // cast keeps negative coordinates, so 0xFFF6 becomes -10.
                    int x = (short)(m.LParam.ToInt64() & 0xFFFF);
                    int y = (short)((m.LParam.ToInt64() >> 16) & 0xFFFF);
                    Point point = new Point(x, y);
                    point = this.PointToClient(point);
                    // Example: Width 300, Height 400, point (4, 200) gives htLeft.
                    if (point.X < 10)
                    {
                        if (point.Y < 10)
                        {
                            m.Result = (IntPtr)htTopLeft;
                        }
                        else if (point.Y > this.Height - 10)
                        {
                            m.Result = (IntPtr)htBottomLeft;
                        }
                        else
                        {
                            m.Result = (IntPtr)htLeft;
                        }
                    }
                    else if (point.X > this.Width - 10)
                    {
                        if (point.Y < 10)
                        {
                            m.Result = (IntPtr)htTopRight;
                        }
                        else if (point.Y > this.Height - 10)
                        {
                            m.Result = (IntPtr)htBottomRight;
                        }
                        else
                        {
                            m.Result = (IntPtr)htRight;
                        }
                    }
                    else if (point.X > 10 && point.X < this.Width - 10)
                    {
                        if (point.Y < 10)
                        {
                            m.Result = (IntPtr)htTop;
                        }
                        else if (point.Y > this.Height - 10)
                        {
                            m.Result = (IntPtr)htBottom;
                        }
                    }
                }
            }
        }

        protected override void Dispose(Boolean disposing)
        {
            // components are released only on explicit disposal, not from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
