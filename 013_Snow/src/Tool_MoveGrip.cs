/*
 * Tool that drags Doc.SeleGrip. Initialization starts point finding at the grip's position and
 * enables typed input only when the grip has an InputString handler. A mouse move shifts the grip
 * by its offset from the found point, with false passed to Move. A left click commits through
 * SetPoint, typed text goes to the grip's handler, and both paths record a RevokeModify snapshot
 * taken before the change. Losing focus sets cursor 3 and refreshes the grips.
 */
using System;
using Grand;
using System.Windows.Forms;
using System.Drawing;

namespace Snow
{
    /// <summary>
    /// 移动夹点
    /// </summary>
    class Tool_MoveGrip : ToolBase
    {
        private Matrax3d Matrix {get; set; }
        public Tool_MoveGrip(Matrax3d m,double z):base()
        {
            Matrix = m;
            Zoom = z;
        }

        private double Zoom=1;

        public override bool Initialization()
        {
            Doc.SetCursor(1);

            Doc.StartFindPoint = Doc.SeleGrip.Point;
            Doc.isAcceptInput = Doc.SeleGrip.InputString != null;

            return true;
        }

        public override void LMouseDown(Point pt)
        {
            Point3d pt1 =Doc.FindPoint();
           
            SetPoint(pt1);
            // LockState is set to every bit except the lowest two while Doc.Operate is cleared,
            // then set back to every bit.
            Doc.LockState = ~3U;

            Doc.Operate =null;
            Doc.LockState = uint.MaxValue;
        }

        public override void RMouseDown(Point pt)
        {
            Doc.Operate = null;
        }
        public override void MouseUp(MouseButtons button, Point pt)
        {


        }

        public override void MouseMove(Point pt)
        {
            if (Doc.SeleGrip == null) return;
            
                    // Previews move with false, while SetPoint commits with true; FindPointStart
                    // is called after each preview move.
                    Doc.SeleGrip.Move(Doc.FindPoint() - Doc.SeleGrip.Point, false);
                    Doc.FindPointStart();
        }


        public override void MouseDoubleClick(MouseEventArgs e)
        {
            base.MouseDoubleClick(e);
        }

        internal override void Coomad(int v)
        {
 
        }



        public override void LoseFocus()
        {
            Doc.SetCursor(3);
            
            Doc.UpdateGrips();
        }

        void SetPoint(Point3d pt)
        {
            if (Doc.SeleGrip == null)return;
            Vector3d vv=pt - Doc.SeleGrip.Point;
            // Offsets of 2 or less in both X and Y are ignored: (1.5, -2) changes nothing, while
            // (2.5, 0) commits.
            if (Math.Abs(vv.X) > 2 || Math.Abs(vv.Y) > 2)
            {
                // The snapshot must come before Move so that undo restores the old shape; it is
                // recorded only when the grip has not set _Cancel.
                RevokeModify rm = new RevokeModify(Doc.SeleGrip.entity);
                Doc.SeleGrip.Move(vv, true);
                if (!Doc.SeleGrip._Cancel)
                {
                    Doc.StartRecord();
                    Doc.AddRecord(rm);
                    Doc.EndRecord();
                    Doc.SeleGrip.entity.Created();
                }
            }
            // The grip is cleared in every case, including small moves that were ignored.
            Doc.SeleGrip = null;
        }

        public override void InputString(string txt)
        {
           
            if (Doc.SeleGrip.InputString == null) return;
            Point3d pt = Doc.FindPoint();
            // The snapshot is taken before the handler runs. A true return records it as one undo
            // step and calls Created, and the tool ends either way.
            RevokeModify rm = new RevokeModify(Doc.SeleGrip.entity);
            if (Doc.SeleGrip.InputString(Doc.SeleGrip.entity, Doc.SeleGrip, txt, pt))
            {
                Doc.StartRecord();
                Doc.AddRecord(rm);
                Doc.EndRecord();
                Doc.SeleGrip.entity.Created();
            };
            Doc.Operate = null;
        }
    }
}
