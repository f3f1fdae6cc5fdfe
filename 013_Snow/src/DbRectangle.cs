/*
 * Draws an axis-aligned rectangle outline from two corner points given in any order, using
 * immediate-mode OpenGL calls rather than the Geometry argument. SetEndPoint moves the second
 * corner. startPoint and endPoint report the minimum and maximum corners with Z set to 0.
 */
using System;

namespace Snow
{
    [Obsolete("改用 AcPolyline2D")]
    internal class DbRectangle : Entity
    {
        /// <summary>
        /// OpenGL's line-loop primitive value, which joins the four vertices into a closed outline.
        /// </summary>
        private const uint GL_LINE_LOOP = 2u;

        private Grand.Point3d PT_1;
        private Grand.Point3d PT_2;

        public DbRectangle(Grand.Point3d pt1, Grand.Point3d pt2)
        {
            PT_1 = pt1;
            PT_2 = pt2;
        }

        /// <summary>
        /// Corners are normalised to min/max first, so (5,1)-(2,4) draws the same box as
        /// (2,1)-(5,4).
        /// </summary>
        public override void Draw(Geometry e)
        {
            double x1 = PT_1.X < PT_2.X ? PT_1.X : PT_2.X;
            double y1 = PT_1.Y < PT_2.Y ? PT_1.Y : PT_2.Y;
            double x2 = PT_1.X > PT_2.X ? PT_1.X : PT_2.X;
            double y2 = PT_1.Y > PT_2.Y ? PT_1.Y : PT_2.Y;
            GL.glBegin(GL_LINE_LOOP);
            GL.glVertex2d(x1, y1);
            GL.glVertex2d(x1, y2);
            GL.glVertex2d(x2, y2);
            GL.glVertex2d(x2, y1);
            GL.glEnd();
        }

        public void SetEndPoint(Grand.Point3d pt)
        {
            PT_2 = pt;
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
    }
}
