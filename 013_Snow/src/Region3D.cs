using Grand;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Snow
{
    /// <summary>
    /// 三维面
    /// </summary>
    public class Region3D
    {
        private Point3d mPoint;    // 位置点坐标
        private Vector3d mNormal;   // 法线方向
        private List<Point2d> mPoints;

        public List<Point2d> Points { get { return mPoints; } }
        public Point3d Point { get { return mPoint; } }
        public Vector3d Normal { get { return mNormal; } }

        /// <summary>
        /// Forward maps world offsets into the plane's frame. Reverse is the opposite rotation
        /// about the same axis.
        /// </summary>
        private Matrax3d Forward, Reverse;
        /// <summary>
        /// 创建三维面
        /// </summary>
        /// <param name="pt">位置点</param>
        /// <param name="n">法线方向</param>
        public Region3D(Point3d pt, Vector3d n, IList<Point3d> pts)
        {
            mPoint = pt;
            mNormal = n;
            mPoints = new List<Point2d>(pts.Count);
            Vector3d ax = n % Vector3d.ZAxis;
            // n is taken as unit length, since acos of the dot product gives the angle only then.
            double angle = Math.Acos(n * Vector3d.ZAxis);
            Forward = Matrax3d.CreateRotate(ax, angle);
            Reverse = Matrax3d.CreateRotate(ax, -angle);
            for (int i = 0; i < pts.Count; i++)
            {
                Vector3d p = Forward * (pts[i] - pt);
                mPoints.Add(new Point2d(p.X, p.Y));
            }
        }
        public Point3d[] ToWord()
        {
            // Returns null, not an empty array, when there are no points.
            if (mPoints == null || mPoints.Count == 0)
                return null;
            Point3d[] ptW = new Point3d[mPoints.Count];
            for (int i = 0; i < mPoints.Count; i++)
            {
                Vector3d p = Reverse * new Vector3d(mPoints[i].X, mPoints[i].Y, 0);
                ptW[i] = mPoint + p;
            }
            return ptW;
        }
        /// <summary>
        /// 通过世界坐标系的点
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public Point2d CPoint(Point3d pt)
        {
            Vector3d p = Forward * (pt - mPoint);
            return new Point2d(p.X, p.Y);
        }
        /// <summary>
        /// 自通过本平面的坐标系点转换到世界坐标系
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public Point3d CPoint(Point2d pt)
        {
            // Local points are placed at Z=0 in the frame, then rotated back and offset by mPoint.
            Vector3d p = Reverse * new Vector3d(pt.X, pt.Y, 0);
            return mPoint + p;
        }
        /// <summary>
        /// 是否为共平面
        /// </summary>
        /// <param name="r"></param>
        /// <param name="accuracy">误差</param>
        /// <returns></returns>
        public bool IsCoplane(Region3D r, double accuracy = 0)
        {
            double d = Math.Abs(mNormal * (r.mPoint - mPoint));
            Vector3d c = mNormal % r.mNormal;
            return d <= accuracy && Math.Sqrt(c * c) <= accuracy;
        }
    }
}
