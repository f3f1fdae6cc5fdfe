/*
 * Triangulates a polygon given as 3D points and emits each triangle as three glVertex3d calls
 * inside a single glBegin(GL_TRIANGLES) and glEnd pair. Creator links the points into a circular,
 * doubly linked ring of SEdge nodes. Fen clips the corner at the lowest node (by Z, then Y, then
 * X) when no other node lies in its triangle. Otherwise Cutting splits the ring along the diagonal
 * to the blocking node that lies farthest from the line through the corner's neighbours. Cutting
 * uses the same nodes for both halves by saving and restoring links, so the first half must be
 * fully processed before the second is relinked.
 */
using System.Collections.Generic;
using System.Linq;
using Grand;

namespace Snow
{
    /// <summary>
    /// 多边形分割算法
    /// </summary>
    internal class Separate3D
    {
        /// <summary>
        /// When the input yields no ring, nothing is emitted, not even glBegin.
        /// </summary>
        internal void Draw(IList<Point3d> pts)
        {
            var e = this.Creator(pts);
            if (e == null) return;

            GL.glBegin(GL.GL_TRIANGLES);
            Fen(e, true);
            GL.glEnd();
        }

        private SEdge Creator(IList<Point3d> pts)
        {
            if (pts == null || pts.Count < 3) return null;

            // Only trailing points are trimmed: those equal to the first point, then repeats of
            // their predecessor. Example: A,B,C,A gives count 2 and a ring of three. A,B,A gives
            // count 1, so Creator returns null.
            int count = pts.Count - 1;

            while (count > 0 && pts[count] == pts[0]) count--;
            while (count > 0 && pts[count] == pts[count - 1]) count--;

            if (count < 2) return null;

            // All nodes are created before any linking, so SetNew can point each node at
            // neighbours that already exist. The first and last nodes close the ring.
            var list = new List<SEdge>(count + 1);
            for (int i = 0; i <= count; i++) list.Add(new SEdge());

            list[0].SetNew(0, pts[0], list[count], list[1]);
            list[count].SetNew(count, pts[count], list[count - 1], list[0]);
            for (int i = count - 1; i >= 1; i--)
                list[i].SetNew(i, pts[i], list[i - 1], list[i + 1]);

            return list[0];
        }

        /// <summary>
        /// One triangle in ring order: Prev, this node, Next.
        /// </summary>
        private void Draw(SEdge e)
        {
            GL.glVertex3d(e.Prev.Point.X, e.Prev.Point.Y, e.Prev.Point.Z);
            GL.glVertex3d(e.Point.X, e.Point.Y, e.Point.Z);
            GL.glVertex3d(e.Next.Point.X, e.Next.Point.Y, e.Next.Point.Z);
        }

        /// <summary>
        /// With find false, which is used only right after a split, e itself is the corner and no
        /// search for the lowest node is made. After an ear is clipped, the search resumes.
        /// </summary>
        private void Fen(SEdge e, bool find)
        {
            // Prev equal to Next.Next means exactly three nodes remain, so this is the final
            // triangle.
            if (e.IsOne)
            {
                Draw(e);
                return;
            }

            var v = find ? e.GetTip() : e;
            var o = v.Contains();
            if (o == null)
            {
                Draw(v);

                // Delete returns v's successor, and GetTip then searches the shortened ring from
                // there.
                Fen(v.Delete(), true);
            }
            else
                Cutting(v, o);
        }

        private void Cutting(SEdge e1, SEdge e2)
        {
            // The first half is e1, e2, e2.Next, and so on back to e1. pn and pp keep e1's old
            // successor and e2's old predecessor, because Delete calls in that half can rewrite
            // e1.Next and e2.Prev.
            var pn = e1.Next;
            var pp = e2.Prev;
            e1.Next = e2;
            e2.Prev = e1;
            Fen(e1, false);

            // The nodes from pn to pp are not touched by the first half and still link to e1 and
            // e2, so these four assignments rebuild the ring e1, pn … pp, e2. Example: ring 0..5
            // with e1=0 and e2=3 is handled as 0,3,4,5 and then 0,1,2,3.
            e1.Next = pn;
            e2.Prev = pp;
            e1.Prev = e2;
            e2.Next = e1;
            Fen(e1, false);
        }

