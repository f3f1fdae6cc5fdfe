/*
 * Holds polygon rings of PolyPoint vertices and builds them from point lists. AddPath hands each
 * list to PointW.Create, which links the points into a circular doubly linked ring;
 * LinkedEdge.Creator does the same with PolyEdge nodes. Both drop nodes that lie within one unit
 * of their successor or sit on a straight line between their neighbours, and both reject rings
 * that collapse too far. Vertices with nonzero C are kept out of the collinear removal, and
 * PolyEdge.InitEdge gives each remaining edge either a direction vector or an arc built from C.
 */
using System.Collections.Generic;
using System;
using Grand;
namespace Snow.Poly {
    public class ComplexPolygon {
        /// <summary>
        /// Only rings that PointW.Create accepted are stored; rejected paths are dropped without
        /// notice.
        /// </summary>
        List<PointW> Rings = new List<PointW>();

        public void AddPath(IList<Grand.Point2d> pts) {
            PointW pw = PointW.Create(pts);
            if (pw != null) {
                this.Rings.Add(pw);
            }
        }
    }
    class PointW {
        internal PointW Prev;
        internal PointW Next;
        internal PolyPoint Point;
        internal PointW(Grand.Point2d pt) {
            Point = new PolyPoint(pt);
        }
        internal void SetNext(PointW next) {
            this.Next = next;
            next.Prev = this;
        }

        internal PointW Remove() {
            if (this.Prev != null) {
                this.Prev.Next = Next;
            }
            if (Next != null) {
                Next.Prev = Prev;
            }
            return Next;
        }

        internal void InitEdge() {
        }
        /// <summary>
        /// Uses a fixed tolerance of one unit: the per-axis check rejects distant pairs first, then
        /// the squared distance must be at most 1, so points (0.6, 0.9) apart are not equal because
        /// 0.36 + 0.81 = 1.17.
        /// </summary>
        static internal bool Equal(PolyPoint p1, PolyPoint p2) {
            Grand.Vector2d d = (p1 - p2);
            if (Math.Abs(d.X) > 1 || Math.Abs(d.Y) > 1) {
                return false;
            }
            return d.X * d.X + d.Y * d.Y <= 1;
        }
        static internal bool Equal(Grand.Point2d p1, Grand.Point2d p2) {
            Grand.Vector2d d = (p1 - p2);
            if (Math.Abs(d.X) > 1 || Math.Abs(d.Y) > 1) {
                return false;
            }
            return d.X * d.X + d.Y * d.Y <= 1;
        }

        /// <summary>
        /// A nonzero C on the first or middle point blocks removal, so the middle node survives
        /// even on a straight line; otherwise the cross product must be exactly zero.
        /// </summary>
        static bool IsCollinear(PolyPoint p1, PolyPoint p2, PolyPoint p3) {
            if (p1.C != 0 || p2.C != 0) {
                return false;
            }
            return (p1.Y - p2.Y) * (p2.X - p3.X) - (p1.X - p2.X) * (p2.Y - p3.Y) == 0;

        }
        static internal PointW Create(IList<Grand.Point2d> pts) {
            if (pts == null || pts.Count < 2) {
                return null;
            }
            // Trailing points within one unit of the first point, then trailing repeats of their
            // predecessor, are trimmed before linking.
            int end = pts.Count - 1;
            //保证第一个和最后一个不同
            while (end > 0 && Equal(pts[end], pts[0])) {
                --end;
            }
            //保证相临的点不同且至少2个点
            while (end > 0 && Equal(pts[end], pts[end - 1])) {
                --end;
            }
            if (end < 1) {
                return null;
            }
            PointW[] pws = new PointW[end + 1];
            for (int i = 0; i <= end; ++i) {
                pws[i] = new PointW(pts[i]);
            }
            pws[end].SetNext(pws[0]);
            for (int i = end - 1; i >= 0; --i) {
                pws[i].SetNext(pws[i + 1]);
            }
            PointW start = pws[0];
            PointW fe = start;
            PointW end1 = start;
            // Walks the ring until fe returns to end1 with no removal in between; each removal
            // moves end1 to the current node, which restarts the pass. Coincident nodes are
            // removed moving forward, while collinear ones are removed by stepping back so the
            // predecessor is rechecked against its new neighbour.
            while (true) {
                if (Equal(fe.Point, fe.Next.Point)) {
                    if (fe == fe.Next) {
                        break;
                    }
                    if (fe == start) {
                        start = fe.Next;
                    }
                    fe = fe.Remove();
                    end1 = fe;
                }
                else {
                    if (fe.Prev == fe.Next) {
                        break;
                    }
                    if (IsCollinear(fe.Prev.Point, fe.Point, fe.Next.Point)) {
                        if (fe == start) {
                            start = fe.Next;
                        }
                        fe = fe.Remove();
                        fe = fe.Prev;
                        end1 = fe;
                    }
                    else {
                        fe = fe.Next;
                        if (fe == end1) {
                            break;
                        }
                    }
                }
            }
            // A two-node ring is rejected when neither node has a nonzero C, or when both have
            // nonzero C of equal size and opposite sign; other two-node rings are kept.
            if (fe.Prev == fe.Next && fe.Point.C == 0 && fe.Next.Point.C == 0) {
                return null;
            }
            if (fe.Prev == fe.Next) {
                if (fe.Point.C == 0 && fe.Next.Point.C == 0) {
                    return null;
                }
                if (fe.Point.C != 0 && fe.Next.Point.C != 0 && fe.Point.C == -fe.Next.Point.C) {
                    return null;
                }
            }
            // InitEdge runs only after cleanup, so each node sees its final successor.
            fe = start;
            do {
                fe.InitEdge();
                fe = fe.Next;
            } while (fe != start);
            return start;
        }
    }
    class PolyEdge {
        internal PolyEdge Prev;
        internal PolyEdge Next;
        internal PolyPoint Point;
        internal object Data;
        internal PolyEdge(PolyPoint pt) {
            Point = pt;
        }
        internal void SetNext(PolyEdge e) {
            this.Next = e;
            e.Prev = this;
        }

