/*
 * Represents a circular arc by center, radius and start and end angles. Every stored angle passes
 * through NormalizeAngle, and the arc runs from the start angle toward increasing angles until it
 * reaches the end angle. TotalAngle is the shared measure behind length, area, height, chord and
 * midpoint. Contain decides which angles belong to the arc, and it filters the full-circle
 * intersections that IntersectPoint borrows from Circle2d. CreatorArc builds an arc from two
 * points and a bulge, the static AnalysisArc overloads turn arcs into point lists, and Bounds
 * walks quadrant boundaries to find the arc's extreme points.
 */
using System;

namespace Grand
{
    public struct Arc2d : Linear2d
    {
        /// <summary>
        /// Center of the arc; GetPoint, StartPoint, EndPoint and the intersection code all measure
        /// from here.
        /// </summary>
        public Point2d Circle;
        /// <summary>
        /// Quadrant boundary angles 0, π/2, π, 3π/2 and 2π. GetBounds walks these because an arc's
        /// extreme x or y values can only lie at its ends or where it crosses one of them.
        /// </summary>
        static double[] ANGLES_1 = { 0, Math.PI / 2, Math.PI, 3 * (Math.PI / 2), 2 * Math.PI };


        public Arc2d(Point2d pt, double sa, double ea, double r)
        {
            Circle = pt;
            // A struct constructor must assign every field before a property setter can run on
            // this, so both backing fields are zeroed here before the StartAngle and EndAngle
            // setters store the real, normalized values.
            mStartAngle = mEndAngle = 0;
            Radius = r;
            StartAngle = sa;
            EndAngle = ea;
        }

        public double StartAngle
        {
            get
            {
                return mStartAngle;
            }
            set
            {
                // The setter stores the angle mapped into [0, 2π], so assigning 5π reads back π
                // and −π/2 reads back 3π/2.
                mStartAngle = NormalizeAngle(value);
            }
        }
        public double EndAngle
        {
            get
            {
                return mEndAngle;
            }
            set
            {
                mEndAngle = NormalizeAngle(value);
            }
        }
        /// <summary>
        /// Radius is a plain field with no check; every derived measure scales with it.
        /// </summary>
        public double Radius;

        double mStartAngle;
        double mEndAngle;

        public Point2d GetPoint(double angle)
        {
            // Gives the point on the full circle at the given angle in radians, without checking
            // whether that angle lies inside the arc.
            return new Point2d(Circle.X + Radius * Math.Cos(angle), Circle.Y + Radius * Math.Sin(angle));
        }

        /// <summary>
        /// 圆弧创建器
        /// </summary>
        /// <param name="sp"></param> 始点
        /// <param name="ep"></param> 终点
        /// <param name="bulge"></param> 夹角
        /// <returns></returns>
        public static Arc2d? CreatorArc(Point2d sp, Point2d ep, double bulge)
        {
            // Coincident endpoints, or a bulge within 1e-10 of zero, give no arc, so null is
            // returned.
            if (sp == ep || Math.Abs(bulge) < 1e-10)
                return null;
            // Swapping the endpoints turns a negative bulge into the same arc traversed from the
            // other end, so the rest of the method only handles a positive bulge.
            if (bulge < 0)//保证bulge>0
            {
                var t = sp;
                sp = ep; ep = t;
                bulge = -bulge;
            }

            // Half of the chord vector; the offset from sp to the center is built from it, the
            // bulge and the rotated vectors below.
            var half = (ep - sp) * 0.5;
            var rise = half.Rotate90() * bulge;
            var peak = rise.R();
            var mid = (half + peak) * 0.5;
            var toCenter = mid.Rotate90() / bulge;
            var offset = mid + toCenter;
            // The radius is the length of that offset; a NaN here means the construction failed,
            // and null is returned.
            var radius = offset.Length();
            if (double.IsNaN(radius))
                return null;

            var center = sp + offset;
            // Both end angles are read back from the found center, so the arc's span is fixed by
            // where sp and ep lie after the earlier swap.
            return new Arc2d(center, (sp - center).Angle(), (ep - center).Angle(), radius);
        }
    

        #region
        public bool isParallel(Linear2d L, double tol)
        {
            return false;
        }

