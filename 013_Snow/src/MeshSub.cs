/*
 * Triangulates a closed polygon of mesh points by clipping ears. Creator links the points into a
 * circular doubly linked list of SEdge nodes. Fen picks a tip vertex; when no other vertex lies
 * inside the triangle it forms with its two neighbours, Fen emits that triangle and unlinks the
 * tip. When some vertex does lie inside, Cutting splits the ring along the diagonal to that vertex
 * and triangulates both parts. Links are edited in place, so the list Creator builds is used up by
 * the run.
 */
using System.Collections.Generic;
using System;

namespace Snow {
    public static class MeshSub {
        /// <summary>
        /// Returns null when fewer than three distinct points remain or no triangle was produced.
        /// </summary>
        public static List<MeshTriang> Subdivision(IList<IMeshPoint> points) {

            SEdge se = Creator(points);
            if (se == null) {
                return null;
            }
            List<MeshTriang> tris = new List<MeshTriang>();
            Fen(se, tris, true);
            if (tris.Count == 0) {
                return null;
            }
            return tris;
        }
        static SEdge Creator(IList<IMeshPoint> pts) {
            if (pts == null || pts.Count < 3) {
                return null;
            }
            int end = pts.Count - 1;
            //保证第一个和最后一个不同
            while (end > 0 && pts[end] == pts[0]) {
                --end;
            }
            //保证相临的点不同且至少3个点
            while (end > 0 && pts[end] == pts[end - 1]) {
                --end;
            }
            if (end < 2) {
                return null;
            }
            List<SEdge> edges = new List<SEdge>(end + 1);
            for (int i = 0; i <= end; ++i) {
                edges.Add(new SEdge());
            }
            //使双向循环一致
            edges[0].SetNew(0, pts[0], edges[end], edges[1]);
            edges[end].SetNew(end, pts[end], edges[end - 1], edges[0]);
            for (int i = end - 1; i >= 1; --i) {
                edges[i].SetNew(i, pts[i], edges[i - 1], edges[i + 1]);
            }
            return edges[0];
        }
        static void Fen(SEdge e, List<MeshTriang> ts, bool find) {
            // The ring is down to three nodes, so it is itself the last triangle.
            if (e.IsOne) {
                ts.Add(new MeshTriang(e.Prev.Point, e.Point, e.Next.Point));
                return;
            }
            // find is false only right after a cut, where e is the diagonal endpoint and is reused
            // as the tip instead of searching for the lowest vertex.
            SEdge se = find ? e.GetTip() : e;
            SEdge c = se.Contains();
            if (c == null) {
                ts.Add(new MeshTriang(se.Prev.Point, se.Point, se.Next.Point));
                // The clipped tip is unlinked, and the search restarts over the smaller ring from
                // its successor.
                Fen(se.Delete(), ts, true);
            }
            else {
                Cutting(ts, se, c);
            }
        }
        /// <summary>
        /// e2 is the vertex found inside e1's ear. The first pass links e1 straight to e2, giving
        /// the ring e1, e2, ..., e1.Prev. The second pass rewrites all four link fields of e1 and
        /// e2 to form e1, p1, ..., p2, e2, so any change the first pass made to them is
        /// overwritten. p1 and p2 lie only in the second ring, so their links back to e1 and e2 are
        /// still intact.
        /// </summary>
        static void Cutting(List<MeshTriang> ts, SEdge e1, SEdge e2) {
            SEdge p1 = e1.Next;
            SEdge p2 = e2.Prev;
            e1.Next = e2;
            e2.Prev = e1;
            Fen(e1, ts, false);
            e1.Next = p1;
            e2.Prev = p2;
            e1.Prev = e2;
            e2.Next = e1;
            Fen(e1, ts, false);
        }
        class SEdge {
            public SEdge Prev;
            public SEdge Next;
            public IMeshPoint Point;
            public int Index;
            static double WC = 0.0000000001;
            public void SetNew(int index, IMeshPoint pt, SEdge p, SEdge n) {
                this.Point = pt;
                this.Prev = p;
                this.Next = n;
                this.Index = index;
            }