        internal PolyEdge Remove() {
            if (this.Prev != null) {
                this.Prev.Next = Next;
            }
            if (Next != null) {
                Next.Prev = Prev;
            }
            return Next;
        }

        /// <summary>
        /// Reads Next, so it must run after the ring is linked and cleaned. A zero C gives the
        /// Normal() of the vector to the next point; a nonzero C asks Grand.Arc2d.CreatorArc for an
        /// arc between the two points and falls back to the straight direction when none is
        /// returned.
        /// </summary>
        internal void InitEdge() {
            if (Point.C == 0) {
                Data = (Next.Point - Point).Normal();
            }
            else {
                Grand.Arc2d? a = Grand.Arc2d.CreatorArc(Point.To2d(), Next.Point.To2d(), Point.C);
                if (!a.HasValue) {
                    Data = (Next.Point - Point).Normal();
                    return;
                }
                Data = a.Value;
            }
        }
        /// <summary>
        /// Data is null until InitEdge runs, so IsArc is false before then.
        /// </summary>
        public bool IsArc {
            get {
                return Data is Grand.Arc2d;
            }
        }

        /// <summary>
        /// Casts Data directly, so reading N on an arc edge, or Arc on a straight edge, throws.
        /// </summary>
        public Grand.Vector2d N {
            get {
                return (Grand.Vector2d)Data;
            }
        }
        public Grand.Arc2d Arc {
            get {
                return (Grand.Arc2d)Data;
            }
        }
    }

    class LinkedEdge {
        PolyEdge StartEdge;
        PolyEdge EndEdge;
        Grand.Bound2d mBound;
        /// <summary>
        /// Applies the same cleanup and rejection rules as PointW.Create to PolyPoint input with
        /// PolyEdge nodes; the result keeps the first surviving node as StartEdge and its
        /// predecessor as EndEdge.
        /// </summary>
        internal static LinkedEdge Creator(IList<PolyPoint> pts) {
            if (pts == null || pts.Count < 2) {
                return null;
            }
            int end = pts.Count - 1;
            //保证第一个和最后一个不同
            while (end > 0 && EqualPoint(pts[end], pts[0])) {
                --end;
            }
            //保证相临的点不同且至少2个点
            while (end > 0 && EqualPoint(pts[end], pts[end - 1])) {
                --end;
            }
            if (end < 1) {
                return null;
            }
            // Each point gets its own PolyEdge, and the ring is closed last-to-first before the
            // others are linked forward.
            PolyEdge[] pws = new PolyEdge[end + 1];
            for (int i = 0; i <= end; ++i) {
                pws[i] = new PolyEdge(pts[i]);
            }
            pws[end].SetNext(pws[0]);
            for (int i = end - 1; i >= 0; --i) {
                pws[i].SetNext(pws[i + 1]);
            }
            PolyEdge start = pws[0];
            PolyEdge fe = start;
            PolyEdge end1 = start;
            while (true) {
                if (EqualPoint(fe.Point, fe.Next.Point)) {
                    if (fe == fe.Next) {
                        break;
                    }
                    if (fe == start) {
                        start = fe.Next;
                    }
                    fe = fe.Remove();
                    end1 = fe;
                }
                else {
                    if (fe.Prev == fe.Next) {
                        break;
                    }
                    // Collinear removal steps back to the predecessor because its successor just
                    // changed.
                    if (IsCollinear(fe.Prev.Point, fe.Point, fe.Next.Point)) {
                        if (fe == start) {
                            start = fe.Next;
                        }
                        fe = fe.Remove();
                        fe = fe.Prev;
                        end1 = fe;
                    }
                    else {
                        fe = fe.Next;
                        if (fe == end1) {
                            break;
                        }
                    }
                }
            }
            if (fe.Prev == fe.Next && fe.Point.C == 0 && fe.Next.Point.C == 0) {
                return null;
            }
            if (fe.Prev == fe.Next) {
                if (fe.Point.C == 0 && fe.Next.Point.C == 0) {
                    return null;
                }
                if (fe.Point.C != 0 && fe.Next.Point.C != 0 && fe.Point.C == -fe.Next.Point.C) {
                    return null;
                }
            }
            // Each edge's Data is set only here, once the ring has its final shape.
            fe = start;
            do {
                fe.InitEdge();
                fe = fe.Next;
            } while (fe != start);
            LinkedEdge le = new LinkedEdge();
            le.StartEdge = start;
            le.EndEdge = start.Prev;
            return le;
        }


        /// <summary>
        /// Applies the same one-unit rule as PointW.Equal: a per-axis check, then a squared
        /// distance of at most 1.
        /// </summary>
        internal static bool EqualPoint(PolyPoint p1, PolyPoint p2) {
            Grand.Vector2d d = (p1 - p2);
            if (Math.Abs(d.X) > 1 || Math.Abs(d.Y) > 1) {
                return false;
            }
            return d.X * d.X + d.Y * d.Y <= 1;
        }

        static bool IsCollinear(PolyPoint p1, PolyPoint p2, PolyPoint p3) {
            if (p1.C != 0 || p2.C != 0) {
                return false;
            }
            return (p1.Y - p2.Y) * (p2.X - p3.X) - (p1.X - p2.X) * (p2.Y - p3.Y) == 0;
        }
        internal void Division(LinkedEdge es) {

        }
        void DivisionEdge(LinkedEdge es) {

        }
    }
}
