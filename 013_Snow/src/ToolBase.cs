/*
 * Default idle tool and base of every prompt tool: SnowDraw calls its mouse, key and text
 * handlers, and subclasses override them. Left clicks go first to grip panels, then to grips, then
 * to a small-box entity pick. In simple mode a hit on a draggable entity starts a drag that
 * MouseUp finishes and records for undo; in the other mode a miss starts a window selection that
 * the next click closes. Right click repeats the previous command, double click edits text or
 * calls an entity's DoubleClickEdit, and mouse moves drive grip-panel hover.
 */
namespace Snow
{
    using Grand;
    using System.Drawing;

    public class ToolBase
    {
        /// <summary>
        /// Never assigned here; every handler reads it through Doc, so it has to be set before any
        /// handler is called.
        /// </summary>
        internal SnowDraw doc;
        /// <summary>
        /// Non-null while a window selection awaits its second click; LMouseDown casts it to
        /// BoundsJig.
        /// </summary>
        internal DrawJig Jig;

        internal virtual void Coomad(int v)
        {
        }


        /// <summary>
        /// 初始化
        /// </summary>
        public virtual bool Initialization()//开始
        {
            // Cursor 3 is also what this class sets after drags and windows end; typed input and
            // the point-finding start are switched off.
            Doc.SetCursor(3);
            Doc.isAcceptInput = false;
            Doc.StartFindPoint = null;
            return true;
        }



        /// <summary>
        /// 失去焦点
        /// </summary>
        public virtual void LoseFocus()
        {
        }


        /// <summary>
        /// 左键
        /// </summary>
        public virtual void LMouseDown(System.Drawing.Point pt)
        {
            if (this.Jig == null)
            {
                System.Drawing.Point spt;
                System.Drawing.Point fpt;
                System.Collections.Generic.List<Entity> es;
                if (Doc.GripPanels.Count > 0)
                {
                    Doc.SeleGrip = null;
                    foreach (GripPanel g in Doc.GripPanels)
                    {
                        // Panel hit tests use coordinates relative to the panel's screen position,
                        // further shifted by GetMove for MouseDown.
                        spt = Doc.FormPoint(g.mPoint);
                        if (g.Pick(pt.X - spt.X, pt.Y - spt.Y))
                        {
                            System.Drawing.Point mvpt = g.GetMove();
                            if (g.MouseDown(pt.X - spt.X - mvpt.X, pt.Y - spt.Y - mvpt.Y))
                            {
                                this.Doc.Draw();
                            }
                            // The first panel under the cursor takes the click even if MouseDown
                            // reports no change.
                            return;
                        }
                    }
                }
                if (Doc.Grips.Count > 0)
                {
                    Doc.SeleGrip = null;
                    foreach (Grip g in Doc.Grips)
                    {
                        spt = Doc.FormPoint(g.Point);
                        // A button grip takes the click within its own hit box instead of being
                        // dragged; when it reports a change, the entity is redrawn with new grips.
                        if (g.isButton)
                        {
                            if (!g.Pick(pt, spt)) continue;
                            if (g.MouseDown(pt, spt))
                            {
                                g.entity?.Created();
                                Doc.UpdateGrips();
                            }
                            Doc.Draw();
                            return;
                        }
                        // Ordinary grips are hit within 5 pixels on each axis; a grip at (200,150)
                        // is hit by a click at (204,146) but not by one at (206,150).
                        if (System.Math.Abs(spt.X - pt.X) <= 5 && System.Math.Abs(spt.Y - pt.Y) <= 5)
                        {
                            Doc.SeleGrip = g;
                            // LockState holds 0xFFFFFFFC while Tool_MoveGrip is built from the
                            // current view matrix and zoom, and becomes uint.MaxValue once
                            // Doc.Operate is set.
                            Doc.LockState = 0xFFFFFFFCu;
                            Doc.Operate = new Tool_MoveGrip(Doc.mContext.modelMatrax, Doc.mContext.ZoomNum);
                            Doc.LockState = uint.MaxValue;
                            return;
                        }
                    }
                }
                // The entity pick box extends mMouseSize2 pixels each way; with mMouseSize2 at 3,
                // a click at (10,10) tests (7,7) to (13,13).
                fpt = new System.Drawing.Point(pt.X - Doc.mMouseSize2, pt.Y - Doc.mMouseSize2);
                System.Drawing.Point tpt = new System.Drawing.Point(pt.X + Doc.mMouseSize2, pt.Y + Doc.mMouseSize2);
                es = Doc.Select(false, true, new Bounds(fpt, tpt), null, false);
                if (es.Count > 0)
                {
                    if (Doc.SimpleTool) Doc.ClearSeleEntityS();//复杂模式下不清选择对象
                    Doc.AddSelection(es);
                    Doc.Initiation_SeleEntityChanged();

                    // Only the first hit is tested for IDrag; a drag shows grips only after
                    // MouseUp, which calls UpdateGrips.
                    if (Doc.SimpleTool && es[0] is IDrag)
                    {
                        Doc.Drag = new DragEntity(es[0], Doc.GetPoint(pt));
                        Doc.SetCursor(2);
                    }
                    else
                        Doc.UpdateGrips();
                }
                else if (!Doc.SimpleTool)
                {
                    this.Jig = new BoundsJig(Doc.GetPoint(pt));
                    Doc.SetCursor(0);
                }
            }
            else
            {
                Point3d epoint = Doc.GetPoint(pt);
                BoundsJig jig = this.Jig as BoundsJig;
                Bounds bds = new Bounds(Doc.FormPoint(epoint), Doc.FormPoint(jig.Point));
                // A window dragged rightward (start X less than end X) passes true, so the drag
                // direction selects the mode.
                System.Collections.Generic.List<Entity> es = Doc.Select(jig.Point.X < epoint.X, false, bds, null, false);
                if (es.Count > 0)
                {
                    Doc.AddSelection(es);
                    Doc.Initiation_SeleEntityChanged();
                    Doc.UpdateGrips();
                }
                // The window ends after this click even when it found nothing.
                this.Jig = null;
                Doc.SetCursor(3);
            }
            Doc.Draw();
        }