        private class SEdge
        {
            public SEdge Prev;
            public SEdge Next;
            public Point3d Point;
            public int Index;

            /// <summary>
            /// Widens each bound in PointinTriangle, so points on an edge, or past it by up to this
            /// margin in barycentric terms, count as inside.
            /// </summary>
            static double WC = 0.0000000001;

            public void SetNew(int index, Point3d pt, SEdge p, SEdge n)
            {
                Point = pt;
                Prev = p;
                Next = n;
                Index = index;
            }

            /// <summary>
            /// Walks once round the ring by Next and compares nodes by reference, since Equals is
            /// not overridden.
            /// </summary>
            public SEdge GetTip()
            {
                var min = this;
                for (var tmp = Next; !tmp.Equals(this); tmp = tmp.Next)
                {
                    min = PickOn(min, tmp);
                }
                return min;
            }

            /// <summary>
            /// Lowest Z, then Y, then X. On an exact tie a, the earlier node, is kept because of
            /// the &lt;=.
            /// </summary>
            private SEdge PickOn(SEdge a, SEdge b)
            {
                if (a.Point.Z < b.Point.Z)
                    return a;
                if (b.Point.Z < a.Point.Z)
                    return b;

                if (a.Point.Y < b.Point.Y)
                    return a;
                if (b.Point.Y < a.Point.Y)
                    return b;

                if (a.Point.X <= b.Point.X)
                    return a;

                return b;
            }

            public bool IsOne { get { return Prev.Equals(Next.Next); } }

            /// <summary>
            /// Skips the corner and its two neighbours. Among the nodes inside the corner's
            /// triangle it keeps the one with the largest FromEdge, and the first one found wins a
            /// tie.
            /// </summary>
            public SEdge Contains()
            {
                SEdge rt = null;
                for (var tmp = Next.Next; !tmp.Equals(Prev); tmp = tmp.Next)
                {
                    if (Contains(tmp))
                    {
                        if (rt == null)
                            rt = tmp;
                        else
                        {
                            if (FromEdge(tmp) > FromEdge(rt))
                                rt = tmp;
                        }
                    }
                }
                return rt;
            }
            private bool Contains(SEdge e)
            {
                // The corner this is passed as A, the point from which the triangle's coordinates
                // are measured.
                return PointinTriangle(this.Point, this.Next.Point, this.Prev.Point, e.Point);
            }

            /// <summary>
            /// Squared distance of e from the line through Prev and Next.
            /// </summary>
            private double FromEdge(SEdge e)
            {
                var d = this.Next.Point - this.Prev.Point;
                var w = e.Point - this.Prev.Point;
                var t = w * d;
                // Example: Prev (0,0,0), Next (2,0,0) and e (1,3,0) give t 2, |w|² 10 and t²/|d|²
                // 1, so the result is 9, which is 3 squared.
                return w.LengthSqrd() - t * t / d.LengthSqrd();
            }

            /// <summary>
            /// Solves P − A = u(C − A) + v(B − A) through dot products of the edge vectors. P
            /// counts as inside when u and v each lie in [0,1] and u+v is at most 1, with every
            /// bound widened by WC. A point off the triangle's plane is judged by its projection
            /// onto that plane.
            /// </summary>
            private bool PointinTriangle(Point3d A, Point3d B, Point3d C, Point3d P)
            {
                var v0 = C - A;
                var v1 = B - A;
                var v2 = P - A;

                var dot00 = v0 * v0;
                var dot01 = v0 * v1;
                var dot02 = v0 * v2;
                var dot11 = v1 * v1;
                var dot12 = v1 * v2;
                var inverDeno = 1 / (dot00 * dot11 - dot01 * dot01);
                var u = (dot11 * dot02 - dot01 * dot12) * inverDeno;
                if (u < -WC || u > 1 + WC)
                    return false;

                var v = (dot00 * dot12 - dot01 * dot02) * inverDeno;
                if (v < -WC || v > 1 + WC)
                    return false;

                return u + v <= 1 + WC;
            }

            /// <summary>
            /// Unlinks this node, though its own Prev and Next still point into the ring.
            /// </summary>
            public SEdge Delete()
            {
                this.Prev.Next = this.Next;
                this.Next.Prev = this.Prev;
                return this.Next;
            }

        }

    }
}
