/*
 * Prompts for one entity. A left click tests a small box around the cursor; on a hit it adds all
 * hits to Doc's selection, stores the click's screen and model points, returns the first hit as
 * the entity with status OK, and ends. A miss does nothing and the prompt stays open, a right
 * click ends without setting a status, and typed non-blank text ends with Keyword.
 */
namespace Snow
{
    using Grand;
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    internal class Result_SelectEntity : ToolBase
    {
        internal Func<Entity, bool> Filter;
        internal PromptEntityResult operating;
        internal string text;

        public Result_SelectEntity(PromptEntityResult op, string t, Func<Entity, bool> filter)
        {
            this.operating = op;
            this.Filter = filter;
            this.text = t;
        }

        public override bool Initialization()
        {
            // A leading ':' is removed from the prompt and enables typed input.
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
            System.Drawing.Point p = new System.Drawing.Point(pt.X - Doc.mMouseSize2, pt.Y - Doc.mMouseSize2);
            System.Drawing.Point p2 = new System.Drawing.Point(pt.X + Doc.mMouseSize2, pt.Y + Doc.mMouseSize2);
            System.Collections.Generic.List<Entity> p3 = Doc.Select(false, true, new Bounds(p, p2), Filter, false);
            if (p3.Count > 0)
            {
                Doc.AddSelection(p3);
                this.operating.my_FPoint = pt;
                this.operating.my_Point = Doc.GetPoint(pt);
                // Only the first entity Doc.Select returned is reported, though all hits join the
                // selection.
                this.operating.EN = p3[0];
                this.operating.my_Status = PromptStatus.OK;
                Doc.Operate = null;
            }
        }

        public override void RMouseDown(System.Drawing.Point pt)
        {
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
