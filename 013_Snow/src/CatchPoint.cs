/*
 * Snap-point markers: each object holds one 3D point and a display name, and draws an orange
 * outline around that point with immediate-mode GL calls. Subclasses differ only in the name their
 * constructor sets and the shape their Draw override traces: squares, a triangle, an hourglass, a
 * right-angle mark or a doubled X. In every shape the size is a fixed multiple of z, so doubling z
 * doubles the marker. The base constructor runs first and sets the endpoint name. Each subclass
 * constructor then overwrites name, so a subclass must keep assigning it after base(pt).
 */
using System;
using System.Windows.Forms;

using Grand;


namespace Snow
{
    /// <summary>
    ///捕捉点
    /// </summary>
    public class CatchPoint
    {
        #region 数据
        /// <summary>
        /// The snapped location, protected so each subclass Draw can place its outline around it.
        /// </summary>
        protected Point3d point;
        /// <summary>
        /// Public and writable, so callers can still change the text after construction; getName
        /// returns whatever is stored here at call time.
        /// </summary>
        public string name;

        #endregion

        #region 创建
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="pt"></param>

        public CatchPoint(Point3d pt)
        {
            point = pt;
            name = "端点";
        }

       
        #endregion

        #region 功能
        public Point3d getPoint()
        {
            return point;
        }
        public String getName()
        {
            return name;
        }
        /// <summary>
        /// Draws two nested squares centred on the point with half-widths 5z and 4z, which gives a
        /// doubled outline; for z = 2 the outer square spans X-10..X+10 and the inner one X-8..X+8.
        /// </summary>
        public virtual void Draw(double z)
        {
            double r = 5 * z;
                     
            // The same orange (255, 127, 0) is set in every override, so all snap kinds share one
            // colour and differ only by shape.
            GL.glColor3ub(255, 127, 000);
            GL.glBegin(GL.GL_LINE_LOOP);
            GL.glVertex2d(point.X - r, point.Y - r);
            GL.glVertex2d(point.X - r, point.Y + r);
            GL.glVertex2d(point.X + r, point.Y + r);
            GL.glVertex2d(point.X + r, point.Y - r);
            GL.glEnd();

            r = 4 * z;
            GL.glBegin(GL.GL_LINE_LOOP);
            GL.glVertex2d(point.X - r, point.Y - r);
            GL.glVertex2d(point.X - r, point.Y + r);
            GL.glVertex2d(point.X + r, point.Y + r);
            GL.glVertex2d(point.X + r, point.Y - r);
            GL.glEnd();
        }
        #endregion

    }

    /// <summary>
    ///中点
    /// </summary>
    public class MidPoint : CatchPoint
    {
        #region 创建
        public MidPoint(Point3d pt)
            : base(pt)
        {
            name = "中点";
        }
        #endregion

        #region 功能
        /// <summary>
        /// Draws two nested triangles with the apex straight above the point at Y + r and the base
        /// corners at (X ± r, Y - r), using r = 5z and then r = 4z.
        /// </summary>
        public override void Draw(double z)
        {
            double r = 5 * z;

            GL.glColor3ub(255, 127, 000);
            GL.glBegin(GL.GL_LINE_LOOP);
            GL.glVertex2d(point.X - r, point.Y - r);
            GL.glVertex2d(point.X, point.Y + r);
            GL.glVertex2d(point.X + r, point.Y - r);
            GL.glEnd();

            r = 4 * z;
            GL.glBegin(GL.GL_LINE_LOOP);
            GL.glVertex2d(point.X - r, point.Y - r);
            GL.glVertex2d(point.X, point.Y + r);
            GL.glVertex2d(point.X + r, point.Y - r);
            GL.glEnd();
        }
        #endregion
    }

    /// <summary>
    ///最近点
    /// </summary>
    public class LatelyPoint : CatchPoint
    {
        #region 创建
        public LatelyPoint(Point3d pt):base(pt)
        {
            name = "最近点";
        }
        #endregion

