/*
 * Full circle given by center and radius that implements Linear2d. Line and circle intersections
 * are computed analytically and return null when there are none, while arc and segment cases are
 * handed to Arc2d and SegmentLine2d. CreatorCircle finds the circle through three points where two
 * perpendicular bisectors meet.
 */
using System;

namespace Grand
{
    /// <summary>
    /// 2维圆
    /// </summary>
    public struct Circle2d : Linear2d
    {
        public Point2d Circle;
        public double Radius;


        /// <summary>
        /// 圆构造函数
        /// </summary>
        /// <param name="pt">输入圆心坐标</param>
        /// <param name="r">输入圆半径</param>
        public Circle2d(Point2d pt, double r)
        {
            Circle = pt;
            Radius = r;
        }

        public static Circle2d? CreatorCircle(Point2d p1, Point2d p2, Point2d p3)
        {
            Vector2d v1 = p2 - p1;
            Vector2d v2 = p3 - p2;
            // The perpendicular bisectors of p1p2 and p2p3 meet at the center; collinear points
            // make them parallel, and null is returned.
            Line2d l1 = new Line2d(p1 + v1 * 0.5, v1.Rotate90());
            Line2d l2 = new Line2d(p2 + v2 * 0.5, v2.Rotate90());
            if (!l1.isIntersect(l2))
                return null;
            var p = l1.IntersectPoint(l2);
            // The radius is the distance from the found center to p1.
            return new Circle2d(p, (p1 - p).Length());
        }

        #region
        public bool isParallel(Linear2d L, double tol)
        {
            //圆不存在平行问题
            return false;
        }

        public Point2d[] IntersectPoint(Line2d L)
        {
            //理论上说圆 与 直线最多有两个点

            Vector2d v = L.Vector.Rotate90();
            // dist is the signed offset of the line from the center along v; it equals the true
            // distance only when L.Vector has unit length.
            double dist = v * (L.Point - Circle);

            double adist = Math.Abs(dist);
            if (adist > Radius)
            {
                return null;
            }

            Point2d pt1;

            // A line through the center meets the circle at ±Radius along its own direction.
            if (adist == 0)
            {
                Point2d[] pts = new Point2d[2];
                pts[0] = Circle - L.Vector * Radius;
                pts[1] = Circle + L.Vector * Radius;
                return pts;
            }

            // pt1 is the foot of the perpendicular dropped from the center onto the line.
            pt1 = Circle + v * dist;

            // Only exact equality counts as tangency and gives one point; a distance just under
            // Radius gives two close points.
            if (adist == Radius)
            {
                Point2d[] pts = new Point2d[1];
                pts[0] = pt1;
                return pts;
            }

            // Half-chord length by Pythagoras; for example, Radius 5 at distance 3 puts the points
            // 4 either side of pt1.
            adist = Math.Sqrt(Radius * Radius - dist * dist);

            Point2d[] pts2 = new Point2d[2];
            pts2[0] = pt1 - L.Vector * adist;
            pts2[1] = pt1 + L.Vector * adist;
            return pts2;
        }

        public Point2d[] IntersectPoint(Linear2d L)
        {
            if (L is Circle2d)
            {
                Circle2d C = (Circle2d)L;

                //先求圆心距
                var vec = C.Circle - Circle;
                double dist = vec.Length();
                // Concentric circles, with centers within 1e-14, fall through to null, including
                // identical circles.
                if (dist > 1e-14)
                {
                    //相离或内含
                    if ((dist > C.Radius + Radius) || (dist < Math.Abs(C.Radius - Radius)))
                    {
                        return null;
                    }
                    //外切或内切
                    else if (Math.Abs(dist - C.Radius - Radius) < 1e-14
                        || Math.Abs(dist - Math.Abs(C.Radius - Radius)) < 1e-14)
                    //存在一个交点
                    {
                        // At tangency within 1e-14, the point lies on the center line at Radius
                        // from this center. It is on the far side when the other circle is larger
                        // and encloses this one.
                        var pt = (C.Radius > Radius && Math.Abs(dist - (C.Radius - Radius)) < 1e-14)
                            ? Circle - vec / dist * Radius : Circle + vec / dist * Radius;
                        Point2d[] pts = new Point2d[1];
                        pts[0] = pt;
                        return pts;
                    }
                    //两个交点
                    else
                    {
                        double r2 = Radius * Radius;
                        // cn places the foot of the common chord along vec, with |v1| = (d² + r² −
                        // R²)/(2d), and ds1 is the half-chord. For example, r = R = 5 and d = 6
                        // give |v1| = 3 and ds1 = 4.
                        double cn = ((r2 - C.Radius * C.Radius) / (dist * dist) + 1) / 2;

                        var v1 = vec * cn;
                        double dist2 = v1.Length();

                        double ds1 = Math.Sqrt(r2 - dist2 * dist2);
                        //计算二交点
                        var v2 = vec / dist;
                        v2 = v2.Rotate90() * ds1;

                        var pts = new Point2d[2];
                        // The two points are v1 minus and plus the half-chord turned perpendicular
                        // to vec.
                        pts[0] = Circle + (v1 - v2);
                        pts[1] = Circle + (v2 + v1);

                        return pts;
                    }

                }

                return null;
            }
            else if (L is Arc2d)
            {
                Arc2d arc = (Arc2d)L;

                // Arcs and segments compute the intersection themselves, with this circle as the
                // argument.
                return arc.IntersectPoint(this);
            }
            else if (L is SegmentLine2d)
            {
                SegmentLine2d line = (SegmentLine2d)L;

                return line.IntersectPoint(this);
            }

            return null;
        }


        /// <summary>
        /// 圆线长
        /// </summary>
        public double Length()
        {
            return Math.PI * Radius * 2;
        }
        #endregion

        public Point2d DistLatelyPoint(Point2d pt)
        {
            // The nearest point lies on the line through pt and the center; of the two crossings,
            // the one nearer pt is returned.
            Line2d line = new Line2d(pt, Circle);
            Point2d p1;
            Point2d[] pts = this.IntersectPoint(line);
            if (pts.Length == 1)
            {
                p1 = pts[0];
            }
            else
            {
                var vec1 = pt - pts[0];
                var vec2 = pt - pts[1];
                if (vec1.LengthSqrd() > vec2.LengthSqrd())
                {
                    p1 = pts[1];
                }
                else
                {
                    p1 = pts[0];
                }
            }
            return p1;
        }

        #region 修改内容
        public Point2d[] Subdivision(uint len)
        {
            return null;

        }
        #endregion
    }
}
