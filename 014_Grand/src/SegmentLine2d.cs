using System;

namespace Grand
{
    /// <summary>
    /// Where a segment meets another: Out when they do not meet.
    /// </summary>
    public enum LineRange
    {
        Out = 0,
        In = 1
    }

    /// <summary>
    /// 2D line segment. Intersections are kept only where they fall on the segment; an empty
    /// result is null, as with Arc2d and Circle2d.
    /// </summary>
    public struct SegmentLine2d : Linear2d
    {
        public Point2d StartPoint;
        public Point2d EndPoint;

        public SegmentLine2d(Point2d sp, Point2d ep)
        {
            StartPoint = sp;
            EndPoint = ep;
        }
        public SegmentLine2d(double x1, double y1, double x2, double y2)
        {
            StartPoint = new Point2d(x1, y1);
            EndPoint = new Point2d(x2, y2);
        }

        public Point2d MidPoint
        {
            get { return StartPoint.Mid(EndPoint); }
        }
        public Vector2d Vector()
        {
            return EndPoint - StartPoint;
        }
        public double Length()
        {
            return Vector().Length();
        }

        /// <summary>
        /// Whether a point on this segment's line lies between its ends.
        /// </summary>
        private bool OnSegment(Point2d pt)
        {
            Vector2d v = Vector();
            double t = v * (pt - StartPoint);
            double l = v.LengthSqrd();
            return t >= -Line2d.TOL * l - Line2d.TOL && t <= l + Line2d.TOL * l + Line2d.TOL;
        }

        private Point2d[] Keep(Point2d[] pts)
        {
            if (pts == null)
                return null;
            var kept = Array.FindAll(pts, OnSegment);
            return kept.Length == 0 ? null : kept;
        }

        public Point2d[] IntersectPoint(Line2d L)
        {
            var p = new Line2d(this).Intersect(L);
            if (p == null)
                return null;
            return Keep(new Point2d[] { p.Value });
        }

        public Point2d[] IntersectPoint(SegmentLine2d L)
        {
            var p = L.IntersectPoint(new Line2d(this));
            return Keep(p);
        }

        public Point2d[] IntersectPoint(Linear2d L)
        {
            if (L is SegmentLine2d)
                return IntersectPoint((SegmentLine2d)L);
            if (L is Arc2d)
                return Keep(((Arc2d)L).IntersectPoint(new Line2d(this)));
            if (L is Circle2d)
                return Keep(((Circle2d)L).IntersectPoint(new Line2d(this)));
            return null;
        }

        public LineRange isIntersect(SegmentLine2d L)
        {
            return IntersectPoint(L) == null ? LineRange.Out : LineRange.In;
        }

        /// <summary>
        /// Parallel when both ends of the other segment lie at offsets from this line that differ
        /// by no more than tol. Arcs and circles are never parallel.
        /// </summary>
        public bool isParallel(Linear2d L, double tol)
        {
            if (!(L is SegmentLine2d))
                return false;
            var s = (SegmentLine2d)L;
            Vector2d n = Vector().Normal().Rotate90();
            double d1 = n * (s.StartPoint - StartPoint);
            double d2 = n * (s.EndPoint - StartPoint);
            return Math.Abs(d2 - d1) <= tol;
        }

        /// <summary>
        /// The point of the segment nearest to pt.
        /// </summary>
        public Point2d DistLatelyPoint(Point2d pt)
        {
            Vector2d v = Vector();
            double l = v.LengthSqrd();
            if (l == 0)
                return StartPoint;
            double t = (v * (pt - StartPoint)) / l;
            if (t <= 0)
                return StartPoint;
            if (t >= 1)
                return EndPoint;
            return StartPoint + v * t;
        }
    }

    public struct SegmentLine3d
    {
        public Point3d StartPoint;
        public Point3d EndPoint;

        public SegmentLine3d(Point3d sp, Point3d ep)
        {
            StartPoint = sp;
            EndPoint = ep;
        }
        public Vector3d Vector()
        {
            return EndPoint - StartPoint;
        }
    }
}
