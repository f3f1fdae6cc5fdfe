/*
 * Models an infinite 2D line as a point plus a direction and answers queries on it: where it
 * crosses another line or a circle, the nearest point on it, and which side of it a point lies on.
 * All constructors except the (vector, point) one normalize the direction. The projections in
 * IntersectCircle and LatelyPoint give true distances only when Vector has unit length.
 */
using System;

namespace Grand
{
    public struct Line2d
    {
        public Point2d Point;
        public Vector2d Vector;
        public Line2d(SegmentLine2d L)
        {
            Point = L.StartPoint;
            Vector = L.Vector().Normal();
        }
        public Line2d(Point2d sp, Point2d ep)
        {
            Point = sp;
            Vector = (ep - sp).Normal();
        }
        public Line2d(Point2d pt, Vector2d v)
        {

            Point = pt;
            Vector = v.Normal();
        }
        /// <summary>
        /// Stores v as given, without Normal.
        /// </summary>
        public Line2d(Vector2d v, Point2d pt)
        {

            Point = pt;
            Vector = v;
        }
        public bool isIntersect(Line2d L)
        {
            // Parallel exactly when IntersectPoint finds no crossing.
            return Vector % L.Vector != 0;
        }
        /// <summary>
        /// For parallel lines (w exactly zero) this returns the origin; Intersect below does the
        /// same work but returns null.
        /// </summary>
        public Point2d IntersectPoint(Line2d L)
        {
            double w = Vector % L.Vector;
            if (w == 0)
            {
                return new Point2d(0, 0);
            }
            // s is how many multiples of Vector the crossing lies from Point. Because the test is
            // for exactly zero, nearly parallel lines can produce a huge s.
            double s = ((L.Point - Point) % L.Vector) / w;
            Vector2d v = Vector * s;
            return Point + v;
        }
        public Point2d? Intersect(Line2d L)
        {
            double w = Vector % L.Vector;
            if (w == 0)
            {
                return null;
            }
            double s = ((L.Point - Point) % L.Vector) / w;
            Vector2d v = Vector * s;
            return Point + v;
        }
        /// <summary>
        /// 线和圆的交点
        /// </summary>
        /// <param name="op">圆心</param>
        /// <param name="r">半径</param>
        /// <returns></returns>
        public Point2d[] IntersectCircle(Point2d op, double r)
        {
            //计算圆心到交点距离
            Vector2d v = op - Point;
            // lp is the foot of the perpendicular from the centre, found by projecting op - Point
            // onto Vector, and l is the centre's distance from the line.
            double a = Vector * v;
            Vector2d dv = Vector * a;
            Point2d lp = Point + dv;
            double l = (lp - op).Length();

            // l > r is checked first, so a line just outside the circle returns null, while one up
            // to 0.01 inside returns only lp as a single tangent point.
            if (l > r)
            {
                return null;
            }
            if (Math.Abs(l - r) < 1e-2)
            {
                return new Point2d[] { lp };
            }
            double h = r * r;
            double d2 = l;
            // Half-chord by Pythagoras: Point (0,0), Vector (1,0), centre (0,3) and r 5 give lp
            // (0,0), l 3, dl = sqrt(25 - 9) = 4, and crossings (-4,0) and (4,0).
            double dl = Math.Sqrt(h - d2 * d2);//交点到点的距离
            Point2d[] ep = new Point2d[2];
            //计算两个交点
            Vector2d sv = Vector * dl;
            Point2d spt = lp - sv;//左边交点
            ep[0] = spt;
            Vector2d rv = Vector * dl;
            Point2d rpt = lp + rv;//右边交点
            ep[1] = rpt;
            return ep;
        }
        /// <summary>
        /// 获取线上最近点
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public Point2d LatelyPoint(Point2d pt)
        {
            Vector2d v = pt - Point;
            double angle = Vector * v;
            Vector2d vv = Vector * angle;
            return Point + vv;
        }
        /// <summary>
        /// Used only by Position; public and static, so a change affects every Line2d.
        /// </summary>
        public static double TOL = 1e-10;
        public int Position(Point2d pt)
        {
            Vector2d v = pt - Point;
            double a = Vector.Rotate90() * v;//点到线的距离
            if (Math.Abs(a) < TOL)
            {
                return 0;//点在线上
            }
            if (a > 0)
            {
                return 1;//点在直线的右边
            }
            return -1;//点在直线的左边;
        }
    }
}
