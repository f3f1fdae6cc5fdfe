/*
 * Draws the rubber-band selection rectangle spanned by a fixed corner PT_1 and a moving corner
 * PT_2 set through SetEndPoint. The drag direction chooses the look: with PT_2 left of PT_1 the
 * box gets one fill colour and a stippled border, otherwise another fill and a solid border. isL
 * reports the same left-to-right test. startPoint and endPoint return the minimum and maximum
 * corners with Z 0.
 */
namespace Snow
{
    internal class DbSelectionBox : Entity
    {
        /// <summary>
        /// OpenGL enum values for quads, blending and line stippling, used with the raw GL calls
        /// below.
        /// </summary>
        private const uint GL_QUADS = 7u;
        private const uint GL_BLEND = 3042u;
        private const uint GL_LINE_STIPPLE = 2852u;

        private Grand.Point3d PT_1;
        private Grand.Point3d PT_2;

        public DbSelectionBox(Grand.Point3d pt1, Grand.Point3d pt2)
        {
            PT_1 = pt1;
            PT_2 = pt2;
        }

        public override void Draw(Geometry e)
        {
            double x1 = PT_1.X < PT_2.X ? PT_1.X : PT_2.X;
            double y1 = PT_1.Y < PT_2.Y ? PT_1.Y : PT_2.Y;
            double x2 = PT_1.X > PT_2.X ? PT_1.X : PT_2.X;
            double y2 = PT_1.Y > PT_2.Y ? PT_1.Y : PT_2.Y;
            // Blending is on only for the translucent fill (alpha 0.3) and is switched off before
            // the border lines are drawn.
            GL.glEnable(GL_BLEND);
            if (PT_1.X > PT_2.X)
            {
                GL.glColor4d(0d, 255d, 0d, 0.3);
            }
            else
            {
                GL.glColor4d(0d, 0d, 255d, 0.3);
            }
            GL.glBegin(GL_QUADS);
            GL.glVertex2d(x1, y1);
            GL.glVertex2d(x1, y2);
            GL.glVertex2d(x2, y2);
            GL.glVertex2d(x2, y1);
            GL.glEnd();
            GL.glDisable(GL_BLEND);
            if (PT_1.X > PT_2.X)
            {
                // Stippling is enabled only for a right-to-left drag and disabled again after the
                // border, so later drawing stays solid.
                GL.glLineStipple(3, 0xAAAA);
                GL.glEnable(GL_LINE_STIPPLE);
            }
            GL.glColor3d(255d, 255d, 255d);
            e.DrawLine(x1, y1, x1, y2);
            e.DrawLine(x1, y2, x2, y2);
            e.DrawLine(x2, y2, x2, y1);
            e.DrawLine(x1, y1, x2, y1);
            if (PT_1.X > PT_2.X)
            {
                GL.glDisable(GL_LINE_STIPPLE);
            }
        }

        public void SetEndPoint(Grand.Point3d pt)
        {
            PT_2 = pt;
        }

        public void SeleBox(Grand.Point3d sp, Grand.Point3d ep)
        {
            sp.X = PT_1.X < PT_2.X ? PT_1.X : PT_2.X;
            sp.Y = PT_1.Y < PT_2.Y ? PT_1.Y : PT_2.Y;
            ep.X = PT_1.X > PT_2.X ? PT_1.X : PT_2.X;
            ep.Y = PT_1.Y > PT_2.Y ? PT_1.Y : PT_2.Y;
        }

        public Grand.Point3d startPoint()
        {
            double y = PT_1.Y < PT_2.Y ? PT_1.Y : PT_2.Y;
            double x = PT_1.X < PT_2.X ? PT_1.X : PT_2.X;
            return new Grand.Point3d(x, y, 0d);
        }

        public Grand.Point3d endPoint()
        {
            double y = PT_1.Y > PT_2.Y ? PT_1.Y : PT_2.Y;
            double x = PT_1.X > PT_2.X ? PT_1.X : PT_2.X;
            return new Grand.Point3d(x, y, 0d);
        }

        /// <summary>
        /// True when the drag runs left to right or has zero width, the same cases that get the
        /// solid border.
        /// </summary>
        public bool isL()
        {
            return PT_1.X <= PT_2.X;
        }
    }
}