        /// <summary>
        /// 右键
        /// </summary>
        public virtual void RMouseDown(System.Drawing.Point pt)
        {
            // Ignored during a window selection or while a text box is open; otherwise it reruns
            // the last command if one exists.
            if(Jig != null || Doc.textBox != null)return;
            if (Doc.PreviousCommandVoid != null)
            {
                Doc.Command(Doc.PreviousCommandVoid);
            }
        }


        public virtual void MouseUp(System.Windows.Forms.MouseButtons button, System.Drawing.Point pt)
        {
            if (Doc.Drag != null)
            {
                System.Drawing.Point endpt = Doc.FormPoint(Doc.Drag.Point);
                // The entity moves only if released more than 10 pixels from where the drag began
                // on either axis; from (100,100), a release at (105,108) moves nothing.
                if (System.Math.Abs(pt.X - endpt.X) > 10 || System.Math.Abs(pt.Y - endpt.Y) > 10)
                {
                    // The snapshot is taken before moving, so undo restores the state from before
                    // the drag.
                    RevokeModify rev = new RevokeModify(Doc.Drag.entity);
                    (Doc.Drag.entity as IDrag).Drag(Doc.GetPoint(pt) - Doc.Drag.Point);
                    Doc.Drag.entity.Created();

                    // Recorded as one undo step between StartRecord and EndRecord.
                    Doc.StartRecord();
                    Doc.AddRecord(rev);
                    Doc.EndRecord();
                }

                // DragEntity set Hidden to true when the drag began. It is cleared here whether
                // or not the entity moved.
                Doc.Drag.entity.Hidden = false;
                Doc.Drag = null;
                
                Doc.UpdateGrips();
                Doc.SetCursor(3);
                Doc.Draw();
            }
            else if (Doc.GripPanels.Count > 0 && Doc.SeleGrip == null)
            {
                System.Drawing.Point point;
                foreach (GripPanel g in Doc.GripPanels)
                {
                    point = Doc.FormPoint(g.mPoint);
                    if (g.Pick(pt.X - point.X, pt.Y - point.Y))
                    {
                        System.Drawing.Point sss = g.GetMove();
                        if (g.MouseUp(pt.X - point.X - sss.X, pt.Y - point.Y - sss.Y))
                        {
                            this.Doc.Draw();
                        }
                        break;
                    }
                }
            }
        }

