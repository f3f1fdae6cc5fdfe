/*
 * Axis-aligned 3D box with a min corner (X1, Y1, Z1) and a max corner (X2, Y2, Z2), empty when any
 * min exceeds its max. Add and Merge fold in points and boxes. Intersect and Contain compare with
 * the tolerance TOL, while IsUnion needs strict overlap. Infinity is an empty box to grow from,
 * and Zero is a degenerate box at the origin.
 */
using System;
using System.Collections.Generic;

namespace Grand
{
	public struct Bound3d
	{
		public double X1, Y1, Z1;
		public double X2, Y2, Z2;

        /// <summary>
        /// Shared slack for Intersect and Contain; because it is public and static, changing it
        /// affects every Bound3d.
        /// </summary>
        static public double TOL = 1.0e-10;

        #region 显式构造函数
        public Bound3d(IList<Point3d> ps)
        {
            // ps needs at least one point; the first seeds both corners and the loop adds the
            // rest.
            this.X2 = this.X1 = ps[0].X;
            this.Y2 = this.Y1 = ps[0].Y;
            this.Z2 = this.Z1 = ps[0].Z;

            for (int i = 1; i < ps.Count; i++)
            {
                this.Add(ps[i]);
            }
        }

        public Bound3d(Point3d pt1, Point3d pt2, Point3d pt3)
        {
            this.X2 = this.X1 = pt1.X;
            this.Y2 = this.Y1 = pt1.Y;
            this.Z2 = this.Z1 = pt1.Z;
            this.Add(pt2);
            this.Add(pt3);
        }

        public Bound3d(Point3d pt1, Point3d pt2)
        {
            this.X2 = this.X1 = pt1.X;
            this.Y2 = this.Y1 = pt1.Y;
            this.Z2 = this.Z1 = pt1.Z;
            Add(pt2);
        }

        public Bound3d(Point3d pt)
        {
            this.X2 = this.X1 = pt.X;
            this.Y2 = this.Y1 = pt.Y;
            this.Z2 = this.Z1 = pt.Z;
        }
        #endregion


        public void Add(Point3d pt)
        {
            if (X1 > pt.X)
                X1 = pt.X;
            if (X2 < pt.X)
                X2 = pt.X;
            if (Y1 > pt.Y)
                Y1 = pt.Y;
            if (Y2 < pt.Y)
                Y2 = pt.Y;
            if (Z1 > pt.Z)
                Z1 = pt.Z;
            if (Z2 < pt.Z)
                Z2 = pt.Z;
        }
        public void Add(Point2d pt)
        {
            // A 2D point is treated as lying at z = 0, so after this call the Z range always
            // includes 0.
            if (X1 > pt.X)
                X1 = pt.X;
            if (X2 < pt.X)
                X2 = pt.X;
            if (Y1 > pt.Y)
                Y1 = pt.Y;
            if (Y2 < pt.Y)
                Y2 = pt.Y;

            if (Z1 > 0)
                Z1 = 0;
            if (Z2 < 0)
                Z2 = 0;
        }

        public Point3d LBPoint
        {
            get
            {
                return new Point3d(X1, Y1, Z1);
            }
        }
        public Point3d RTPoint
        {
            get
            {
                return new Point3d(X2, Y2, Z2);
            }
        }

        /// <summary>
        /// Sizes read 0 for an empty box instead of a negative span.
        /// </summary>
        public double XSize { get { return IsEmpty ? 0 : X2 - X1; } }
        public double YSize { get { return IsEmpty ? 0 : Y2 - Y1; } }
        public double ZSize { get { return IsEmpty ? 0 : Z2 - Z1; } }

