/*
 * Prompts for several entities, adding each click or window hit to Doc's selection until a right
 * click returns everything in Doc.SeleEntityS with status OK. A click that misses starts a
 * BoundsJig; the next click selects inside that window, with the drag direction choosing the mode,
 * and clears the jig. Because the result reads SeleEntityS, entities already selected before the
 * prompt began are returned too.
 */
namespace Snow
{
    using Grand;
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    internal class Result_SelectEntityS : ToolBase
    {
        internal Func<Entity, bool> Filter;
        internal PromptEntitySResult operating;
        internal string text;

        public Result_SelectEntityS(PromptEntitySResult op, string t, Func<Entity, bool> filter)
        {
            this.operating = op;
            this.Filter = filter;
            this.text = t;
        }

        public override bool Initialization()
        {
            // A leading ':' is stripped and turns on typed input.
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
                fpt = new System.Drawing.Point(pt.X - Doc.mMouseSize2, pt.Y - Doc.mMouseSize2);
                tpt = new System.Drawing.Point(pt.X + Doc.mMouseSize2, pt.Y + Doc.mMouseSize2);
                p3 = Doc.Select(false, true, new Bounds(fpt, tpt), Filter, false);
                if (p3.Count > 0)
                {
                    Doc.AddSelection(p3);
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
                System.Collections.Generic.List<Entity> es = Doc.Select(jig.Point.X < epoint.X, false, bds, Filter, false);
                if (es.Count > 0)
                {
                    Doc.AddSelection(es);
                }
                // The jig is dropped whether or not the window found anything, so the next click
                // starts a fresh pick.
                this.Jig = null;
                Doc.SetCursor(2);
            }
            // Repaints after every click, since the prompt stays open.
            Doc.Draw();
        }

        public override void RMouseDown(System.Drawing.Point pt)
        {
            // With nothing selected, a right click ends the prompt with the status left unset.
            if (Doc.SeleEntityS.Count > 0)
            {
                this.operating.myES = Doc.SeleEntityS.ToArray();
                this.operating.my_Status = PromptStatus.OK;
            }
            Doc.Operate = null;
        }

        public override void LoseFocus()
        {
            this.operating.Stop();
        }

        public override void InputString(string txt)
        {
            // Non-blank text ends with Keyword; blank text ends with the status left unset.
            if (!string.IsNullOrWhiteSpace(txt))
            {
                this.operating.my_Status = PromptStatus.Keyword;
                this.operating.my_StringResult = txt;
            }
            Doc.Operate = null;
        }
    }
}
