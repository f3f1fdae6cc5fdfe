/*
 * Text-picking tool: setup sets cursor style 2 and a prompt, a left click selects entities in a
 * small square around the click and hands any hits to FindTextBox, and a right click clears
 * Doc.Operate.
 */
using System.Collections.Generic;
using System.Linq;
using Grand;
using System.Windows.Forms;
using System.Drawing;

namespace Snow
{
    /// <summary>
    /// 编辑文字
    /// </summary>
    class TooL_EditText : ToolBase
    {
        public override bool Initialization()
        {
            Doc.SetCursor(2);
            Doc.SetMouseString3("选择文字");
            return true;
        }

        public override void LMouseDown(Point pt)
        {

            Doc.Operate = null;
            // The square reaches mMouseSize2 to each side, so a click at (100, 100) with size 4
            // selects within (96, 96) to (104, 104).
            Point p1 = new Point(pt.X - Doc.mMouseSize2, pt.Y - Doc.mMouseSize2);
            Point p2 = new Point(pt.X + Doc.mMouseSize2, pt.Y + Doc.mMouseSize2);
            List<Entity> ls = Doc.Select(false, true, new Bounds(p1, p2), null, false);
            if (ls.Count > 0) FindTextBox(ls, pt);
        }

        public override void RMouseDown(Point pt)
        {
            Doc.Operate = null;
        }


        public override void LoseFocus()
        {


        }

        public override void MouseDoubleClick(MouseEventArgs e)
        {


        }

        public override void InputString(string txt)
        {


        }
    }
}
