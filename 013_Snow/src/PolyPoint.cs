/*
 * Computes areas of closed outlines whose segments may be straight or circular arcs, and subtracts
 * one such outline from others. Each vertex is a PolyPoint whose C value describes the segment
 * leaving it. Difference turns both outlines into circular rings of EDGE objects, splits edges
 * where the two rings cross (Delivery), marks each piece by whether it lies inside the other ring
 * (SetSign via Contain), gathers A's outside pieces and B's remaining pieces as open runs
 * (OutEdge), and stitches those runs end to end with HeBing. Each ring's edges share one EReturn
 * that counts splits and inside pieces, and the steps must run in this order because each reads
 * what the previous one left in the rings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;

namespace Snow
{
    public struct PolyPoint
    {
        public double X;
        public double Y;
        /// <summary>
        /// Arc value of the segment from this point to the next: zero means straight; otherwise
        /// GetArea and EDGE.Create pass it to Arc2d.CreatorArc, a negative value makes the edge
        /// reversed (isF), and OutEdge writes it back as the tangent of a quarter of the arc's
        /// total angle.
        /// </summary>
        public double C;

        public PolyPoint(Point2d pt, double crown)
        {
            X = pt.X;
            Y = pt.Y;
            C = crown;
        }

        public PolyPoint(Point2d pt)
        {
            X = pt.X;
            Y = pt.Y;
            C = 0;
        }

        public PolyPoint(double x, double y, double crown)
        {
            X = x;
            Y = y;
            C = crown;
        }

        public PolyPoint(double x, double y)
        {
            X = x;
            Y = y;
            C = 0;
        }

        /// <summary>
        /// Returns the same point as To2d; C is dropped.
        /// </summary>
        public Point2d Point()
        {
            return new Point2d(X, Y);
        }

        public Point2d To2d()
        {
            return new Point2d(X, Y);
        }

        /// <summary>
        /// Places the point at height zero; C is dropped.
        /// </summary>
        public Point3d To3d()
        {
            return new Point3d(X, Y, 0);
        }

        public override string ToString()
        {
            return string.Format("{0}, {1}, {2}", X, Y, C);
        }

        /// <summary>
        /// Vector from p2 to p1 in the plane; the C values play no part.
        /// </summary>
        public static Vector2d operator -(PolyPoint p1, PolyPoint p2)
        {
            return new Vector2d(p1.X - p2.X, p1.Y - p2.Y);
        }

        /// <summary>
        /// Signed area of the closed outline, arcs included: straight segments add a shoelace term
        /// and arc segments add the shoelace sum of a chord approximation. Fewer than two points
        /// give 0. For the square (0,0),(1,0),(1,1),(0,1) the terms are 0, 0, −2, 0, so s is −2 and
        /// the result is 1; the same square listed clockwise gives −1.
        /// </summary>
        public static double GetArea(IList<PolyPoint> pts)
        {
            if (pts == null || pts.Count < 2) return 0;

            int count = pts.Count;
            double s = 0;
            // j trails i and starts at the last index, so the first pass handles the closing
            // segment from the last point back to point 0 and every segment is visited once.
            for (int i = 0, j = count - 1; i < count; j = i++)
            {
                bool b = pts[j].C == 0;
                if (!b)
                {
                    // The arc runs from point j to point i and takes its shape from point j's C,
                    // the value of the segment leaving j.
                    var arco = Arc2d.CreatorArc(pts[j].To2d(), pts[i].To2d(), pts[j].C);
                    if (arco != null)
                    {
                        // The sum is negated when C is negative, the same sign that EDGE.Create
                        // treats as a reversed arc.
                        s += pts[j].C < 0 ? -get_Area(arco.Value) : get_Area(arco.Value);
                    }
                    else
                        b = true;
                }
                // Straight segments, and arcs that Arc2d.CreatorArc could not build, use the plain
                // term (xj + xi)(yj − yi).
                if (b)
                {
                    s += (pts[j].X + pts[i].X) * (pts[j].Y - pts[i].Y);
                }
            }

            // Each term has the form (x_prev + x_cur)(y_prev − y_cur), the negative of the usual
            // shoelace order, so negating and halving gives a positive area for counter-clockwise
            // outlines.
            return -s * 0.5;
        }

        /// <summary>
        /// Shoelace sum for an arc approximated by n equal-angle chords from StartPoint; the terms
        /// use the same (last + cur)(last − cur) order as GetArea, and the caller signs and halves
        /// the total.
        /// </summary>
        private static double get_Area(Arc2d arc)
        {
            double s = 0;
            // About one chord per 10 units of arc length, never fewer than one: an arc 35 long
            // gives n = 3, one 7 long gives n = 1.
            int n = Math.Max(1, (int)(arc.Length() / 10));
            double step = arc.TotalAngle / n;
            Point2d last = arc.StartPoint;
            double angle = arc.StartAngle;
            for (int i = 0; i < n; i++)
            {
                angle += step;
                // Each point lies on the circle at the stepped angle, so after n steps the angle
                // has reached StartAngle + TotalAngle.
                Point2d cur = arc.Circle + new Vector2d(angle) * arc.Radius;
                s += (last.X + cur.X) * (last.Y - cur.Y);
                last = cur;
            }
            return s;
        }

        /// <summary>
        /// Subtracts ptsB from each outline in ptsA in turn and concatenates the pieces; an empty
        /// ptsA gives an empty list.
        /// </summary>
        public static List<List<PolyPoint>> Difference(List<List<PolyPoint>> ptsA, List<PolyPoint> ptsB)
        {
            List<List<PolyPoint>> res = new List<List<PolyPoint>>();
            for (int i = 0; i < ptsA.Count; i++)
            {
                var re = Difference(ptsA[i], ptsB);
                res.AddRange(re);
            }
            return res;
        }

        /// <summary>
        /// Subtracts outline B from outline A and returns the resulting outlines as point lists
        /// with C values. Either input null or under two points gives an empty list; when no ring
        /// can be built, when either ring got no split, or when either ring has no piece marked
        /// inside the other, A itself is returned as the only outline.
        /// </summary>
        public static List<List<PolyPoint>> Difference(List<PolyPoint> ptsA, List<PolyPoint> ptsB)
        {
            if (ptsA == null || ptsA.Count < 2 ||
                ptsB == null || ptsB.Count < 2)
                return new List<List<PolyPoint>>();

            // Each ring gets its own counter object, which split pieces inherit from the edge they
            // came from, so AddCount and Inside are counted per ring.
            EReturn r1 = new EReturn();
            EReturn r2 = new EReturn();
            var AE = EDGE.Create(ptsA, r1);
            var BE = EDGE.Create(ptsB, r2);
            // Null means EDGE.Create found no first or no closing segment of at least the minimum
            // length.
            if (AE == null || BE == null)
                return new List<List<PolyPoint>>() { ptsA };

            // After this call both rings hold their split pieces in order, and each AddCount tells
            // how many pieces were inserted into that ring.
            AE.Delivery(BE); // A破坏B边界
            // With no split on one side the outlines are treated as not crossing, and A comes back
            // unchanged even when B lies wholly inside it.
            if (r1.AddCount == 0 || r2.AddCount == 0)
                return new List<List<PolyPoint>>() { ptsA };

            // Contain can also give −1, for a piece lying on a same-kind edge of the other ring;
            // only 1 increases Inside.
            AE.SetSign(BE); // 破坏之后生成的边做标记 0--位与当前明确边界外部,1--位于当前明确边内部
            BE.SetSign(AE);

            if (r1.Inside == 0 || r2.Inside == 0)
                return new List<List<PolyPoint>>() { ptsA };

            List<List<PolyPoint>> es = new List<List<PolyPoint>>();
            // Runs of A kept are those marked 0, outside B; pieces of A marked 1 or −1 are
            // dropped.
            AE.OutEdge(es, m => { return m == 0; });

            // Runs of B kept are those marked 1 or −1, so B pieces inside A or lying on a matching
            // A edge stay.
            BE.OutEdge(es, m => { return m != 0; });

            List<List<PolyPoint>> rs = new List<List<PolyPoint>>();

            // Each unused run starts a new outline; taking it out of es first keeps HeBing from
            // merging it with itself.
            for (int i = 0; i < es.Count; i++)
            {
                if (es[i] == null)
                    continue;

                var ts = es[i];
                es[i] = null;

                // HeBing attaches one more run per call, at either end; the loop stops once the
                // ends meet or no run touches them.
                while (!IsClose(ts))
                {
                    if (HeBing(es, ts) == false)
                        break;
                }

                // A closed outline ends with a copy of its first point, which is dropped because
                // the outline closes implicitly.
                if (IsClose(ts))
                    ts.RemoveAt(ts.Count - 1);

                // A run that never closed is still returned, as an open point list.
                rs.Add(ts);
            }
            return rs;
        }

        /// <summary>
        /// True when the last point lies less than 1 unit from the first (squared distance under
        /// 1); the list must not be empty.
        /// </summary>
        public static bool IsClose(List<PolyPoint> ps)
        {
            var p = ps[ps.Count - 1];
            return (p.To2d() - ps[0].To2d()).LengthSqrd() < 1;
        }

        /// <summary>
        /// Finds the first run in es with an end within 1 unit of an end of ts, splices it onto ts,
        /// clears its slot and returns true; returns false when none touches. Runs added backwards
        /// get their points reversed and each C negated and moved, because C belongs to the point a
        /// segment leaves from and that point changes when the walk direction flips.
        /// </summary>
        public static bool HeBing(List<List<PolyPoint>> es, List<PolyPoint> ts)
        {
            for (int i = 0; i < es.Count; i++)
            {
                if (es[i] == null)
                    continue;

                List<PolyPoint> ss = es[i];

                // Case 1, the run ends where ts starts: its points except the shared last one go
                // in front of ts in their own order, so their C values still fit; ts[0] keeps its
                // C.
                if ((ss[ss.Count - 1].To2d() - ts[0].To2d()).LengthSqrd() < 1)
                {
                    // Inserting at 0 from the end backwards leaves ss[0] first.
                    for (var n = ss.Count - 2; n >= 0; n--)
                        ts.Insert(0, ss[n]);
                    es[i] = null;
                    return true;
                }
                else if ((ss[0].To2d() - ts[0].To2d()).LengthSqrd() < 1)
                {
                    // Case 2, both start at the same point: ss goes in front of ts reversed, with
                    // ss[1] next to ts[0]. Each point takes the negated C of its old predecessor,
                    // the segment it now starts. Example: ss = a, b, c with C values 2, 3, 0
                    // becomes c(−3), b(−2), then ts.
                    for (int n = 1; n < ss.Count; n++)
                    {
                        PolyPoint k = ss[n];
                        k.C = -ss[n - 1].C;
                        ts.Insert(0, k);
                    }
                    es[i] = null;
                    return true;
                }
                else if ((ss[0].To2d() - ts[ts.Count - 1].To2d()).LengthSqrd() < 1)
                {
                    // Case 3, the run starts where ts ends: the shared end of ts takes ss[0]'s C,
                    // the value of the first joined segment, then the rest of ss follows in order.
                    PolyPoint k = ts[ts.Count - 1];
                    k.C = ss[0].C;
                    ts[ts.Count - 1] = k;
                    for (int n = 1; n < ss.Count; n++)
                        ts.Add(ss[n]);
                    es[i] = null;
                    return true;
                }
                else if ((ss[ss.Count - 1].To2d() - ts[ts.Count - 1].To2d()).LengthSqrd() < 1)
                {
                    // Case 4, both end at the same point: ss is appended reversed. The shared end
                    // of ts takes the negated C of ss's second-last point, the segment now walked
                    // backwards, and each appended point takes the negated C of its old
                    // predecessor.
                    PolyPoint k = ts[ts.Count - 1];
                    k.C = -ss[ss.Count - 2].C;
                    ts[ts.Count - 1] = k;
                    for (int n = ss.Count - 2; n >= 0; n--)
                    {
                        k = ss[n];
                        // ss[0] becomes the new end of ts with no segment leaving it yet, so its C
                        // is 0.
                        k.C = n == 0 ? 0 : -ss[n - 1].C;
                        ts.Add(k);
                    }
                    es[i] = null;
                    return true;
                }
            }

            return false;
        }


        /// <summary>
        /// Counters shared by all edges of one ring: AddCount counts pieces inserted by EDGE.Add,
        /// Inside counts pieces SetSign marked 1.
        /// </summary>
        private class EReturn
        {
            public int AddCount;
            public int Inside;
        }

        /// <summary>
        /// One segment of an outline, held as a node of a circular doubly linked ring. Every walk
        /// starts at the node with IsStart set and follows Next until it reaches it again, so one
        /// node per ring carries IsStart; pieces inserted by Add never set it.
        /// </summary>
        private class EDGE
        {
            public EDGE Previous;
            public EDGE Next;
            public bool IsStart;
            /// <summary>
            /// Set by SetSign from Contain: besides 1 and 0 it can be −1 for a piece lying on a
            /// same-kind edge of the other ring.
            /// </summary>
            protected int Sign; // 1--内部   0--外部
            public EReturn Return;

            /// <summary>
            /// Builds one edge from sp to ep, or null when the points are less than √2 apart
            /// (squared distance under 2). sp.C selects a line or an arc; a failed arc falls back
            /// to a line, and a negative C marks the arc as reversed.
            /// </summary>
            private static EDGE Create(PolyPoint sp, PolyPoint ep, EReturn r)
            {
                var lsp = sp.To2d();
                var lep = ep.To2d();
                if (((lsp - lep).LengthSqrd() < 2))
                    return null;

                if (sp.C == 0)
                    return new ELine(lsp, lep, r);

                var arco = Arc2d.CreatorArc(lsp, lep, sp.C);
                if (arco == null)
                    return new ELine(lsp, lep, r);

                return new EArc(arco.Value, sp.C < 0, r);
            }

            /// <summary>
            /// Links the segments of pts, last point back to first included, into a ring and
            /// returns its start edge, skipping segments too short to make an edge. For four
            /// well-spaced points the ring is 0→1, 1→2, 2→3, 3→0, with 0→1 as start.
            /// </summary>
            public static EDGE Create(IList<PolyPoint> pts, EReturn r)
            {
                if (pts == null || pts.Count < 2)
                    return null;

                int count = pts.Count - 1;
                int i = 0;
                int j = count;
                EDGE sp = null;
                EDGE ep = null;
                // Finds the first usable segment; afterwards sp runs from pts[i − 1] to pts[i].
                while (sp == null)
                {
                    if (i == j)
                        break;
                    sp = Create(pts[i], pts[i + 1], r);
                    i++;
                }

                if (sp == null)
                    return null;

                // Searches the closing edge from the back: first pts[q] to pts[0], then pts[q − 1]
                // to pts[q] and so on, x being the point after q; the search stops before q drops
                // below i.
                int q = pts.Count - 1;
                int x = 0;
                while (q >= i)
                {
                    ep = Create(pts[q], pts[x], r);
                    if (ep != null)
                        break;
                    x = q--;
                }

                if (ep == null)
                    return null;

                // Closes the ring around the two end edges first; the loop then chains the
                // segments from pts[i] up to pts[q] after sp.
                sp.Previous = ep;
                ep.Next = sp;
                EDGE next = sp;
                for (int k = i + 1; k <= q; k++)
                {
                    EDGE e = Create(pts[k - 1], pts[k], r);
                    if (e == null)
                        continue;
                    next.Next = e;
                    e.Previous = next;
                    next = e;
                }
                ep.Previous = next;
                next.Next = ep;
                // Only this edge carries IsStart, which every ring walk uses as its stop mark.
                sp.IsStart = true;
                return sp;
            }

            /// <summary>
            /// Subclasses split this edge and e where they cross, then call Next.Delivery(e) until
            /// the end of this ring, then step e forward and restart, so every edge of one ring
            /// meets every edge of the other, newly added pieces included.
            /// </summary>
            public virtual void Delivery(EDGE e) { }    // 用e来打断当前边界

            public virtual Point2d MidPoint { get { return default(Point2d); } }
            public virtual bool Online(Point2d pt) { return false; }


            /// <summary>
            /// Inserts e right after this edge and counts the insertion in this edge's ring
            /// counter; callers give e the same EReturn as this edge.
            /// </summary>
            public void Add(EDGE e)
            {
                e.Previous = this;
                e.Next = this.Next;
                this.Next.Previous = e;
                this.Next = e;
                Return.AddCount++;
            }

            /// <summary>
            /// Tells whether re's midpoint lies inside the ring starting at this edge by casting a
            /// horizontal ray to the right and counting distinct hits: odd gives 1, none or even
            /// gives 0; −1 as soon as a same-kind edge (line with line, arc with arc) contains the
            /// midpoint. Example: midpoint (5,5) in the square 0..10 hits the sides at x = 0 and x
            /// = 10; only x = 10 is to the right, so 1.
            /// </summary>
            public int Contain(EDGE re)
            {
                EDGE cur = this;
                Point2d pt = re.MidPoint;
                List<double> xs = new List<double>();

                Line2d l = new Line2d(Vector2d.XAxis, pt);

                do
                {
                    if (re is ELine && cur is ELine ||
                        re is EArc && cur is EArc)
                    {
                        if (cur.Online(pt))
                            return -1;
                    }

                    Point2d[] pts = null;
                    if (cur is ELine)
                    {
                        var re1 = cur as ELine;
                        pts = new SegmentLine2d(re1.Sp, re1.Ep).IntersectPoint(l);
                    }
                    else
                    {
                        var re1 = cur as EArc;
                        pts = re1.Arc.IntersectPoint(l);
                    }

                    if (pts != null)
                    {
                        foreach (var p in pts)
                        {
                            // Hits within 1 unit of pt in x are ignored, and only hits to the
                            // right are kept, which turns the line into a ray.
                            if (Math.Abs(p.X - pt.X) < 1)
                                continue;
                            if (p.X > pt.X)
                            {
                                bool b = true;

                                // xs stays sorted and holds no two values within 1 unit, so a
                                // vertex shared by two adjacent edges counts once.
                                for (int i = 0; i < xs.Count; i++)
                                {
                                    if (Math.Abs(p.X - xs[i]) < 1)
                                    {
                                        b = false;
                                        break;
                                    }
                                    else if (p.X < xs[i])
                                    {
                                        xs.Insert(i, p.X);
                                        b = false;
                                        break;
                                    }
                                }
                                if (b)
                                    xs.Add(p.X);
                            }
                        }
                    }
                    cur = cur.Next;
                } while (!cur.IsStart);

                if (xs.Count == 0 || xs.Count % 2 == 0)
                    return 0;
                return 1;
            }

            /// <summary>
            /// Marks every edge of this ring with e's Contain result and counts the 1s in this
            /// ring's Inside; Contain walks from e up to the next IsStart edge, so passing the
            /// other ring's start edge covers it whole.
            /// </summary>
            public void SetSign(EDGE e)
            {
                EDGE cur = this;
                do
                {
                    cur.Sign = e.Contain(cur);
                    if (cur.Sign == 1)
                        cur.Return.Inside++;
                    cur = cur.Next;
                } while (!cur.IsStart);
            }

            /// <summary>
            /// Walks the ring from the start and cuts it into runs of consecutive edges whose Sign
            /// passes f, each a point list in ring order with C values; an edge failing f ends the
            /// current run. A run that wraps past the start edge comes out as two runs, which
            /// HeBing can rejoin.
            /// </summary>
            public void OutEdge(List<List<PolyPoint>> es, Func<int, bool> f)
            {
                EDGE cur = this;
                List<PolyPoint> pts = new List<PolyPoint>();
                do
                {
                    if (f(cur.Sign))
                    {
                        if (cur is ELine)
                        {
                            var l = cur as ELine;
                            // Only the first edge of a run adds its start point; later edges start
                            // at the previous end.
                            if (pts.Count == 0)
                                pts.Add(new PolyPoint(l.Sp));
                            pts.Add(new PolyPoint(l.Ep));
                        }
                        else
                        {
                            var a = cur as EArc;
                            var sp = a.Arc.StartPoint;
                            var ep = a.Arc.EndPoint;
                            // The C value for the arc is tan(TotalAngle / 4): a half circle, total
                            // angle π, gives tan(π/4) = 1.
                            double t = Math.Tan(a.Arc.TotalAngle / 4);
                            // For an arc flagged isF the end points are swapped and the value
                            // negated, undoing the sign that made EDGE.Create set the flag.
                            if (a.isF)
                            {
                                t = -t;
                                Overt.Swap(ref sp, ref ep);
                            }

                            if (pts.Count == 0)
                                pts.Add(new PolyPoint(sp.X, sp.Y, t));
                            else
                            {
                                // The C belongs to the point the arc leaves from, which is already
                                // the last point of the run.
                                var k = pts[pts.Count - 1];
                                k.C = t;
                                pts[pts.Count - 1] = k;
                            }
                            pts.Add(new PolyPoint(ep));
                        }
                    }
                    else if (pts.Count > 0)
                    {
                        // A failing edge closes the run; the next passing edge starts a fresh
                        // list.
                        es.Add(pts);
                        pts = new List<PolyPoint>();
                    }

                    cur = cur.Next;
                } while (!cur.IsStart);
                if (pts.Count > 0)
                    es.Add(pts);
            }

            #region
            /// <summary>
            /// Tolerance for ELine's offset tests: values within ±1e-10 count as lying on the line.
            /// </summary>
            protected static double WC = 1e-10;
            #endregion
        }


        private class ELine : EDGE
        {
            public Point2d Sp, Ep;
            /// <summary>
            /// Direction used for measuring: N·(p − Sp) gives position along the edge and
            /// N.Rotate90()·(p − Sp) the offset across it.
            /// </summary>
            public Vector2d N;

            public ELine(Point2d sp, Point2d ep, EReturn r)
            {
                Return = r;
                Sp = sp;
                Ep = ep;
                N = (ep - sp).Normal();
            }

            /// <summary>
            /// Used for split pieces, which keep the parent's N instead of recomputing it from a
            /// shorter piece.
            /// </summary>
            public ELine(Point2d sp, Point2d ep, Vector2d n, EReturn r)
            {
                Return = r;
                Sp = sp;
                Ep = ep;
                N = n;
            }

            public override Point2d MidPoint
            {
                get
                {
                    return new SegmentLine2d(Sp, Ep).MidPoint;
                }
            }

            /// <summary>
            /// True when pt is within WC of the edge's line and its position along N lies between
            /// Sp and Ep.
            /// </summary>
            public override bool Online(Point2d pt)
            {
                var d = N.Rotate90() * (pt - Sp);
                if (d < -WC || d > WC)
                    return false;
                d = N * (pt - Sp);
                if (d < 0 || d > N * (Ep - Sp))
                    return false;
                return true;
            }

            /// <summary>
            /// Classifies e's end points by their offsets d1, d2 across this edge's infinite line:
            /// 0 when both lie on one side or both on the line, 2 when only e.Sp is on it, 3 when
            /// only e.Ep is on it, 1 when they lie on opposite sides.
            /// </summary>
            private int Inter(ELine e, out double d1, out double d2)
            {
                d1 = N.Rotate90() * (e.Sp - Sp);
                d2 = N.Rotate90() * (e.Ep - Sp);
                if ((d1 > WC && d2 > WC) ||   // 外部
                    (d1 < -WC && d2 < -WC))
                    return 0;
                if (-WC < d1 && d1 < WC && -WC < d2 && d2 < WC)
                    return 0;
                if (-WC < d1 && d1 < WC)  // 一个点抚在线上
                    return 2;

                if (-WC < d2 && d2 < WC)
                    return 3;
                return 1;
            }

            /// <summary>
            /// Line against line: Inter in both directions must report contact and at least one
            /// must be a true crossing (1); then the next pair is tried.
            /// </summary>
            public override void Delivery(EDGE e)
            {
                if (e is ELine)
                {
                    var ee = e as ELine;
                    double d1, d2;
                    var r = Inter(ee, out d1, out d2);
                    if (r > 0)
                    {
                        // d1 and d2 are overwritten here with the offsets of this edge's own ends
                        // across ee's line, which the crossing point needs.
                        var r1 = ee.Inter(this, out d1, out d2);
                        if (r1 > 0 && (r == 1 || r1 == 1))
                        {
                            if (r == 1 && r1 == 1)
                            {
                                // 当前边界求交
                                double rd = d1 / (d1 - d2);
                                // rd is where the offset changes sign along this edge: offsets 2
                                // and −6 give rd = 2 / 8 = 0.25, a quarter of the way from Sp.
                                Point2d pt = Sp + (Ep - Sp) * rd;
                                // Both edges are cut at pt; each keeps its first part and the rest
                                // is inserted after it with the same N and counter.
                                ELine el = new ELine(pt, ee.Ep, ee.N, ee.Return);
                                ee.Ep = pt;
                                ee.Add(el);

                                // 求交边界求交
                                ELine el1 = new ELine(pt, Ep, N, Return);
                                Ep = pt;
                                Add(el1);
                            }
                            else if (r == 1)
                            {
                                // ee crosses this line while this edge's start (2) or end (3) lies
                                // on ee's line; that point is where the two lines meet, so it lies
                                // on ee, and only ee is cut there.
                                if (r1 == 2)    // 求交边界的开始点击当前边界
                                {
                                    ELine el = new ELine(Sp, ee.Ep, ee.N, ee.Return);
                                    ee.Ep = Sp;
                                    ee.Add(el);
                                }
                                else            // 求交边界的结束点击当前边界
                                {
                                    ELine el = new ELine(Ep, ee.Ep, ee.N, ee.Return);
                                    ee.Ep = Ep;
                                    ee.Add(el);
                                }
                            }
                            else if (r1 == 1)
                            {
                                // Mirror case: this edge crosses ee's line and an end of ee lies
                                // on this line, so only this edge is cut at that end.
                                if (r == 2)     // 当前边界开始点击求交边界
                                {
                                    ELine el = new ELine(ee.Sp, Ep, N, Return);
                                    Ep = ee.Sp;
                                    Add(el);
                                }
                                else            // 当前边界结束点击求交边界
                                {
                                    ELine el = new ELine(ee.Ep, Ep, N, Return);
                                    Ep = ee.Ep;
                                    Add(el);
                                }
                            }
                        }
                    }
                }
                else
                {   // 求交边界是ARC
                    var ac = e as EArc;
                    // A segment meets a circle in at most two points.
                    var ips = new SegmentLine2d(Sp, Ep).IntersectPoint(ac.Arc);   // 求交
                    if (ips != null)    // 相交
                    {
                        List<Point2d> os = new List<Point2d>();
                        foreach (var ip in ips)
                        {
                            // Crossings within √2 of any end of either edge are skipped, the same
                            // distance below which EDGE.Create drops an edge, so touching at ends
                            // causes no split.
                            if (((ip - Sp).LengthSqrd() < 2) ||
                                ((ip - Ep).LengthSqrd() < 2) ||
                                ((ip - ac.Arc.StartPoint).LengthSqrd() < 2) ||
                                ((ip - ac.Arc.EndPoint).LengthSqrd() < 2))
                                continue;
                            os.Add(ip);
                        }

                        if (os.Count > 0)
                        {
                            // cf orders the points from Sp toward Ep, so this edge is cut first at
                            // os[0] and its new piece then at os[1].
                            os.Sort(cf);
                            ELine el = new ELine(os[0], Ep, N, Return);
                            Ep = os[0];

                            Add(el);
                            if (os.Count > 1)
                            {
                                ELine k = new ELine(os[1], el.Ep, N, Return);
                                el.Ep = os[1];
                                el.Add(k);
                            }

                            if (os.Count == 2)
                            {
                                // The arc is split by angle around its centre; t1 and t2 measure
                                // how far each point is from the arc's start, so after the swap d1
                                // is the nearer one and the pieces run start→d1, d1→d2, d2→end.
                                double d1 = (os[0] - ac.Arc.Circle).Angle();
                                double d2 = (os[1] - ac.Arc.Circle).Angle();
                                var t1 = new Arc2d(ac.Arc.Circle, ac.Arc.StartAngle, d1, ac.Arc.Radius).TotalAngle;
                                var t2 = new Arc2d(ac.Arc.Circle, ac.Arc.StartAngle, d2, ac.Arc.Radius).TotalAngle;
                                if (t1 > t2)
                                    Overt.Swap(ref d1, ref d2);
                                EArc e1 = new EArc(new Arc2d(ac.Arc.Circle, d1, d2, ac.Arc.Radius), ac.isF, ac.Return);
                                EArc e2 = new EArc(new Arc2d(ac.Arc.Circle, d2, ac.Arc.EndAngle, ac.Arc.Radius), ac.isF, ac.Return);

                                // The arc edge is shortened in place and the new pieces are
                                // inserted after it in order, keeping the ring order.
                                ac.Arc = new Arc2d(ac.Arc.Circle, ac.Arc.StartAngle, d1, ac.Arc.Radius);
                                ac.Add(e1);
                                e1.Add(e2);
                            }
                            else if (os.Count == 1)
                            {
                                double d1 = (os[0] - ac.Arc.Circle).Angle();
                                EArc e1 = new EArc(new Arc2d(ac.Arc.Circle, d1, ac.Arc.EndAngle, ac.Arc.Radius), ac.isF, ac.Return);
                                ac.Arc = new Arc2d(ac.Arc.Circle, ac.Arc.StartAngle, d1, ac.Arc.Radius);
                                ac.Add(e1);
                            }
                        }
                    }
                }

                // At the last edge of this ring, step to the next edge of the other ring and
                // restart from this ring's start; when e wraps back to its start, every pair has
                // been tried.
                if (Next.IsStart)
                {
                    e = e.Next;
                    if (e.IsStart) return;
                }
                Next.Delivery(e);
            }

            /// <summary>
            /// Orders points by their position along N from Sp.
            /// </summary>
            private int cf(Point2d a, Point2d b)
            {
                var r1 = N * (a - Sp);
                var r2 = N * (b - Sp);
                return r1.CompareTo(r2);
            }
        }

        private class EArc : EDGE
        {
            public Arc2d Arc;
            /// <summary>
            /// Set when the segment's C value was negative.
            /// </summary>
            public bool isF;

            public EArc(Arc2d arc, bool f, EReturn r)
            {
                Arc = arc;
                isF = f;
                Return = r;
            }

            public override Point2d MidPoint
            {
                get
                {
                    return Arc.MidPoint;
                }
            }

            public override bool Online(Point2d pt)
            {
                return Arc.Contain(pt);
            }

            /// <summary>
            /// Same splitting as ELine.Delivery with the roles swapped: against a line, the line e
            /// and this arc are cut at their inner crossings; against another arc, each arc is cut
            /// at the crossings not near its own ends.
            /// </summary>
            public override void Delivery(EDGE e)
            {
                if (e is ELine)
                {
                    var ee = e as ELine;
                    var ips = new SegmentLine2d(ee.Sp, ee.Ep).IntersectPoint(Arc);   // 求交
                    if (ips != null) // 相交
                    {
                        List<Point2d> os = new List<Point2d>();
                        foreach (var ip in ips)
                        {
                            if (((ip - ee.Sp).LengthSqrd() < 2) ||
                                ((ip - ee.Ep).LengthSqrd() < 2) ||
                                ((ip - Arc.StartPoint).LengthSqrd() < 2) ||
                                ((ip - Arc.EndPoint).LengthSqrd() < 2))
                                continue;
                            os.Add(ip);
                        }

                        if (os.Count > 0)
                        {
                            // Points are ordered along ee from its start, so ee is cut at os[0]
                            // and its new piece at os[1].
                            os.Sort((a, b) => (ee.N * (a - ee.Sp)).CompareTo(ee.N * (b - ee.Sp)));
                            ELine el = new ELine(os[0], ee.Ep, ee.N, ee.Return);
                            ee.Ep = os[0];
                            ee.Add(el);
                            if (os.Count > 1)
                            {
                                ELine k = new ELine(os[1], el.Ep, ee.N, ee.Return);
                                el.Ep = os[1];
                                el.Add(k);
                            }

                            if (os.Count == 2)
                            {
                                double d1 = (os[0] - Arc.Circle).Angle();
                                double d2 = (os[1] - Arc.Circle).Angle();
                                var t1 = new Arc2d(Arc.Circle, Arc.StartAngle, d1, Arc.Radius).TotalAngle;
                                var t2 = new Arc2d(Arc.Circle, Arc.StartAngle, d2, Arc.Radius).TotalAngle;
                                if (t1 > t2)
                                    Overt.Swap(ref d1, ref d2);
                                EArc e1 = new EArc(new Arc2d(Arc.Circle, d1, d2, Arc.Radius), isF, Return);
                                EArc e2 = new EArc(new Arc2d(Arc.Circle, d2, Arc.EndAngle, Arc.Radius), isF, Return);

                                Arc = new Arc2d(Arc.Circle, Arc.StartAngle, d1, Arc.Radius);
                                Add(e1);
                                e1.Add(e2);
                            }
                            else if (os.Count == 1)
                            {
                                double d1 = (os[0] - Arc.Circle).Angle();
                                EArc e1 = new EArc(new Arc2d(Arc.Circle, d1, Arc.EndAngle, Arc.Radius), isF, Return);
                                Arc = new Arc2d(Arc.Circle, Arc.StartAngle, d1, Arc.Radius);
                                Add(e1);
                            }
                        }
                    }
                }
                else
                {
                    var ac = e as EArc;
                    var ips = ac.Arc.IntersectPoint(Arc);
                    if (ips != null)
                    {
                        List<Point2d> os = new List<Point2d>();
                        List<Point2d> os1 = new List<Point2d>();
                        foreach (var ip in ips)
                        {
                            // Unlike the line cases, the two arcs filter separately: a crossing
                            // near an end of one arc can still cut the other.
                            if (((ip - ac.Arc.StartPoint).LengthSqrd() >= 2) && ((ip - ac.Arc.EndPoint).LengthSqrd() >= 2))
                                os.Add(ip);

                            if (((ip - Arc.StartPoint).LengthSqrd() >= 2) && ((ip - Arc.EndPoint).LengthSqrd() >= 2))
                                os1.Add(ip);
                        }

                        if (os.Count > 0)
                        {
                            if (os.Count == 2)
                            {
                                double d1 = (os[0] - ac.Arc.Circle).Angle();
                                double d2 = (os[1] - ac.Arc.Circle).Angle();
                                var t1 = new Arc2d(ac.Arc.Circle, ac.Arc.StartAngle, d1, ac.Arc.Radius).TotalAngle;
                                var t2 = new Arc2d(ac.Arc.Circle, ac.Arc.StartAngle, d2, ac.Arc.Radius).TotalAngle;
                                if (t1 > t2)
                                    Overt.Swap(ref d1, ref d2);
                                EArc e1 = new EArc(new Arc2d(ac.Arc.Circle, d1, d2, ac.Arc.Radius), ac.isF, ac.Return);
                                EArc e2 = new EArc(new Arc2d(ac.Arc.Circle, d2, ac.Arc.EndAngle, ac.Arc.Radius), ac.isF, ac.Return);

                                ac.Arc = new Arc2d(ac.Arc.Circle, ac.Arc.StartAngle, d1, ac.Arc.Radius);
                                ac.Add(e1);
                                e1.Add(e2);
                            }
                            else if (os.Count == 1)
                            {
                                double d1 = (os[0] - ac.Arc.Circle).Angle();
                                EArc e1 = new EArc(new Arc2d(ac.Arc.Circle, d1, ac.Arc.EndAngle, ac.Arc.Radius), ac.isF, ac.Return);
                                ac.Arc = new Arc2d(ac.Arc.Circle, ac.Arc.StartAngle, d1, ac.Arc.Radius);
                                ac.Add(e1);
                            }
                        }

                        // This arc is cut the same way from os1, after ac has already been cut.
                        if (os1.Count > 0)
                        {
                            if (os1.Count == 2)
                            {
                                double d1 = (os1[0] - Arc.Circle).Angle();
                                double d2 = (os1[1] - Arc.Circle).Angle();
                                var t1 = new Arc2d(Arc.Circle, Arc.StartAngle, d1, Arc.Radius).TotalAngle;
                                var t2 = new Arc2d(Arc.Circle, Arc.StartAngle, d2, Arc.Radius).TotalAngle;
                                if (t1 > t2)
                                    Overt.Swap(ref d1, ref d2);
                                EArc e1 = new EArc(new Arc2d(Arc.Circle, d1, d2, Arc.Radius), isF, Return);
                                EArc e2 = new EArc(new Arc2d(Arc.Circle, d2, Arc.EndAngle, Arc.Radius), isF, Return);

                                Arc = new Arc2d(Arc.Circle, Arc.StartAngle, d1, Arc.Radius);
                                Add(e1);
                                e1.Add(e2);
                            }
                            else if (os1.Count == 1)
                            {
                                double d1 = (os1[0] - Arc.Circle).Angle();
                                EArc e1 = new EArc(new Arc2d(Arc.Circle, d1, Arc.EndAngle, Arc.Radius), isF, Return);
                                Arc = new Arc2d(Arc.Circle, Arc.StartAngle, d1, Arc.Radius);
                                Add(e1);
                            }
                        }
                    }
                }

                // Same stepping as ELine.Delivery: the last edge of this ring moves e forward and
                // restarts at the start edge.
                if (Next.IsStart)
                {
                    e = e.Next;
                    if (e.IsStart) return;
                }
                Next.Delivery(e);
            }
        }
    }
}
