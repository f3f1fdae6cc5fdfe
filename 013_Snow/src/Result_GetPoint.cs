/*
 * Prompts for one point. Initialization shows the prompt text and enables typed input, and when a
 * jig exists it seeds point finding from it; mouse moves keep the candidate point in operating
 * current. A left click ends with status OK and the found point, a key ends with Key, typed text
 * ends with Keyword, and a right click ends with the status left as it was; every ending sets
 * Doc.Operate to null.
 */
namespace Snow
{
    using Grand;
    using System.Drawing;
    using System.Windows.Forms;

    internal class Result_GetPoint : ToolBase
    {
        internal PromptPointResult operating;
        private string text;
        private Entity showEntity;
        /// <summary>
        /// Screen position of the last restart of point finding, used to throttle restarts in
        /// MouseMove.
        /// </summary>
        private Point mppt = new Point(0, 0);
        private System.Action<Entity, Point3d> MoveF;
        private System.Action<SnowDraw, Point3d> MoveF2;

        public Result_GetPoint(PromptPointResult op, string t, Point3d? pt)
        {
            this.operating = op;
            this.text = t;
            if (pt != null)
            {
                // A given base point gets a rubber-line jig anchored at that point.
                this.Jig = new RubberLineJig(pt, pt.Value);
            }
        }

        public Result_GetPoint(PromptPointResult op, string t, DrawJig jig)
        {
            this.operating = op;
            this.text = t;
            this.Jig = jig;
        }

        public Result_GetPoint(PromptPointResult op, string t, Point3d pt,System.Action<SnowDraw, Point3d> f)
        {
            this.operating = op;
            this.text = t;
            this.MoveF2 = f;
        }

        public Result_GetPoint(PromptPointResult op, string t, Entity e, System.Action<Entity, Point3d> f)
        {
            this.operating = op;
            this.text = t;
            this.showEntity = e;
            this.MoveF = f;
        }

        public Result_GetPoint(PromptPointResult op, string t)
        {
            this.operating = op;
            this.text = t;
            this.showEntity = null;
            this.MoveF = null;
        }

        public override bool Initialization()
        {
            Doc.SetCursor(1);
            if (Jig != null)
            {
                Doc.StartFindPoint = Jig.FindPoint;
            }
            else
            {
                Doc.StartFindPoint = null;
            }
            Doc.SetMouseString3(this.text);
            Doc.isAcceptInput = true;
            return true;
        }

        internal override void OnKeyDown(Keys KeyCode)
        {
            this.operating.my_KeyCode = KeyCode;
            this.operating.my_Status = PromptStatus.Key;
            Doc.Operate = null;
        }

        public override void LMouseDown(System.Drawing.Point pt)
        {
            this.operating.my_Point = Doc.FindPoint();
            this.operating.my_FPoint = pt;
            // The picked point stays on Doc as StartFindPoint after the prompt ends.
            Doc.StartFindPoint = this.operating.my_Point;
            this.operating.my_Status = PromptStatus.OK;
            Doc.Operate = null;
        }

        public override void RMouseDown(System.Drawing.Point pt)
        {
            Doc.StartFindPoint = null;
            Doc.Operate = null;
        }

        public override void MouseMove(System.Drawing.Point e)
        {
            this.operating.my_Point = Doc.FindPoint();
            // Point finding restarts only after the cursor strays more than 5 pixels on either
            // axis from mppt; from (100,100), a move to (104,106) restarts because Y changed by 6.
            if (System.Math.Abs((int)(this.mppt.X - e.X)) > 5 || System.Math.Abs((int)(this.mppt.Y - e.Y)) > 5)
            {
                this.mppt = e;
                Doc.FindPointStart();
            }
        }

        public override void LoseFocus()
        {
            this.operating.Stop();
        }

        public override void InputString(string txt)
        {
            this.operating.my_Status = PromptStatus.Keyword;
            this.operating.my_StringResult = txt;
            Doc.Operate = null;
        }
    }
}
