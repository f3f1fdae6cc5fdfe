/*
 * Gives the canvas its default mouse handling and serves as the base class for the prompt and drag
 * tools, which override its virtual hooks. A left click first looks for a grip under the pointer
 * and, if it finds one, switches input to a MoveTool. Otherwise it picks figures near the click,
 * updates the selection and starts a selection drag that OnMouseMove continues. A right click
 * shows the context menu.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using Forming;
using DragTools;

namespace MouseTools
{
    /// <summary>
    /// 编辑器抽象
    /// 构成一种编辑器，将拖动移动，右键菜单等功能结合在一起！
    /// </summary>
    class MouseTool
    {
        internal Forming.Forming host;
        internal MouseTool()
        {
        }

        internal MouseTool(Forming.Forming a)
        {
            host = a;
        }

        internal virtual void OnEnter()
        {
        }

        internal virtual void OnMouseDown(MouseEventArgs a)
        {
            //鼠标左键按下时
            if (a.Button == MouseButtons.Left)
            {
                bool rs = false;
                if (host.Grips.Count > 0)
                {
                    host.HotGrip = null;
                    // Grips are tested from last to first, so where grips overlap within the
                    // 5-pixel tolerance on each axis, the last one in the list wins.
                    for (int i = host.Grips.Count - 1; i >= 0; i--)
                    {
                        Point p = host.View.WorldToDevice(host.Grips[i].Point);
                        if (Math.Abs(p.X - a.X) <= 5 && Math.Abs(p.Y - a.Y) <= 5)
                        {
                            host.HotGrip = host.Grips[i];
                            // The view transform at grab time is saved on the grip, and the cursor
                            // is moved onto the grip's device point before the MoveTool takes
                            // over.
                            host.HotGrip.SavedMatrix = host.View.Transform;
                            host.SetCursorPosition(p);
                            host.InputTool = new MoveTool { host = host };
                            rs = true;
                            break;
                        }
                    }
                }
                if (rs == false)
                {
                    Point p = new Point(a.X - 10, a.Y - 10);
                    Pointf bs = host.View.DeviceToWorld(p);
                    p = new Point(a.X + 10, a.Y + 10);
                    Pointf be = host.View.DeviceToWorld(p);
                    var box = new Boundf(bs, be);
                    // Uses the same box of 10 pixels on each side of the click; only the first
                    // picked figure starts the selection drag.
                    List<Figure> ffs = host.PickFigures(false, true, box, false);
                    if (ffs.Count > 0)
                    {
                        host.SelectionState.Begin(ffs[0], host.View.DeviceToWorld(a.Location), host.View.Transform);
                        if (host.SelectOne)
                        {
                            bool select = ffs[0].IsSelect;
                            // The picked figure is taken out of the list before the others are
                            // deselected, so it keeps its state. Flag bit 4 is then set on it, and
                            // the change event fires only if IsSelect actually changed.
                            host.SelectedFigures.Remove(ffs[0]);
                            Forming.Forming.SetSelected(host.SelectedFigures, false);
                            host.SelectedFigures.Clear();
                            ffs[0].flags |= 4;
                            if (select != ffs[0].IsSelect)
                            {
                                ffs[0].RaiseSelectStateChange();
                            }
                            host.SelectedFigures.Add(ffs[0]);
                        }
                        else
                        {
                            // In multi-select mode every picked figure is marked selected and
                            // appended to the list.
                            Forming.Forming.SetSelected(ffs, true);
                            host.SelectedFigures.AddRange(ffs);
                        }
                        host.RebuildGrips(true);
                    }
                }
                host.RedrawCanvas();
            }
            else if (a.Button == MouseButtons.Right)
            {
                // The menu is shown only when both the menu and Entitys exist.
                if (host.ToolStrip != null && host.Entitys != null)
                {
                    host.ToolStrip.Show(host, a.Location);
                }
            }
        }

        internal virtual bool OnMouseMove(MouseEventArgs a)
        {
            //鼠标左键按下为选择集
            Pointf p = host.View.DeviceToWorld(a.Location);
            // Returns true only while the left button drags a figure that OnMouseDown began a
            // selection on.
            if (a.Button == MouseButtons.Left)
            {
                if (host.SelectionState.Target != null)
                {
                    host.SelectionState.MoveTo(p);
                    return true;
                }
            }
            return false;
        }

        internal virtual void OnMouseUp(MouseEventArgs a)
        {
        }

        internal virtual void OnComplete()
        {
        }

        internal virtual void OnAbort()
        {

        }
    }
}
