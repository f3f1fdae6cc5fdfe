/*
 * Every stroke the base class draws arrives at Segment, either directly or through the polyline,
 * circle and arc overrides, and Segment turns it into world coordinates before offering candidates
 * to Offer. Offer keeps a single best candidate, ranked first by kind and then by distance to the
 * mouse. The segments list holds every earlier stroke, so each new stroke is intersected with all
 * strokes drawn before it. Circles and arcs are cut into chords inside Curve, which raises the
 * curve flag so that chord ends and chord midpoints are not offered. The true ends of an arc are
 * offered separately afterwards.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grand;

namespace Snow
{
    /// <summary>
    /// Snap finder: the strokes drawn into it that touch the pick box offer their end points,
    /// midpoints, intersections with each other, the foot of the perpendicular from the start
    /// point and the point nearest the mouse, each only where it lies inside the box. An end point
    /// wins and is put in catchPoint, which ends the scan; otherwise the best kind, then the
    /// nearest to the mouse, is kept. Text and fills offer nothing.
    /// </summary>
    internal class GeometryCatch : GeometryPick
    {
        /// <summary>
        /// Set on every rank-0 win, so a nearer end point replaces an earlier one; getCatchPoint
        /// returns it ahead of best.
        /// </summary>
        internal CatchPoint catchPoint;
        private CatchPoint best;
        /// <summary>
        /// Starting at int.MaxValue lets the first in-box offer of any rank win; the initial
        /// bestDist of 0 is never compared, because no rank can equal int.MaxValue.
        /// </summary>
        private int bestRank = int.MaxValue;
        private double bestDist;
        private readonly Point3d mouse;
        private readonly Point3d? start;
        /// <summary>
        /// World-space strokes seen so far; each new stroke is tested against every one of them.
        /// </summary>
        private readonly List<Point3d[]> segments = new List<Point3d[]>();
        /// <summary>
        /// True only while the chords of a circle or arc are being walked.
        /// </summary>
        private bool curve;

        internal GeometryCatch(Context g, Dictionary<string, DimType> d, int w, int h, Bounds box, Point3d mouse, Point3d? start)
            : base(g, d, w, h, false, box)
        {
            this.mouse = mouse;
            this.start = start;
        }

        /// <summary>
        /// Null when no offer fell inside the box.
        /// </summary>
        internal CatchPoint getCatchPoint()
        {
            return catchPoint ?? best;
        }

        /// <summary>Screen point of a point already in world coordinates.</summary>
        private Point Screen(Point3d p)
        {
            // A projected X of -1 maps to pixel 0 and +1 to V_Width, while Y is flipped; for
            // example, with V_Width 800, X = 0.5 gives (800 + 400) * 0.5 = 600.
            Point3d pts = projMatrax * (modelMatrax * p);
            return new Point((int)((V_Width + pts.X * V_Width) * 0.5), (int)((V_Height - pts.Y * V_Height) * 0.5));
        }

        /// <summary>Ranks: 0 end point, 1 midpoint, 2 intersection, 3 perpendicular, 4 nearest.</summary>
        private void Offer(Point3d p, int rank)
        {
            // A point outside the box is dropped before ranking, so it can never displace a
            // candidate inside the box.
            if (!Utility.Contain(SP, EP, Screen(p))) return;
            double d = (p - mouse).Length();
            // A lower rank wins outright, and within one rank only a strictly nearer point wins;
            // for example, a held end point at distance 5 beats an intersection at distance 1.
            if (rank > bestRank || (rank == bestRank && d >= bestDist)) return;
            bestRank = rank;
            bestDist = d;
            switch (rank)
            {
                case 0: best = new CatchPoint(p); break;
                case 1: best = new MidPoint(p); break;
                case 2: best = new IntersectionPoint(p); break;
                case 3: best = new VerticalPoint(p); break;
                default: best = new LatelyPoint(p); break;
            }
            if (rank == 0) catchPoint = best;
        }

        /// <summary>One stroke in local coordinates.</summary>
        private void Segment(Point3d a, Point3d b)
        {
            // A stroke for which LINE returns 0 offers nothing and is not stored for later
            // intersections.
            if (LINE(FormPoint(a), FormPoint(b)) == 0) return;
            // The conversion puts candidates, stored segments, mouse and start in one frame.
            a = worldMatrax * a;
            b = worldMatrax * b;
            if (!curve)
            {
                Offer(a, 0);
                Offer(b, 0);
                Offer(new Point3d((a.X + b.X) / 2, (a.Y + b.Y) / 2, (a.Z + b.Z) / 2), 1);
            }
            // Only X and Y enter the intersection, perpendicular and nearest tests; Z is taken
            // from a.
            double dx = b.X - a.X, dy = b.Y - a.Y, len2 = dx * dx + dy * dy;
            foreach (var s in segments)
            {
                // den is the 2D cross product of the two directions; parallel or collinear pairs
                // are skipped.
                double ex = s[1].X - s[0].X, ey = s[1].Y - s[0].Y, den = dx * ey - dy * ex;
                if (Math.Abs(den) < 1e-12) continue;
                // t runs along the new stroke and u along the stored one; for a=(0,0), b=(2,0)
                // against (1,-1)-(1,1), den=4 and t=u=0.5, which gives (1,0).
                double t = ((s[0].X - a.X) * ey - (s[0].Y - a.Y) * ex) / den;
                double u = ((s[0].X - a.X) * dy - (s[0].Y - a.Y) * dx) / den;
                if (t >= 0 && t <= 1 && u >= 0 && u <= 1)
                    Offer(new Point3d(a.X + t * dx, a.Y + t * dy, a.Z), 2);
            }
            // The stroke is stored after the loop, so it is never tested against itself.
            segments.Add(new[] { a, b });
            // A stroke with zero XY length has no direction, and the divisions below would be by
            // zero.
            if (len2 == 0) return;
            if (start.HasValue)
            {
                // This foot is not clamped: for a=(0,0), b=(10,0) and start=(4,3), t=0.4 gives
                // (4,0), but a t outside 0..1 offers nothing.
                double t = ((start.Value.X - a.X) * dx + (start.Value.Y - a.Y) * dy) / len2;
                if (t >= 0 && t <= 1) Offer(new Point3d(a.X + t * dx, a.Y + t * dy, a.Z), 3);
            }
            // This value is clamped, so a mouse at (12,1) on that stroke gives n=1, the point
            // (10,0).
            double n = Math.Max(0, Math.Min(1, ((mouse.X - a.X) * dx + (mouse.Y - a.Y) * dy) / len2));
            Offer(new Point3d(a.X + n * dx, a.Y + n * dy, a.Z), 4);
        }

        /// <summary>
        /// Chords walked here still offer intersections, perpendicular feet and nearest points, but
        /// no ends or midpoints.
        /// </summary>
        private void Curve(IList<Point2d> ps, bool close)
        {
            curve = true;
            DrawPolyline(ps, close);
            curve = false;
        }

        public override void DrawLine(Point3d sp, Point3d ep)
        {
            Segment(sp, ep);
        }

        public override void DrawPolyline(IList<Point2d> ps, bool close)
        {
            if (ps == null || ps.Count < 2) return;
            for (int i = 1; i < ps.Count; i++) Segment(ps[i - 1].To3d(), ps[i].To3d());
            if (close) Segment(ps[ps.Count - 1].To3d(), ps[0].To3d());
        }

        public override void DrawPolyline(IList<Point3d> ps, bool close)
        {
            if (ps == null || ps.Count < 2) return;
            for (int i = 1; i < ps.Count; i++) Segment(ps[i - 1], ps[i]);
            if (close) Segment(ps[ps.Count - 1], ps[0]);
        }

        public override void DrawCircle(Point3d pt, double r)
        {
            var ps = new List<Point2d>();
            // Only the vertex callback is used; it shifts each offset by the centre, and the
            // centre's Z is dropped.
            VGL.DrawCircle(r, SUBDIVIDE, m => { }, (x, y) => ps.Add(new Point2d(pt.X + x, pt.Y + y)), () => { });
            Curve(ps, true);
        }

        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            ArcEnds(Arc2d.AnalysisArc(circle.To2d(), r, startangle, endangle, SUBDIVIDE));
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
            // When no arc can be built, the two points are handled as a straight stroke with end
            // and midpoint offers.
            if (!Arc2d.CreatorArc(sp, ep, tu).HasValue) { DrawLine(sp, ep); return; }
            ArcEnds(Arc2d.AnalysisArc(sp, ep, tu, SUBDIVIDE));
        }

        private void ArcEnds(Point2d[] ps)
        {
            // The real ends are offered after the chords because the curve flag suppressed them
            // during Curve.
            if (ps == null || ps.Length < 2) return;
            Curve(ps, false);
            var a = worldMatrax * ps[0].To3d();
            var b = worldMatrax * ps[ps.Length - 1].To3d();
            Offer(a, 0);
            Offer(b, 0);
        }

        /// <summary>
        /// These are empty, so text and fills never reach Segment.
        /// </summary>
        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment) { }
        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment) { }
        public override void FillPolyline(IList<Point2d> ps) { }
        public override void FillPolyline(IList<Point2d> ps, int type, double zoom) { }
        public override void FillPolyline(IList<PolyPoint> ps, int type, double zoom) { }
    }
}