        public virtual void MouseMove(System.Drawing.Point pt)
        {
            if (Doc.Drag == null && Doc.SeleGrip == null && Doc.GripPanels.Count > 0)
            {
                // gmpsign is the panel flagged as hovered and gmpsign2 the panel now under the
                // cursor; where panels overlap, the last match in the list wins for each.
                GripPanel gmpsign = null;
                GripPanel gmpsign2 = null;
                foreach (GripPanel g in Doc.GripPanels)
                {
                    if (g.isMouseIn)
                        gmpsign = g;
                    System.Drawing.Point point = Doc.FormPoint(g.mPoint);
                    if (g.Pick(pt.X - point.X, pt.Y - point.Y))
                        gmpsign2 = g;
                }
                if (gmpsign != null || gmpsign2 != null)
                {
                    if (gmpsign != gmpsign2)
                    {
                        // When both calls run, re keeps MouseEnter's result, so MouseLeave's
                        // return alone does not trigger a redraw.
                        bool re = false;
                        if (gmpsign != null)
                        {
                            re = gmpsign.MouseLeave();
                            gmpsign.isMouseIn = false;
                        }
                        if (gmpsign2 != null)
                        {
                            re = gmpsign2.MouseEnter();
                            gmpsign2.isMouseIn = true;
                        }
                        if (re)
                        {
                            this.Doc.Draw();
                            return;
                        }
                    }
                    else
                    {
                        // The cursor is still over the same panel, so the move goes to it with
                        // coordinates relative to the panel and its GetMove offset.
                        System.Drawing.Point point = Doc.FormPoint(gmpsign.mPoint);
                        System.Drawing.Point m = gmpsign.GetMove();
                        if (gmpsign.MouseMove(pt.X - point.X - m.X, pt.Y - point.Y - m.Y))
                        {
                            Doc.Draw();
                        }
                    }
                }
            }

        }

        internal virtual void OnKeyDown(System.Windows.Forms.Keys KeyCode)
        {
        }

        public virtual void MouseDoubleClick(System.Windows.Forms.MouseEventArgs e)
        {
            // A double click abandons any window selection in progress.
            Jig = null;
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                if (Doc.textBox != null)
                {
                    Point3d ptt = Doc.GetPoint(Doc.MousePt);
                    // A double click inside the open text box selects its text instead of
                    // searching entities.
                    if (Doc.textBox.MouseFind(ptt))
                    {
                        Doc.textBox.SelectAll();
                        Doc.Draw();
                        return;
                    }
                }
                FindTextBox(Doc.SeleEntityS, e.Location);
            }
        }

        protected void FindTextBox(System.Collections.Generic.List<Entity> es, System.Drawing.Point pt)
        {
            System.Drawing.Point fpt = new System.Drawing.Point(pt.X - Doc.mMouseSize2, pt.Y - Doc.mMouseSize2);
            System.Drawing.Point tpt = new System.Drawing.Point(pt.X + Doc.mMouseSize2, pt.Y + Doc.mMouseSize2);
            // With no selected entities nothing is searched and nothing is redrawn.
            if (es.Count == 0) return;

            System.Drawing.Rectangle rect;
            GeometryEdit g;

            foreach (Entity e in es)
            {
                rect = Doc.ClientRectangle;
                // Each entity is drawn into a GeometryEdit built with the click box; the first
                // whose drawing leaves END set becomes the edited text box.
                g = new GeometryEdit(Doc.mContext, Doc.DimTypeS, rect.Width, rect.Height, new Bounds(fpt, tpt));
                g.SetColor(e.Color);
                e.Draw(g);
                if (g.END)
                {
                    Doc.SetState(uint.MaxValue);
                    Doc.textBox = new EditTextBox(e, g);
                    Doc.SetCursor(4);
                    Doc.Draw();
                    return;
                }
            }

            // Otherwise the first entity whose DoubleClickEdit returns true clears the selection
            // and stops the loop.
            for (int pp = 0; pp < es.Count; pp++)
            {
                if (es[pp].DoubleClickEdit())//双击触发
                {
                    Doc.ClearSeleEntityS();
                    break;
                }
            }
            Doc.SetState(uint.MaxValue);
            Doc.Draw();
        }

        public virtual void InputString(string txt)
        {
        }

        protected SnowDraw Doc
        {
            get
            {
                return this.doc;
            }
        }

    }
}
