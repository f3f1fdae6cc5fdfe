/*
 * Lets the user pick entities by click or window and reports each one as it is picked, calling
 * Event with the entity and the 3D bound that was searched; the picks also join Doc's selection.
 * It stores no result: a right click only ends the tool, and losing focus signals Autoe so
 * whatever waits on that event can continue.
 */
namespace Snow
{
    using Grand;
    using System;
    using System.Drawing;

    internal class Result_SelectEntitysInEvent : ToolBase
    {
        internal Func<Entity, bool> Filter;
        internal Action<Entity, Bound3d> Event;
        internal string text;
        /// <summary>
        /// Signalled in LoseFocus; this tool has no result object to stop.
        /// </summary>
        internal System.Threading.AutoResetEvent Autoe;

        public Result_SelectEntitysInEvent(System.Threading.AutoResetEvent autoe,string t, Action<Entity, Bound3d> ent, Func<Entity, bool> filter)
        {
            Autoe = autoe;
            this.Event = ent;
            this.Filter = filter;
            this.text = t;
        }

        public override bool Initialization()
        {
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
            System.Drawing.Point mmm, zzz;
            System.Collections.Generic.List<Entity> p3;
            if (Jig == null)
            {
                mmm = new System.Drawing.Point(pt.X - Doc.mMouseSize2, pt.Y - Doc.mMouseSize2);
                zzz = new System.Drawing.Point(pt.X + Doc.mMouseSize2, pt.Y + Doc.mMouseSize2);
                p3 = Doc.Select(false, true, new Bounds(mmm, zzz), Filter, false);
                if (p3.Count > 0)
                {
                    Doc.AddSelection(p3);
                    // Event may be null; the entities are still selected.
                    if (Event != null)
                    {
                        // The click box corners are converted to model points to form the bound
                        // passed with every hit.
                        Point3d uuu = Doc.GetPoint(mmm);
                        Point3d ppp = Doc.GetPoint(zzz);
                        Bound3d bbb = new Bound3d(ppp, uuu);
                        foreach (Entity e in p3)
                        {
                            Event(e, bbb);
                        }
                    }
                }
                else
                {
                    // A miss anchors a window jig at the click's model point for the next click.
                    this.Jig = new BoundsJig(Doc.GetPoint(pt));
                    Doc.SetCursor(0);
                }
            }
            else
            {
                Point3d epoint = Doc.GetPoint(pt);
                BoundsJig jig = this.Jig as BoundsJig;
                Bounds bds = new Bounds(Doc.FormPoint(epoint), Doc.FormPoint(jig.Point));
                // The first argument is true when the window was dragged to the right (start X
                // less than end X).
                System.Collections.Generic.List<Entity> es = Doc.Select(jig.Point.X < epoint.X, false, bds, Filter, false);
                if (es.Count > 0)
                {
                    Doc.AddSelection(es);
                    if (Event != null)
                    {
                        // The bound here is the window's two model corners, shared by every entity
                        // found.
                        Bound3d bbb = new Bound3d(epoint, jig.Point);
                        foreach (Entity e in es)
                        {
                            Event(e, bbb);
                        }
                    }
                }
                // The jig clears even when nothing was found.
                this.Jig = null;
                Doc.SetCursor(2);
            }
            Doc.Draw();
        }

        public override void RMouseDown(System.Drawing.Point pt)
        {
            Doc.Operate = null;
        }

        public override void LoseFocus()
        {
            Autoe.Set();
        }
    }
}
