/*
 * Lets a waiting caller pick one figure with the mouse. The prompt is shown on entry, and a left
 * click stores the click point and the first picked figure that passes the filter in the shared
 * EntityResult. A right click or an abort marks the result cancelled, and OnComplete signals the
 * result.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Forming;
using MouseTools;

namespace EntityPrompts
{
    class EntityPromptTool : MouseTool
    {
        string prompt = "";
        EntityResult result;
        Func<Figure, bool> filter;
        internal EntityPromptTool(EntityResult a, string b, Func<Figure, bool> func)
        {
            prompt = b;
            result = a;
            filter = func;
        }

        internal override void OnEnter()
        {
            host.SetBackgroundImage(prompt);
        }

        internal override void OnComplete()
        {
            result.SignalCompletion();
        }

        internal override void OnMouseDown(MouseEventArgs a)
        {
            if (a.Button == MouseButtons.Left)
            {
                // The pick box spans 10 pixels on each side of the click, converted to world
                // coordinates; a click at (100,50) gives device corners (90,40) and (110,60).
                Point p = new Point(a.X - 10, a.Y - 10);
                Pointf bs = host.View.DeviceToWorld(p);
                p = new Point(a.X + 10, a.Y + 10);
                Pointf be = host.View.DeviceToWorld(p);
                var box = new Boundf(bs, be);
                result.hitPoint = host.View.DeviceToWorld(a.Location);
                List<Figure> ffs = host.PickFigures(false, true,
                   box, false);
                // Cleared first so an earlier hit is not kept when nothing matches; a null filter
                // accepts the first picked figure.
                result.hitFigure = null;
                for (int i = 0; i < ffs.Count; i++)
                {
                    if (filter == null || filter(ffs[i]))
                    {
                        result.hitFigure = ffs[i];
                        break;
                    }
                }

                // A click that hits no accepted figure is reported as Other rather than Cancel, so
                // a miss can be told apart from a right click.
                if (result.hitFigure == null)
                {
                    result.resultStatus = ResultStatus.Other;
                }
                else
                {
                    result.resultStatus = ResultStatus.OK;
                }
                host.ActiveTool = null;
            }
            else if (a.Button == MouseButtons.Right)
            {
                result.resultStatus = ResultStatus.Cancel;
                host.ActiveTool = null;
            }
        }

        internal override void OnMouseUp(MouseEventArgs a) { }
        internal override void OnAbort()
        {
            result.resultStatus = ResultStatus.Cancel;
            host.ActiveTool = null;
        }
    }
}
