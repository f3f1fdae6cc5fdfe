/*
 * Prompts for a set of entities and finishes on the first click or window that finds any, without
 * adding them to Doc's selection. A click first tests a small box around the cursor; on a miss it
 * starts a BoundsJig. The next click closes that window and selects within it, or on a second miss
 * drops the jig to start over. The result gets the entities, status OK and the 2D bound that was
 * searched.
 */
namespace Snow
{
    using Grand;
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    internal class Result_PickupEntityS : ToolBase
    {
        internal Func<Entity, bool> Filter;
        internal PromptEntitySResult operating;
        internal string text;

        public Result_PickupEntityS(PromptEntitySResult op, string t, Func<Entity, bool> filter)
        {
            this.operating = op;
            this.Filter = filter;
            this.text = t;
        }

        public override bool Initialization()
        {
            // A leading ':' is stripped from the prompt and switches on typed input.
            if (this.text.StartsWith(":"))
            {
                this.text = this.text.Substring(1);
                this.doc.SetAcceptInput(true);
            }
            Doc.SetMouseString3(this.text);
            Doc.SetCursor(2);
            return true;
        }

        public override void LMouseDown(System.Drawing.Point pt)
        {
            System.Drawing.Point fpt, tpt;
            System.Collections.Generic.List<Entity> p3;
            if (Jig == null)
            {
                // The box spans mMouseSize2 pixels each way from the click; with mMouseSize2 at 4,
                // a click at (50,50) tests (46,46) to (54,54).
                fpt = new System.Drawing.Point(pt.X - Doc.mMouseSize2, pt.Y - Doc.mMouseSize2);
                tpt = new System.Drawing.Point(pt.X + Doc.mMouseSize2, pt.Y + Doc.mMouseSize2);
                p3 = Doc.Select(false, true, new Bounds(fpt, tpt), Filter, false);
                if (p3.Count > 0)
                {
                    this.operating.myES = p3.ToArray();
                    this.operating.my_Status = PromptStatus.OK;
                    this.operating.mBound = new Bound2d(Doc.GetPoint(fpt).To2d(), Doc.GetPoint(tpt).To2d());
                    Doc.Operate = null;
                    return;
                }
                else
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
                // The first argument is true when the window was dragged rightward (start X less
                // than end X), so the drag direction picks the selection mode.
                System.Collections.Generic.List<Entity> es = Doc.Select(jig.Point.X < epoint.X, false, bds, Filter, false);
                if (es.Count > 0)
                {
                    this.operating.myES = es.ToArray();
                    this.operating.mBound = new Bound2d(epoint.To2d(), jig.Point.To2d());
                    this.operating.my_Status = PromptStatus.OK;
                    Doc.Operate = null;
                    return;
                }
                else
                {
                    this.Jig = null;
                    Doc.SetCursor(2);
                }
            }
            // Only reached while the prompt stays open, to repaint after the jig or cursor
            // changes.
            Doc.Draw();
        }

        public override void RMouseDown(System.Drawing.Point pt)
        {
            this.operating.myES = null;
            // Right click cancels with no entities and status Other.
            this.operating.my_Status = PromptStatus.Other;
            Doc.Operate = null;
        }

        public override void LoseFocus()
        {
            this.operating.Stop();
        }

        public override void InputString(string txt)
        {
            if (!string.IsNullOrWhiteSpace(txt))
            {
                this.operating.my_Status = PromptStatus.Keyword;
                this.operating.my_StringResult = txt;
            }
            Doc.Operate = null;
        }
    }
}
