/*
 * Holds the mesh vertices and triangles used for cutting solids against each other. SPoint wraps a
 * Point3d and carries an Index slot that callers use to mark and renumber vertices. SPointSet
 * hands out one SPoint per location, reusing any stored point within 1e-10, so triangles built
 * from it share vertex instances. STriangle keeps three such vertices plus a normal and classifies
 * points by the side of its plane. Its Intersect method tests two triangles for crossing and
 * produces an SLine for each along the line where their planes meet.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;

namespace Snow.Bod
{
    internal class SPoint
    {
        private Point3d mPoint;

        /// <summary>
        /// Starts at -1. GetSlice sets it to 0 for vertices still used by a triangle, removes those
        /// left at -1, then overwrites it with each survivor's position in the compacted list.
        /// </summary>
        internal int Index = -1;

        public SPoint(Point3d pt)
        {
            mPoint = pt;
        }

        public Point3d Point
        {
            get { return mPoint; }
        }
        public double X
        {
            get { return mPoint.X; }
        }
        public double Y
        {
            get { return mPoint.Y; }
        }
        public double Z
        {
            get { return mPoint.Z; }
        }

        public static Vector3d operator -(SPoint p1, SPoint p2)
        {
            return p1.Point - p2.Point;
        }

        /// <summary>
        /// Only a Point3d argument gets the tolerance test. Comparing with another SPoint falls
        /// back to reference equality, which works for vertices taken from one SPointSet because
        /// Add returns the existing instance for a near point.
        /// </summary>
        public override bool Equals(object obj)
        {
            // A Point3d matches within distance 1e-10 of this point. For example, an offset of
            // (5e-11,5e-11,5e-11) gives 7.5e-21 and matches, while (6e-11,6e-11,6e-11) gives 1.08e-20 and does not.
            if (obj is Point3d)
            {
                Vector3d vec = this.Point - (Point3d)obj;
                // A per-axis rejection runs before the squared-length test.
                if (Math.Abs(vec.X) > 1e-10 || Math.Abs(vec.Y) > 1e-10)
                    return false;
                return vec.LengthSqrd() <= 1e-20;
            }
            return base.Equals(obj);
        }
        public override int GetHashCode()
        {
            return mPoint.GetHashCode();
        }

        /// <summary>
        /// The vertex changes in place, so every triangle sharing this instance moves with it.
        /// </summary>
        public void Transform(Matrax3d m)
        {
            mPoint = m * mPoint;
        }
    }

    internal class SPointSet
    {
        private List<SPoint> Points = new List<SPoint>();

        public SPointSet() { }

        internal SPointSet(IList<SPoint> pts)
        {
            Points.AddRange(pts);
        }

        /// <summary>
        /// Linear scan: returns the first stored point that matches pt within tolerance, otherwise
        /// appends a new one. Each call therefore costs one comparison per stored point.
        /// </summary>
        public SPoint Add(Grand.Point3d pt)
        {
            foreach (SPoint a in Points)
                if (a.Equals(pt))
                    return a;

            SPoint b = new SPoint(pt);
            Points.Add(b);
            return b;
        }

        public int Count { get { return Points.Count; } }

        public SPoint this[int i] { get { return Points[i]; } set { Points[i] = value; } }

        public Point3d[] ToArray()
        {
            // An empty set gives null rather than an empty array.
            if (Points.Count == 0)
                return null;
            return Points.Select(p => p.Point).ToArray();
        }

        public void Transform(Matrax3d m)
        {
            foreach (SPoint a in Points)
                a.Transform(m);
        }

        public Bound3d Bound
        {
            get
            {
                Bound3d b = Bound3d.Infinity;
                foreach (SPoint pt in Points)
                    b.Add(pt.Point);
                return b;
            }
        }

        public void RemoveAll(Predicate<SPoint> match)
        {
            Points.RemoveAll(match);
        }
    }

    internal class STriangle
    {

        private SPoint[] Pts;
        private Vector3d mNormal;

        /// <summary>
        /// The normal comes from the edges p0→p1 and p0→p2 combined with % and passed through
        /// Normal(), so it depends on vertex order. The split helpers in Solid use the other
        /// constructor instead, passing the parent's normal so every piece stays aligned with its
        /// original face.
        /// </summary>
        public STriangle(SPoint p1, SPoint p2, SPoint p3)
        {
            this.Pts = new SPoint[] { p1, p2, p3 };
            Vector3d a = this.Pts[1].Point - this.Pts[0].Point;
            Vector3d b = this.Pts[2].Point - this.Pts[0].Point;
            this.mNormal = (a % b).Normal();
        }

        internal STriangle(SPoint p1, SPoint p2, SPoint p3, Vector3d n)
        {
            this.Pts = new SPoint[] { p1, p2, p3 };
            this.mNormal = n;
        }

        /// <summary>
        /// The index wraps modulo 3, so -1 gives vertex 2 and 4 gives vertex 1.
        /// </summary>
        public SPoint this[int i]
        {
            get
            {
                while (i < 0) i += 3;
                while (i > 2) i -= 3;
                return Pts[i];
            }
        }

        /// <summary>
        /// Triangles are equal when their vertices match under a cyclic rotation. For example,
        /// (a,b,c) equals (b,c,a) but not the reversed (a,c,b).
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is STriangle)
            {
                STriangle a = obj as STriangle;
                if (Pts == null || a.Pts == null)
                    return false;
                if (this[0].Equals(a[0]) && this[1].Equals(a[1]) && this[2].Equals(a[2]))
                    return true;
                if (this[0].Equals(a[1]) && this[1].Equals(a[2]) && this[2].Equals(a[0]))
                    return true;
                if (this[0].Equals(a[2]) && this[1].Equals(a[0]) && this[2].Equals(a[1]))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// A constant hash stays consistent with the rotation-tolerant Equals, at the cost of
        /// putting every triangle in one bucket.
        /// </summary>
        public override int GetHashCode()
        {
            return 0;
        }

        public Bound3d Bound
        {
            get
            {
                if (Pts == null)
                    return Bound3d.Infinity;

                return new Bound3d(Pts[0].Point, Pts[1].Point, Pts[2].Point);
            }
        }

        public Vector3d Normal { get { return mNormal; } }

        /// <summary>
        /// Returns Normal * (pt − vertex 0). Direction reads the sign of this value as the side of
        /// the plane through vertex 0 that pt lies on.
        /// </summary>
        private double Distance(Point3d pt)
        {
            Vector3d normal = Normal;
            return normal * (pt - Pts[0].Point);
        }

        /// <summary>
        /// Maps the distance to 1, -1 or 0 using a 1e-10 band, so a distance of 5e-11 counts as on
        /// the plane.
        /// </summary>
        private int Direction(Point3d pt)
        {
            double dist = Distance(pt);
            if (dist > 1e-10)
                return 1;
            if (dist < -1e-10)
                return -1;
            return 0;
        }

        /// <summary>
        /// Returns false when the bounds miss, or when all three vertices of either triangle get
        /// the same Direction from the other's plane; this covers lying wholly on one side and
        /// being coplanar (all zeros). Otherwise both SLines are built on one Line3d made from each
        /// triangle's first vertex and normal, together with that triangle's side codes. They are
        /// returned only when s1.Intersect(s2) holds.
        /// </summary>
        internal bool Intersect(STriangle f, out SLine segment1, out SLine segment2)
        {
            segment1 = null;
            segment2 = null;

            Bound3d bound = Bound;
            if (!bound.Intersect(f.Bound))
                return false;

            int[] d1 = new int[] { f.Direction(this[0].Point), f.Direction(this[1].Point), f.Direction(this[2].Point) };
            if (d1[0] == d1[1] && d1[1] == d1[2])
                return false;

            int[] d2 = new int[] { this.Direction(f[0].Point), this.Direction(f[1].Point), this.Direction(f[2].Point) };
            if (d2[0] == d2[1] && d2[1] == d2[2])
                return false;

            Line3d l = new Line3d(new Line3d(this[0].Point, this.Normal), new Line3d(f[0].Point, f.Normal));

            SLine s1 = new SLine(l, this, d1);
            SLine s2 = new SLine(l, f, d2);

            if (!s1.Intersect(s2))
                return false;

            segment1 = s1;
            segment2 = s2;
            return true;
        }

        /// <summary>
        /// Computes the centroid, dividing each coordinate by 3 before summing. Vertices with X of
        /// 0, 3 and 6 give X = 3.
        /// </summary>
        public Point3d CorePoint
        {
            get
            {
                return new Point3d(
                        Pts[0].X / 3 + Pts[1].X / 3 + Pts[2].X / 3,
                        Pts[0].Y / 3 + Pts[1].Y / 3 + Pts[2].Y / 3,
                        Pts[0].Z / 3 + Pts[1].Z / 3 + Pts[2].Z / 3);
            }
        }
    }
}