        /// <summary>
        /// Intersects the underlying full circle with the line, then keeps only the points whose
        /// direction from the center lies inside the arc. Returns null rather than an empty array
        /// when no point remains.
        /// </summary>
        public Point2d[] IntersectPoint(Line2d L)
        {
            Circle2d C = new Circle2d(Circle, Radius);
            var pts = C.IntersectPoint(L);
            if (pts == null) return null;

            if (pts.Length == 1)
            {
                if (this.Contain(pts[0]))
                    return pts;
            }
            else if (pts.Length == 2)
            {
                bool c1 = this.Contain(pts[0]);
                bool c2 = this.Contain(pts[1]);
                if (c1 && c2)
                    return pts;
                else if (c1)
                    return new Point2d[1] { pts[0] };
                else if (c2)
                    return new Point2d[1] { pts[1] };
            }
            return null;
        }
        public Point2d[] IntersectPoint(Linear2d L)
        {
            // Arc against arc: the two full circles are intersected, and a point is kept only if
            // both arcs contain its angle.
            if (L is Arc2d)
            {
                Arc2d arc = (Arc2d)L;
                //<><><><><><><>此处对求交点进行了简化
                Circle2d C1 = new Circle2d(Circle, Radius);
                Circle2d C2 = new Circle2d(arc.Circle, arc.Radius);
                var pts = C1.IntersectPoint(C2);
                if (pts == null) return null;

                // Circle2d gives either one point at tangency or two, so the else branch is the
                // two-point case.
                if (pts.Length == 1)
                {
                    if (this.Contain(pts[0]) && arc.Contain(pts[0]))
                        return pts;
                }
                else
                {
                    bool c1 = this.Contain(pts[0]) && arc.Contain(pts[0]);
                    bool c2 = this.Contain(pts[1]) && arc.Contain(pts[1]);
                    if (c1 && c2)
                        return pts;
                    if (c1) return new Point2d[1] { pts[0] };
                    if (c2) return new Point2d[1] { pts[1] };
                }
                return null;
            }
            else if (L is Circle2d)
            {
                Circle2d C1 = new Circle2d(Circle, Radius);
                Circle2d C2 = (Circle2d)L;
                var pts = C1.IntersectPoint(C2);
                if (pts == null) return null;

                if (pts.Length == 1)
                    return this.Contain(pts[0]) ? pts : null;

                bool c1 = this.Contain(pts[0]);
                bool c2 = this.Contain(pts[1]);
                if (c1 && c2) return pts;
                if (c1) return new Point2d[1] { pts[0] };
                if (c2) return new Point2d[1] { pts[1] };
                return null;
            }
            else if (L is SegmentLine2d)
            {
                // Segments are handed to SegmentLine2d, which intersects itself with this arc.
                SegmentLine2d line = (SegmentLine2d)L;
                return line.IntersectPoint(this);
            }
            return null;
            #endregion
        }

        /// <summary>
        /// 弧线长
        /// </summary>
        public double Length()
        {
            // For example, radius 2 and TotalAngle π/2 give π. Equal start and end angles give
            // TotalAngle 0, and so length 0.
            return Radius * TotalAngle;
        }

        /// <summary>
        /// 获取弧线形成的封闭面积
        /// </summary>
        /// <returns></returns>
        public double Area()
        {
            // Sector area θr²/2 minus the triangle between the center and the chord,
            // r·sin(θ/2)·r·cos(θ/2). Above π the cosine is negative, so the triangle is added
            // instead. For r = 1 and θ = π/2 this gives 0.785 − 0.5 ≈ 0.285.
            double z = TotalAngle * Radius * Radius * 0.5;
            double num = TotalAngle;
            // At exactly π the triangle term vanishes, so the sector area is returned directly.
            if (num == Math.PI)
            {
                return z;
            }
            num /= 2;
            double value = Radius * Math.Cos(num);
            double num2 = Math.Sqrt(Radius * Radius - value * value);
            z = z - num2 * value;
            return z;
        }
        /// <summary>
        /// 弧高
        /// </summary>
        /// <returns></returns>
        public double Height()
        {
            // The sagitta is r − r·cos(θ/2). For r = 1 and θ = π/2 it is about 0.293, and arcs
            // over π give more than r.
            double in2 = TotalAngle * 0.5;
            double value = Radius * Math.Cos(in2);
            return Radius - value;
        }

        /// <summary>
        /// 弦长
        /// </summary>
        /// <returns></returns>
        public double ChordLength()
        {
            // The chord is 2·sqrt(r² − (r·cos(θ/2))²), which equals 2r·|sin(θ/2)|; r = 1 and θ =
            // π/2 give about 1.414.
            double in2 = TotalAngle * 0.5;
            double value = Radius * Math.Cos(in2);
            double value2 = Math.Sqrt(Radius * Radius - value * value);

            return value2 * 2;
        }