        #region 功能
        /// <summary>
        /// Draws an hourglass: two outer triangles of half-width 5z whose tips meet at the point
        /// itself, one opening upward and one downward.
        /// </summary>
        public override void Draw(double z)
        {
            double r = 5 * z;

            GL.glColor3ub(255, 127, 000);
            GL.glBegin(GL.GL_LINE_LOOP);
            GL.glVertex2d(point.X, point.Y);
            GL.glVertex2d(point.X - r, point.Y + r);
            GL.glVertex2d(point.X + r, point.Y + r);
            GL.glEnd();
            
            GL.glBegin(GL.GL_LINE_LOOP);
            GL.glVertex2d(point.X, point.Y);
            GL.glVertex2d(point.X - r, point.Y - r);
            GL.glVertex2d(point.X + r, point.Y - r);
            GL.glEnd();

            // The inner triangles use half-width 4z and move their tips z away from the point, to
            // Y + z and Y - z, so they sit inside the outer ones without touching at the centre;
            // for z = 1 the upper inner tip is at Y + 1 and its top edge at Y + 4.
            r = 4 * z;
            GL.glColor3ub(255, 127, 000);
            GL.glBegin(GL.GL_LINE_LOOP);            
            GL.glVertex2d(point.X, point.Y + z);
            GL.glVertex2d(point.X - r, point.Y + r);
            GL.glVertex2d(point.X + r, point.Y + r);
            GL.glEnd();

            GL.glBegin(GL.GL_LINE_LOOP);
            GL.glVertex2d(point.X, point.Y - z);
            GL.glVertex2d(point.X - r, point.Y - r);
            GL.glVertex2d(point.X + r, point.Y - r);
            GL.glEnd();
        }
        #endregion
    }

    /// <summary>
    ///垂足
    /// </summary>
    public class VerticalPoint : CatchPoint
    {
        #region 创建
        public VerticalPoint(Point3d pt)
            : base(pt)
        {
            name = "垂足";
        }
        #endregion

        #region 功能
        /// <summary>
        /// Draws a right-angle symbol: an L-shaped outline of thickness z (between offsets 5z and
        /// 6z) along the left and bottom, plus a small corner mark.
        /// </summary>
        public override void Draw(double z)
        {
            double r = 6 * z;
            double r2 = 5 * z;
            GL.glColor3ub(255, 127, 000);
            GL.glBegin(GL.GL_LINE_STRIP);
            GL.glVertex2d(point.X - r, point.Y + r);
            GL.glVertex2d(point.X - r, point.Y - r);
            GL.glVertex2d(point.X + r, point.Y - r);
            GL.glVertex2d(point.X + r, point.Y - r2);
            GL.glVertex2d(point.X - r2, point.Y - r2);
            GL.glVertex2d(point.X - r2, point.Y + r);
            GL.glEnd();

            // The second strip traces the small square corner mark in the lower-left quarter, from
            // (X - 6z, Y) to the point, down to Y - 6z, with inner edges at X - z and Y - z, so it
            // also has thickness z.
            GL.glBegin(GL.GL_LINE_STRIP);
            GL.glVertex2d(point.X - r, point.Y);
            GL.glVertex2d(point.X, point.Y);
            GL.glVertex2d(point.X, point.Y - r);
            GL.glVertex2d(point.X - z, point.Y - r);
            GL.glVertex2d(point.X - z, point.Y - z);
            GL.glVertex2d(point.X - r, point.Y - z);
            GL.glEnd();
        }
        #endregion
    }

    /// <summary>
    ///交点
    /// </summary>
    public class IntersectionPoint : CatchPoint
    {
        #region 创建
        public IntersectionPoint(Point3d pt)
            : base(pt)
        {
            name = "交点";
        }
        #endregion

        #region 功能
        /// <summary>
        /// Draws a thick X: each diagonal is made of two parallel lines, one starting at offset 6z
        /// and ending at 5.5z and one the other way round, so the two lines of a pair are about
        /// 0.5z apart.
        /// </summary>
        public override void Draw(double z)
        {
            double r = 6 * z;
            double r2 = 5.5 * z;

            GL.glColor3ub(255, 127, 000);
            GL.glBegin(GL.GL_LINE_STRIP);
            GL.glVertex2d(point.X - r, point.Y - r2);
            GL.glVertex2d(point.X + r2, point.Y + r);
            GL.glEnd();

            GL.glBegin(GL.GL_LINE_STRIP);
            GL.glVertex2d(point.X - r2, point.Y - r);
            GL.glVertex2d(point.X + r, point.Y + r2);
            GL.glEnd();

            GL.glBegin(GL.GL_LINE_STRIP);
            GL.glVertex2d(point.X - r, point.Y + r2);
            GL.glVertex2d(point.X + r2, point.Y - r);
            GL.glEnd();

            GL.glBegin(GL.GL_LINE_STRIP);
            GL.glVertex2d(point.X - r2, point.Y + r);
            GL.glVertex2d(point.X + r, point.Y - r2);
            GL.glEnd();
        }
        #endregion
    }
}
