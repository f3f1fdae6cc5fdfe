/*
 * Drags a grip that MouseTool has made hot. Each mouse move redraws the grip at the pointer as a
 * live drag, and the next left click commits the move and hands input back to a plain MouseTool.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Forming;
using MouseTools;

namespace DragTools
{
    class MoveTool : MouseTool
    {
        internal override void OnMouseDown(MouseEventArgs a)
        {
            if (host.HotGrip == null)
            {
                host.ActiveTool = null;
            }
            else if (a.Button == MouseButtons.Left)
            {
                // A preview location, when one exists, is used instead of the pointer's own world
                // position.
                Pointf l = host.Preview != null ? host.Preview.Location : host.View.DeviceToWorld(a.Location);
                Vectorf v = l - host.HotGrip.Point;
                // Commits only if the target moved more than 2 world units on either axis; a grip
                // at (10,10) and a click at (11.5,10) give (1.5,0), so nothing is committed.
                if (Math.Abs(v.X) > 2 || Math.Abs(v.Y) > 2)
                {
                    host.HotGrip.DragTo(host, true, l);
                }
                host.HotGrip = null;
                host.RebuildGrips(true);
                host.Overlay.Stop();
                host.Preview = null;
                host.InputTool = new MouseTool(host);
                host.RedrawCanvas();
            }
        }

        internal override bool OnMouseMove(MouseEventArgs a)
        {
            if (host.HotGrip == null)
            {
                return false;
            }
            host.Overlay.Restart(a.Location);
            host.HotGrip.DragTo(host, false, host.View.DeviceToWorld(a.Location));
            return true;
        }

        internal override void OnMouseUp(MouseEventArgs a) { }
    }
}