            public double X { get { return this.Point.GetPoint().X; } }
            public double Y { get { return this.Point.GetPoint().Y; } }
            public double Z { get { return this.Point.GetPoint().Z; } }
            /// <summary>
            /// Scans the whole ring and returns the node with the lowest Z, breaking ties by lowest
            /// Y and then lowest X; an exact tie keeps the earlier node.
            /// </summary>
            public SEdge GetTip() {
                SEdge n = this;
                for (SEdge c = this.Next; !c.Equals(this); c = c.Next) {
                    n = PickOn(n, c);
                }
                return n;
            }
            SEdge PickOn(SEdge a, SEdge b) {
                if (a.Z < b.Z) {
                    return a;
                }
                if (b.Z < a.Z) {
                    return b;
                }
                if (a.Y < b.Y) {
                    return a;
                }
                if (b.Y < a.Y) {
                    return b;
                }
                if (a.X > b.X) {
                    return b;
                }
                return a;
            }

            public bool IsOne {
                get {
                    // True for a three-node ring, where the node after Next wraps back to Prev.
                    return this.Prev.Equals(this.Next.Next);
                }
            }
            public SEdge Contains() {
                SEdge ne = null;
                // Skips the tip's two neighbours, which are corners of the tested triangle, and
                // tests every other node.
                for (SEdge e = Next.Next; !e.Equals(this.Prev); e = e.Next) {
                    if (this.Contains(e)) {
                        if (ne == null) {
                            ne = e;
                        }
                        else {
                            Grand.Vector3d v = this.Next.Point.GetPoint() - this.Prev.Point.GetPoint();
                            // The inside vertex farthest from the line through the two neighbours wins.
                            if ((v % (e.Point.GetPoint() - this.Prev.Point.GetPoint())).LengthSqrd() > (v % (ne.Point.GetPoint() - this.Prev.Point.GetPoint())).LengthSqrd()) {
                                ne = e;
                            }
                        }
                    }
                }
                return ne;
            }
            bool Contains(SEdge e) {
                return PointinTriangle(this.Point.GetPoint(), this.Next.Point.GetPoint(), this.Prev.Point.GetPoint(), e.Point.GetPoint());
            }
            /// <summary>
            /// Solves P - A = u(C - A) + v(B - A) from dot products; P is inside when u and v are
            /// at least 0 and their sum is at most 1, each bound widened by WC so points on an edge
            /// count. If A, B and C are collinear the denominator is zero, and the resulting
            /// infinities or NaN fail one of the tests, so nothing is reported inside.
            /// </summary>
            bool PointinTriangle(Grand.Point3d A, Grand.Point3d B, Grand.Point3d C, Grand.Point3d P) {
                Grand.Vector3d v0 = C - A;
                Grand.Vector3d v1 = B - A;
                Grand.Vector3d v2 = P - A;
                double r00 = v0 * v0;
                double r01 = v0 * v1;
                double r02 = v0 * v2;
                double r11 = v1 * v1;
                double r12 = v1 * v2;
                double invDenom = 1.0 / (r00 * r11 - r01 * r01);
                double u = (r11 * r02 - r01 * r12) * invDenom;
                if (u < -WC || u > 1 + WC) // if u out of range, return directly
                {
                    return false;
                }
                double v = (r00 * r12 - r01 * r02) * invDenom;
                if (v < -WC || v > 1 + WC) // if v out of range, return directly
                {
                    return false;
                }
                return u + v <= 1 + WC;
            }

            /// <summary>
            /// Unlinks this node and returns its successor as the next starting point; the node's
            /// own links are left unchanged.
            /// </summary>
            public SEdge Delete() {
                Prev.Next = Next;
                Next.Prev = Prev;
                return Next;
            }
        }
    }
}