        public Point2d DistLatelyPoint(Point2d pt)
        {
            // The circle's nearest and farthest points to pt lie on the line through pt and the
            // center, so the crossings inside the arc are tried first. The arc's end points cover
            // the case where those crossings fall outside the span.
            Line2d line = new Line2d(pt, Circle);
            Point2d[] pts = this.IntersectPoint(line);
            if (pts != null && pts.Length > 0)
            {
                if (pts.Length == 1)
                {
                    // With one candidate, an end point wins only when it is strictly nearer than
                    // the candidate; the start point is preferred when the two ends tie.
                    var d0 = (pt - pts[0]).LengthSqrd();
                    var ds = (pt - StartPoint).LengthSqrd();
                    var de = (pt - EndPoint).LengthSqrd();
                    if (ds < d0 && ds <= de)
                        return StartPoint;
                    if (de < d0)
                        return EndPoint;
                    return pts[0];
                }
                else
                {
                    // With two candidates the nearer one is returned, and the end points are not
                    // compared in this branch.
                    var vec1 = pt - pts[0];
                    var vec2 = pt - pts[1];
                    if (vec1.LengthSqrd() > vec2.LengthSqrd())
                    {
                        return pts[1];
                    }
                    else
                    {
                        return pts[0];
                    }
                }
            }
            else
            {
                // With no candidate inside the arc, the nearer end point is returned, or the start
                // point on a tie.
                var p1 = StartPoint;
                var p2 = EndPoint;
                var vec1 = pt - p1;
                var vec2 = pt - p2;
                if (vec1.LengthSqrd() > vec2.LengthSqrd())
                {
                    return p2;
                }
                else
                {
                    return p1;
                }
            }
        }
        #region
        /// <summary>
        /// 起点
        /// </summary>
        public Point2d StartPoint
        {
            get
            {
                Vector2d vec = new Vector2d(Math.Cos(StartAngle), Math.Sin(StartAngle));
                Vector2d tmp = vec * Radius;//新建变量防止出现计算精度错误
                return Circle + tmp;
            }
            set
            {
                // Only the direction from the center is kept. The angle changes but Radius and
                // Circle do not, so a point off the circle is projected onto it along that
                // direction.
                Vector2d vec = value - Circle;
                StartAngle = vec.Angle();
            }
        }
        /// <summary>
        /// 终点
        /// </summary>
        public Point2d EndPoint
        {
            get
            {
                Vector2d vec = new Vector2d(Math.Cos(EndAngle), Math.Sin(EndAngle));
                Vector2d tmp = vec * Radius;//新建变量防止出现计算精度错误
                return Circle + tmp;
            }
            set
            {
                Vector2d vec = value - Circle;
                EndAngle = vec.Angle();
            }
        }
        /// <summary>
        /// 起点中点
        /// </summary>
        public Point2d MidPoint
        {
            get
            {
                // The start direction is rotated by half of TotalAngle with the standard rotation
                // formula, giving the point halfway along the arc. For start 0 and end π this is
                // the point at π/2.
                double in1 = InAngle() * 0.5;
                Vector2d vec = new Vector2d(Math.Cos(StartAngle), Math.Sin(StartAngle));
                double cos = Math.Cos(in1);
                double sin = Math.Sin(in1);
                double x = vec.X * cos - vec.Y * sin;
                double y = vec.X * sin + vec.Y * cos;
                Vector2d vec1 = new Vector2d(x, y);
                Vector2d tmp = vec1 * Radius;
                return Circle + tmp;
            }
        }
        /// <summary>
        /// 从this.Start 逆时针 方向到 this.End 的弧线角度
        /// </summary>
        /// <returns></returns>
        public double InAngle()
        {
            return TotalAngle;
        }
        public double TotalAngle
        {
            get
            {
                // Full turns are added to the end angle until it is not below the start, then the
                // start is subtracted, so the result lies in [0, 2π]. For example, start 3π/2 and
                // end π/2 give 5π/2 − 3π/2 = π.
                double totalAngle = mEndAngle;
                while (totalAngle < mStartAngle)
                {
                    totalAngle += 2 * Math.PI;
                }

                totalAngle -= mStartAngle;

                return totalAngle;
            }
        }
        /// <summary>
        /// 判断角度是否在圆弧范围内
        /// </summary>
        /// <param name="angle"></param>
        /// <returns></returns>
        public bool Contain(double angle)
        {
            double sa = StartAngle;
            double ea = EndAngle;
            // Equal start and end angles count as a full circle here, so every angle is contained.
            if (sa == ea)
            {
                return true;
            }
            angle = NormalizeAngle(angle);
            // sa > ea means the arc wraps past angle 0, so it is the union of [0, ea] and [sa,
            // 2π], with inclusive bounds. For example, sa = 3π/2 and ea = π/2 contain 0.1 but not
            // π.
            if (sa > ea)
            {
                if (angle >= 0 && angle <= ea)
                {
                    return true;
                }
                else if (angle >= sa && angle <= 2 * Math.PI)
                {
                    return true;
                }

            }
            else
            {
                if (angle >= sa && angle <= ea)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// 按精度判断角度是否在圆弧范围内
        /// </summary>
        /// <param name="angle"></param>
        /// <param name="precision"></param>
        /// <returns></returns>
        public bool Contain(double angle, double precision)
        {
            double sa = StartAngle;
            double ea = EndAngle;
            if (sa == ea)
            {
                return true;
            }
            angle = NormalizeAngle(angle);
            if (sa > ea)
            {
                // These are the same tests as Contain(double), with each end of the span widened
                // by precision.
                if (angle >= 0 && angle <= ea + precision)
                {
                    return true;
                }
                else if (angle >= sa - precision && angle <= 2 * Math.PI)
                {
                    return true;
                }

            }
            else
            {
                if (angle >= sa - precision && angle <= ea + precision)
                {
                    return true;
                }
            }
            return false;
        }

        public bool Contain(Point2d pt)
        {
            // Only the direction from the center is tested and the distance is ignored, so any
            // point along a contained direction counts. Atan2 yields (−π, π], which
            // Contain(double) normalizes.
            Vector2d vec = pt - Circle;
            double angle = Math.Atan2(vec.Y, vec.X);
            return Contain(angle);
        }
        public bool ClipPoint(Point2d pt)

        {
            return false;

        }

        public Point2d[] Subdivision(uint len)
        {
            return null;
        }
        private static Bound2d GetBounds(Point2d cpt, double r,  double sa, double ea)
        {
            // Starts from the empty Infinity box, so the first Merge gives it real corners. The
            // span must satisfy 0 ≤ sa ≤ ea ≤ 2π, which is why Bounds splits wrapping arcs before
            // calling this.
            Bound2d b = Bound2d.Infinity;

            Point2d p1 = cpt + new Vector2d(sa) * r;
            // vec starts on the Y axis, matching ANGLES_1[1] = π/2, and is turned by Rotate90 at
            // the end of every pass to follow the next boundary.
            var vec = Vector2d.YAxis;

            for (int i = 1; i < ANGLES_1.Length; ++i)
            {
                // Each boundary past sa closes one piece of the arc. p2 is the extreme point on
                // that axis, or the end point if ea comes first, and the box of p1 and p2 is
                // merged. For sa = π/4 and ea = 3π/4, the start-to-top box is merged, then the
                // top-to-end box, and the loop stops at π.
                if (sa < ANGLES_1[i])
                {
                    Point2d p2 = cpt + vec * r;
                    if (ea < ANGLES_1[i]) p2 = cpt + (new Vector2d(ea)) * r;


                    b.Merge(new Bound2d(p1, p2));
                    p1 = p2;

                    if (ea <= ANGLES_1[i]) break;
                }

                vec = vec.Rotate90();
            }


            return b;
        }
        public Bound2d Bounds()
        {
            double sa = NormalizeAngle(StartAngle);
            double ea = NormalizeAngle(EndAngle);

            // Wrapping arcs are split at angle 0 so that each GetBounds call sees sa ≤ ea.
            if (sa > ea)
            {
                //分2段循环

                //1.[0, ea]
                Bound2d b = Arc2d.GetBounds(this.Circle, Radius, 0, ea);
                //2.[sa, 2π]
                b.Merge(Arc2d.GetBounds(this.Circle, Radius, sa, 2 * Math.PI));

                return b;
            }
            else
            {
                return Arc2d.GetBounds(this.Circle, Radius, sa, ea);
            }
        }

		public static double NormalizeAngle(double angle)
		{
			// Whole turns are removed; values already in range, including 2π itself, are returned
			// unchanged. For example, −π/2 gives 3π/2 and 5π gives π.
			double PI2 = 2 * Math.PI;

			double ang = angle;
			if (ang < 0)
			{
				ang = ang - PI2 * Math.Floor(ang / PI2);
			}
			else if (ang > PI2)
			{
				ang = ang - PI2 * Math.Floor(ang / PI2);
			}
			return ang;
		}

        /// <summary>
        /// 圆弧分析
        /// </summary>
        /// <param name="spt">起始点</param>
        /// <param name="ept">终点</param>
        /// <param name="bulge"></param>
        /// <param name="pointCount"></param>
        /// <returns></returns>
        public static Point2d[] AnalysisArc(Point2d spt, Point2d ept,
            double bulge, uint pointCount)
        {
            // Points are made by repeated halving, so the minimum is start, middle and end.
            if (pointCount < 3)
                pointCount = 3;

            //便于线段间查找
            int n = (int)pointCount - 1;
            int p = 0;

            // p becomes floor(log2(pointCount − 1)), the number of halving levels. The output
            // holds at most 2^p + 1 points, so pointCount 9 and pointCount 10 both give 9.
            while (n > 1)
            {
                ++p;
                n >>= 1;
            }

            int c = 3;
            var bulges = new double[p];

            bulges[0] = bulge;

            n = 1;
            for (; n < p; ++n)
            {
                // Each level's bulge is the bulge of half the previous arc. Since a bulge is the
                // tangent of a quarter of the included angle, the half-angle identity tan(x/2) =
                // (sqrt(1 + tan²x) − 1)/tan x applies.
                bulge = (Math.Sqrt(bulge * bulge + 1) - 1) / bulge;

                // Once the bulge becomes tiny or NaN, further subdivision stops and p is cut to
                // the levels reached.
                if (Math.Abs(bulge) < 0.017
                    || double.IsNaN(bulge))
                {
                    p = n + 1;
                    break;
                }

                // c tracks the point count; each level adds one point between every neighboring
                // pair, giving 3, 5, 9, 17 and so on.
                c += (c - 1);

                bulges[n] = bulge;
            }

            //二分插值拟合
            var spts = new Point2d[c];

            c = c - 1;
            spts[0] = spt;
            spts[c] = ept;

            // step is the gap to the known neighbors of the points filled at the current level.
            // nextStep is the stride between those new points, equal to the previous level's step.
            int step = c >> 1;
            int nextStep = step;
            n = 0;

            for (; n < p; ++n)
            {
                int i = step;
                while (i < c)
                {
                    // Each new point is the chord midpoint between spts[i − step] and spts[i +
                    // step], pushed sideways by the half-chord rotated −90° and scaled by that
                    // level's bulge. For example, (0,0) to (2,0) with bulge 1 gives (1, −1).
                    var v = (spts[i + step] - spts[i - step]) * 0.5;

                    spts[i] = new Point2d(
                        spts[i - step].X + v.X + v.Y * bulges[n],
                        spts[i - step].Y + v.Y - v.X * bulges[n]);

                    i += nextStep;
                }


                nextStep = step;
                // Halving step gives the next level's gap, while nextStep keeps the old step so
                // the next pass visits only the new midpoints.
                step = step >> 1;
            }

            return spts;
        }

        /// <summary>
        /// 圆分析
        /// </summary>
        /// <param name="pt"></param>
        /// <param name="r"></param>
        /// <param name="sa"></param>
        /// <param name="ea"></param>
        /// <param name="pointCount"></param>
        /// <returns></returns>
        public static Point2d[] AnalysisArc(Point2d pt, double r,
            double sa, double ea, uint pointCount)
        {
            // The number of segments is pointCount scaled by the arc's share of a full turn, at
            // least 1, and one more point than segments is returned. For example, pointCount 36 on
            // a quarter arc gives 9 segments and 10 points spaced 10° apart.
            Arc2d arc = new Arc2d(pt, sa, ea, r);
            double totalAngle = arc.TotalAngle;
            double c = totalAngle / (2 * Math.PI);
            int n = (int)(pointCount * c);

            if (n < 1) n = 1;
            double nAngle = totalAngle / n;

            n += 1;
            Point2d[] pts = new Point2d[n];
            for (int i = 0; i < n; ++i)
            {
                // Points step from the sa passed in, not from the normalized start angle; the span
                // covered is still TotalAngle.
                pts[i] = pt + new Vector2d(sa) * r;
                sa += nAngle;
            }

            return pts;
        }

        public int Intersect(Bound2d box)
        {

            // The square around the full circle is tested first. No positive-area overlap with box
            // gives 0, and a square wholly inside box gives 1 without computing the arc's own
            // Bounds.
            Bound2d b = new Bound2d(
                new Point2d(Circle.X - Radius, Circle.Y - Radius),
            new Point2d(Circle.X + Radius, Circle.Y + Radius) );

            if (!box.IsUnion(b))
                return 0;

            if (b.X1 >= box.X1 && b.X2 <= box.X2 && b.Y1 >= box.Y1 && b.Y2 <= box.Y2)
                return 1;

            b = this.Bounds();

            if (!box.IsUnion(b))
                return 0;

            int flag = 0;

            return flag;
        }
        #endregion

    }
}
