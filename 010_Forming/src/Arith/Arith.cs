using System;
using System.Collections.Generic;

// Double-precision geometry behind Arcf and Circlef. Box relations are those of Boundf.Intersect:
// 0 apart, 1 the curve wholly inside the box, 2 the curve touching or crossing the box edge.
namespace Arith
{
    public struct Point2d
    {
        public double X, Y;
        public Point2d(double x, double y) { X = x; Y = y; }
    }

    public struct Vector2d
    {
        public double X, Y;
        public Vector2d(double x, double y) { X = x; Y = y; }
    }

    public struct Bounds2d
    {
        public double X1, Y1, X2, Y2;
        public Bounds2d(double x1, double y1, double x2, double y2)
        {
            X1 = Math.Min(x1, x2); Y1 = Math.Min(y1, y2);
            X2 = Math.Max(x1, x2); Y2 = Math.Max(y1, y2);
        }
        internal bool Contains(Point2d p) { return p.X >= X1 && p.X <= X2 && p.Y >= Y1 && p.Y <= Y2; }
    }

    /// <summary>
    /// A circle as a curve (its disc is not part of it).
    /// </summary>
    public class Circle2d
    {
        public Point2d Center;
        public double Radius;
        public Circle2d(Point2d c, double r) { Center = c; Radius = r; }

        internal virtual bool Contains(Point2d p) { return true; }

        /// <summary>
        /// Points where the line through p along v meets the curve; null when none.
        /// </summary>
        public Point2d[] Intersection(Point2d p, Vector2d v)
        {
            return Cross(p, v, double.NegativeInfinity, double.PositiveInfinity);
        }

        /// <summary>
        /// Points p + t·v, t in [t0, t1], that lie on the curve; null when none.
        /// </summary>
        internal Point2d[] Cross(Point2d p, Vector2d v, double t0, double t1)
        {
            double a = v.X * v.X + v.Y * v.Y, dx = p.X - Center.X, dy = p.Y - Center.Y;
            double b = dx * v.X + dy * v.Y, c = dx * dx + dy * dy - Radius * Radius;
            double d = b * b - a * c;
            if (a == 0 || d < 0) return null;
            var list = new List<Point2d>();
            foreach (double t in d == 0 ? new[] { -b / a } : new[] { (-b - Math.Sqrt(d)) / a, (-b + Math.Sqrt(d)) / a })
            {
                var q = new Point2d(p.X + t * v.X, p.Y + t * v.Y);
                if (t >= t0 && t <= t1 && Contains(q)) list.Add(q);
            }
            return list.Count == 0 ? null : list.ToArray();
        }

        internal virtual Bounds2d Bounds()
        {
            return new Bounds2d(Center.X - Radius, Center.Y - Radius, Center.X + Radius, Center.Y + Radius);
        }

        /// <summary>
        /// 1 when the curve lies wholly in the box, 2 when it meets a box edge, else 0.
        /// </summary>
        public int Intersect(Bounds2d box)
        {
            var b = Bounds();
            if (b.X1 > box.X2 || b.X2 < box.X1 || b.Y1 > box.Y2 || b.Y2 < box.Y1) return 0;
            if (box.Contains(new Point2d(b.X1, b.Y1)) && box.Contains(new Point2d(b.X2, b.Y2))) return 1;
            double w = box.X2 - box.X1, h = box.Y2 - box.Y1;
            if (Cross(new Point2d(box.X1, box.Y1), new Vector2d(w, 0), 0, 1) != null
                || Cross(new Point2d(box.X1, box.Y2), new Vector2d(w, 0), 0, 1) != null
                || Cross(new Point2d(box.X1, box.Y1), new Vector2d(0, h), 0, 1) != null
                || Cross(new Point2d(box.X2, box.Y1), new Vector2d(0, h), 0, 1) != null)
                return 2;
            return 0;
        }
    }

    /// <summary>
    /// Arc swept counter-clockwise from SAngle to EAngle (radians).
    /// </summary>
    public class Arc2d : Circle2d
    {
        public double SAngle, EAngle;
        public Arc2d(Point2d c, double r, double sa, double ea) : base(c, r) { SAngle = sa; EAngle = ea; }

        static double Norm(double a)
        {
            a %= 2 * Math.PI;
            return a < 0 ? a + 2 * Math.PI : a;
        }

        bool ContainsAngle(double a)
        {
            double sweep = Norm(EAngle - SAngle);
            return Norm(a - SAngle) <= sweep + 1e-12 || Norm(a - SAngle) >= 2 * Math.PI - 1e-12;
        }

        internal override bool Contains(Point2d p)
        {
            return ContainsAngle(Math.Atan2(p.Y - Center.Y, p.X - Center.X));
        }

        Point2d At(double a) { return new Point2d(Center.X + Radius * Math.Cos(a), Center.Y + Radius * Math.Sin(a)); }

        /// <summary>
        /// Box of the end points and of the quadrant points the arc passes.
        /// </summary>
        internal override Bounds2d Bounds()
        {
            Point2d s = At(SAngle), e = At(EAngle);
            double x1 = Math.Min(s.X, e.X), y1 = Math.Min(s.Y, e.Y), x2 = Math.Max(s.X, e.X), y2 = Math.Max(s.Y, e.Y);
            for (int i = 0; i < 4; i++)
            {
                if (!ContainsAngle(i * Math.PI / 2)) continue;
                Point2d q = At(i * Math.PI / 2);
                x1 = Math.Min(x1, q.X); y1 = Math.Min(y1, q.Y); x2 = Math.Max(x2, q.X); y2 = Math.Max(y2, q.Y);
            }
            return new Bounds2d(x1, y1, x2, y2);
        }

        public Bounds2d GetBounds() { return Bounds(); }
    }
}