        public void Merge(Bound3d m)
        {
            // Empty boxes are skipped, so merging Infinity changes nothing.
            if (!m.IsEmpty)
            {
                Point3d pt = new Point3d(m.X1, m.Y1, m.Z1);
                this.Add(pt);
                pt = new Point3d(m.X2, m.Y2, m.Z2);
                this.Add(pt);
            }
        }
        public bool Intersect(Bound2d m)
        {
            if (!m.Err() && !this.IsEmpty)
            {
                // Only X and Y are compared against the 2D box, so Z is ignored. The ranges may be
                // up to TOL apart and still count as intersecting.
                if (X1 <= m.X2 + TOL
                    && X2 >= m.X1 - TOL
                    && Y1 <= m.Y2 + TOL
                    && Y2 >= m.Y1 - TOL
                    )
                {
                    return true;
                }
            }

            return false;
        }
        public bool Intersect(Bound3d m)
        {
            if (!m.IsEmpty && !this.IsEmpty)
            {
                // Each axis range is widened by TOL on the other box's side, so touching boxes,
                // and gaps up to 1e-10, count as intersecting.
                if (X1 <= m.X2 + TOL
                    && X2 >= m.X1 - TOL
                    && Y1 <= m.Y2 + TOL
                    && Y2 >= m.Y1 - TOL
                    && Z1 <= m.Z2 + TOL
                    && Z2 >= m.Z1 - TOL
                    )
                {
                    return true;
                }
            }
            return false;
        }
        public bool IsUnion(Bound3d m)
        {
            if (!m.IsEmpty && !this.IsEmpty)
            {
                // There is no tolerance and the comparisons are strict, so the boxes must overlap
                // with positive size on every axis; touching faces do not count.
                if (X1 < m.X2
                    && X2 > m.X1
                    && Y1 < m.Y2
                    && Y2 > m.Y1
                    && Z1 < m.Z2
                    && Z2 > m.Z1
                    )
                {
                    return true;
                }
            }
            return false;
        }

		// 包含判断
		public bool Contain(Point3d pt)
		{
			if(IsEmpty)
			{
				return false;
			}
            // Strict comparisons against bounds widened by TOL, so a point on a face, or just
            // under TOL outside it, is contained.
            if (pt.X > (X1 - TOL) && pt.X < (X2 + TOL)
                && pt.Y > (Y1 - TOL) && pt.Y < (Y2 + TOL)
                && pt.Z > (Z1 - TOL) && pt.Z < (Z2 + TOL))

            {
                return true;
            }
            return false;
        }
        [Obsolete("改用IsEmpty")]
        public bool Err()
        {

            // Same condition as IsEmpty, which the attribute names as its replacement.
            if (!((X1 <= X2) && (Y1 <= Y2) && (Z1 <= Z2)))

            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 求三维矩形核心点
        /// </summary>
        /// <returns></returns>
        public Point3d CorePoint()
		{
			// Each coordinate is halved before adding, so the sum of two huge values cannot
			// overflow to infinity; for Infinity the result is (0, 0, 0).
			var p = new Point3d(
				X1 * 0.5 + X2 * 0.5,
				Y1 * 0.5 + Y2 * 0.5,
				Z1 * 0.5 + Z2 * 0.5);
			return p;
		}

        #region Infinity
        public static Bound3d Infinity
        {
            get
            {
                // Returns a fresh box on every read, with min at double.MaxValue and max at
                // double.MinValue, so it stays empty until the first Add.
                Bound3d b = new Bound3d();
                b.Z1 = double.MaxValue;
                b.Y1 = double.MaxValue;
                b.X1 = double.MaxValue;
                b.Z2 = double.MinValue;
                b.Y2 = double.MinValue;
                b.X2 = double.MinValue;
                return b;
            }
        }
        public static Bound3d Zero
        {
            get
            {
                // A point box at the origin, which is not empty; IsZero tests for exactly this
                // box.
                Bound3d b = new Bound3d();
                b.Z1 = 0d;
                b.Y1 = 0d;
                b.X1 = 0d;
                b.Z2 = 0d;
                b.Y2 = 0d;
                b.X2 = 0d;
                return b;
            }
        }
        #endregion

        /// <summary>
        /// 矩形端点是否是零矩形
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                if (X1 > X2 || Y1 > Y2 || Z1 > Z2)
                {
                    return true;
                }
                return false;
            }
        }
        /// <summary>
        /// 是否全零矩形
        /// </summary>
        public bool IsZero
        {
            get { return X1 == 0 && X2 == 0 && Y1 == 0 && Y2 == 0 && Z1 == 0 && Z2 == 0; }
        }
	}
}
