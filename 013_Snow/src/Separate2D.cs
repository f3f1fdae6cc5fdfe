/*
 * Triangulates a simple polygon given as 2D points and emits each triangle as three glVertex2d
 * calls inside a single glBegin(GL_TRIANGLES) and glEnd pair. Creator links the points into a
 * circular, doubly linked ring of SEdge nodes. Fen clips corners off that ring one at a time. When
 * another vertex blocks a corner, Cutting splits the ring in two along a diagonal, and Fen then
 * handles each half. Every Draw call builds a fresh ring and the class holds no fields, so nothing
 * carries over from one call to the next.
 */
using System.Collections.Generic;
using System.Linq;
using Grand;

namespace Snow
{
    /// <summary>
    /// 多边形分割算法
    /// </summary>
    internal class Separate2D
    {
        /// <summary>
        /// When the input yields no ring, nothing is emitted, not even glBegin. Otherwise every
        /// triangle that Fen finds goes inside the one glBegin/glEnd pair.
        /// </summary>
        internal void Draw(IList<Point2d> pts)
        {
            var e = this.Creator(pts);
            if (e == null) return;

            GL.glBegin(GL.GL_TRIANGLES);
            Fen(e);
            GL.glEnd();
        }

        private SEdge Creator(IList<Point2d> pts)
        {
            if (pts == null || pts.Count < 3) return null;

            // Only the tail is trimmed: first the points equal to the first point (a closing
            // point), then repeats of the point before them, so repeats elsewhere stay in the
            // ring. Example: A,B,C,A gives count 2 and the ring A,B,C. A,B,A gives count 1 and
            // null, because fewer than three points remain.
            int count = pts.Count - 1;

            while (count > 0 && pts[count] == pts[0]) count--;
            while (count > 0 && pts[count] == pts[count - 1]) count--;

            if (count < 2) return null;

            // All nodes exist before any SetNew call, so each node can be linked to neighbours
            // that are already built. Node 0 and node count close the ring: the first node's Prev
            // is the last node.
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
            GL.glVertex2d(e.Prev.Point.X, e.Prev.Point.Y);
            GL.glVertex2d(e.Point.X, e.Point.Y);
            GL.glVertex2d(e.Next.Point.X, e.Next.Point.Y);
        }

        /// <summary>
        /// Clips the lowest, then leftmost vertex when no other vertex lies in its corner triangle;
        /// that extreme vertex is always convex. Otherwise the ring is split along the diagonal to
        /// the one of them farthest from the line through the tip's neighbours. Recursion deepens
        /// by one frame per clipped ear.
        /// </summary>
        private void Fen(SEdge e)
        {
            // Prev equal to Next.Next means the ring has exactly three nodes, so this is the last
            // triangle.
            if (e.IsOne)
            {
                Draw(e);
                return;
            }
            var v = e.GetTip();
            var o = v.Contains();
            if (o == null)
            {
                Draw(v);
                // Delete leaves v's own links intact and returns its successor. Any start node
                // works here, because GetTip searches the whole ring again.
                Fen(v.Delete());
            }
            else
                Cutting(v, o);
        }

        private void Cutting(SEdge e1, SEdge e2)
        {
            // Copies a (of e1) and b (of e2) let each end of the diagonal sit in two rings at
            // once. Example: ring 0..5 split at e1=0 and e2=3 leaves 0,3,4,5 reachable from e1 and
            // copies of 0,1,2,3 reachable from a.
            var a = new SEdge();
            var b = new SEdge();
            a.SetNew(e1.Index, e1.Point, b, e1.Next);
            b.SetNew(e2.Index, e2.Point, e2.Prev, a);

            // Without this relinking, walking from e1's old successor or e2's old predecessor
            // would still lead into the other ring.
            a.Next.Prev = a;
            b.Prev.Next = b;

            // This must come after a and b are built, because a takes e1.Next before it is
            // overwritten here.
            e1.Next = e2;
            e2.Prev = e1;

            Fen(e1);
            Fen(a);
        }

        private class SEdge
        {
            public SEdge Prev;
            public SEdge Next;
            public Point2d Point;
            public int Index;

            public void SetNew(int index, Point2d pt, SEdge p, SEdge n)
            {
                Point = pt;
                Prev = p;
                Next = n;
                Index = index;
            }

            /// <summary>
            /// Walks once round the ring by Next and keeps the node that PickOn prefers. Equals is
            /// not overridden in SEdge, so the comparison is by reference.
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
            /// Lower Y wins, then lower X. On an exact tie b, the later node, wins.
            /// </summary>
            private SEdge PickOn(SEdge a, SEdge b)
            {
                if (a.Point.Y < b.Point.Y)
                    return a;
                if (b.Point.Y < a.Point.Y)
                    return b;

                if (a.Point.X < b.Point.X)
                    return a;

                return b;
            }

            public bool IsOne { get { return Prev.Equals(Next.Next); } }

            /// <summary>
            /// Tests every node except this corner and its two neighbours; in a ring of four only
            /// the opposite node is tested. Among the hits it keeps the largest Depth, breaking
            /// ties by the shorter squared distance to the corner. A null result means the corner
            /// can be clipped.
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
                            var w1 = this.Point - tmp.Point;
                            double d1 = Depth(tmp), d2 = Depth(rt);
                            if (d1 > d2 || (d1 == d2 && w1.LengthSqrd() < (this.Point - rt.Point).LengthSqrd()))
                                rt = tmp;
                        }
                    }
                }
                return rt;
            }
            private double Depth(SEdge e)
            {
                // Squaring makes the sign of c irrelevant, so only its size ranks candidates.
                double c = (Next.Point - Prev.Point) % (e.Point - Prev.Point);
                return c * c;
            }
            /// <summary>
            /// Only whether s1, s2 and s3 are zero or equal matters. All three equal and nonzero
            /// counts as inside, and so does one zero with the other two equal. All three zero
            /// counts as outside.
            /// </summary>
            private bool Contains(SEdge e)
            {
                int s1, s2, s3;
                var v1 = this.Point - this.Prev.Point;
                s1 = v1.Position(e.Point - this.Prev.Point);


                var v2 = this.Next.Point - this.Point;
                s2 = v2.Position(e.Point - this.Point);


                s3 = (this.Prev.Point - this.Next.Point).Position(e.Point - this.Next.Point);

                if (s1 == 0 && s2 == 0 && s3 == 0) return false;
                if (s1 != 0 && s1 == s2 && s2 == s3) return true;
                if (s1 == 0 && s2 == s3) return true;
                if (s2 == 0 && s1 == s3) return true;
                if (s3 == 0 && s1 == s2) return true;

                return false;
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
