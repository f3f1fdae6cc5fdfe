/*
 * Turns a list of 2D points into a cleaned closed ring and computes signed areas. Creator trims
 * repeats of the first point from the tail and links the rest into a circular doubly linked list
 * of pEdge nodes. It then walks the ring, dropping nodes that coincide with their successor or sit
 * collinear between their neighbours, within the tolerances passed in. It returns null when fewer
 * than three nodes survive; otherwise ToList, ToArray and the instance Area walk the ring from
 * StartEdge.
 */
using System.Collections.Generic;
using System;
using Grand;
namespace Snow {
    public class CalPolygon {
        public static CalPolygon Creator(IList<Grand.Point2d> pts, double accEqual = 0, double accCollinear = 0) {
            if (pts == null || pts.Count < 2) {
                return null;
            }
            // Example: [A, B, C, A] ends with a copy of A, so end drops to 2 and only A, B and C
            // are linked; repeats in the middle are left for the walk below.
            int end = pts.Count - 1;
            //保证第一个和最后一个不同
            while (end > 0 && EqualPoint(pts[end], pts[0], accEqual)) {
                --end;
            }
            //保证相临的点不同且至少2个点
            while (end > 0 && EqualPoint(pts[end], pts[end - 1], accEqual)) {
                --end;
            }
            if (end < 1) {
                return null;
            }
            pEdge[] pws = new pEdge[end + 1];
            for (int i = 0; i <= end; ++i) {
                pws[i] = new pEdge(pts[i]);
            }
            // The last node is linked back to the first before the others, so the list is circular
            // as soon as the loop finishes.
            pws[end].SetNext(pws[0]);
            for (int i = end - 1; i >= 0; --i) {
                pws[i].SetNext(pws[i + 1]);
            }
            pEdge start = pws[0];
            pEdge fe = start;
            pEdge end1 = start;
            // The walk stops once fe comes round to end1 with no removal in between; each removal
            // moves end1 to the current node, which restarts the count of a full pass.
            while (true) {
                if (EqualPoint(fe.Point, fe.Next.Point, accEqual)) {
                    // A single remaining node is its own successor, so stop before removing it.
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
                    // With two nodes, each is the other's Prev and Next and no collinear test is
                    // possible, so stop.
                    if (fe.Prev == fe.Next) {
                        break;
                    }
                    if (IsCollinear(fe.Prev.Point, fe.Point, fe.Next.Point, accCollinear)) {
                        if (fe == start) {
                            start = fe.Next;
                        }
                        fe = fe.Remove();
                        // Remove returns the successor and sets its Prev to the removed node's
                        // predecessor; stepping back to that predecessor rechecks it against its
                        // new neighbour.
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
            // A ring reduced to one or two nodes encloses no area and yields null.
            if (fe.Prev == fe.Next) {
                return null;
            }
            fe = start;
            do {
                fe.InitEdge();
                fe = fe.Next;
            } while (fe != start);
            CalPolygon le = new CalPolygon();
            le.StartEdge = start;
            le.EndEdge = start.Prev;
            return le;
        }


        /// <summary>
        /// With accEqual 0 the coordinates must match exactly; otherwise a per-axis check comes
        /// before the distance test, so with accEqual 1 the offset (0.8, 0.8) passes the box but
        /// fails because 1.28 &gt; 1.
        /// </summary>
        internal static bool EqualPoint(Grand.Point2d p1, Grand.Point2d p2, double accEqual) {
            if (accEqual == 0) {
                return p1.X == p2.X && p1.Y == p2.Y;
            }
            Grand.Vector2d d = (p1 - p2);
            if (Math.Abs(d.X) > accEqual || Math.Abs(d.Y) > accEqual) {
                return false;
            }
            return d.X * d.X + d.Y * d.Y <= accEqual * accEqual;
        }

        /// <summary>
        /// With accCollinear 0 the cross product must be exactly zero; otherwise p3 - p1 is
        /// projected onto v.Rotate90().Normal(), and the points count as collinear when that
        /// projection's magnitude is at most accCollinear.
        /// </summary>
        static bool IsCollinear(Grand.Point2d p1, Grand.Point2d p2, Grand.Point2d p3, double accCollinear) {
            if (accCollinear == 0) {
                return (p1.Y - p2.Y) * (p2.X - p3.X) - (p1.X - p2.X) * (p2.Y - p3.Y) == 0;
            }
            Grand.Vector2d v = p2 - p1;
            Grand.Vector2d p12 = v.Rotate90().Normal();
            double d12 = p12 * (p3 - p1);
            if (Math.Abs(d12) > accCollinear) {
                return false;
            }
            return true;
        }
        private class pEdge {
            public Grand.Point2d Point;
            public pEdge Prev;
            public pEdge Next;
            internal pEdge(Grand.Point2d pt) {
                Point = pt;
            }
            internal void SetNext(pEdge e) {
                this.Next = e;
                e.Prev = this;
            }

            /// <summary>
            /// Unlinks this node and returns its successor; the removed node's own Prev and Next
            /// are left unchanged.
            /// </summary>
            internal pEdge Remove() {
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
        }
        pEdge StartEdge;
        pEdge EndEdge;

        public bool IsEmpty {
            get {
                return this.StartEdge == null;
            }
        }
        /// <summary>
        /// Throws on an empty polygon rather than returning an empty list.
        /// </summary>
        public List<Grand.Point2d> ToList() {
            if (this.StartEdge == null) {
                throw new Exception("CalPolygon:不能为空");
            }
            List<Grand.Point2d> o = new List<Grand.Point2d>();
            pEdge e = this.StartEdge;
            do {
                o.Add(e.Point);
                e = e.Next;
            } while(e!= this.StartEdge);
            return o;
        }
        public Grand.Point2d[] ToArray() {
            return this.ToList().ToArray();
        }

        /// <summary>
        /// Shoelace sum over each edge from Prev to the node: a unit square listed
        /// counterclockwise, (0,0), (1,0), (1,1), (0,1), gives -1, so counterclockwise rings come
        /// out negative.
        /// </summary>
        public double Area() {//有向面积
            pEdge pe = this.StartEdge;
            if (pe == null) {
                return 0;
            }
            else {
                double s = 0;
                do {
                    s += (pe.Prev.Point.X + pe.Point.X) * (pe.Prev.Point.Y - pe.Point.Y);
                    pe = pe.Next;
                } while(pe!= this.StartEdge);
                return s*0.5;
            }
        }
        /// <summary>
        /// Same sum over a raw list, starting with the closing edge from the last point to the
        /// first; points are not deduplicated, and fewer than three give 0.
        /// </summary>
        public static double Area(IList<Grand.Point2d> pts) {
            if (pts == null || pts.Count<3) {
                return 0;
            }
            double s = (pts[pts.Count - 1].X + pts[0].X) * (pts[pts.Count - 1].Y - pts[0].Y);
            for (int i = 1; i < pts.Count; ++i) {
                s += (pts[i - 1].X + pts[i].X) * (pts[i - 1].Y - pts[i].Y);
            }
            return s * 0.5;
        }
    }

}
