/*
 * Triangulates a simple polygon given as a point list, either cutting off a corner as a triangle
 * or splitting along a diagonal. Creator links one Edge node per point into a circular doubly
 * linked ring, and Area walks that ring with the shoelace formula. FF starts the recursive FG,
 * which repeatedly takes the lowest vertex and either cuts it off or splits the ring at the
 * nearest vertex lying inside that corner. FG rewires Prev and Next links in place and restores
 * each one on the way back, so the ring is as before once FF returns.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Grand;

namespace BasePlate
{
    class Contour
    {
        /// <summary>
        /// Nodes in input order; FF starts the triangulation at index 0.
        /// </summary>
        private Edge[] Edges;

        [MethodImpl(MethodImplOptions.NoInlining)]
        private Contour(Edge[] es)
        {
            Edges = es;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Contour Creator(IList<Point2d> pts)
        {
            // A ring needs at least three nodes, so null or shorter input yields null rather than
            // a contour.
            if (pts == null || pts.Count < 3)
            {
                return null;
            }
            int num = pts.Count - 1;
            Edge[] array = new Edge[pts.Count];
            array[0] = new Edge(pts[0], null, null);
            array[num] = new Edge(pts[num], null, array[0]);
            array[0].Prev = array[num];
            // Links the middle nodes forward. For three points num is 2, so the loop runs once (i
            // = 1), and the two lines after it join node 1 to node 2, giving the ring 0→1→2→0.
            for (int i = 1; i < num; i++)
            {
                array[i] = new Edge(pts[i], array[i - 1], null);
                array[i - 1].Next = array[i];
            }
            array[num].Prev = array[num - 1];
            array[num - 1].Next = array[num];
            return new Contour(array);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public double Area()
        {
            if (Edges == null || Edges.Length < 2)
            {
                return 0.0;
            }
            Edge edge = Edges[0];
            Edge edge2 = edge;
            double num = 0.0;
            do
            {
                // Each term is the trapezoid under the side from Prev to this node. For the square
                // (0,0),(1,0),(1,1),(0,1), only node (1,1) contributes: (1+1)*(0-1) = -2, so the
                // result is 1.
                num += (edge.Prev.X + edge.X) * (edge.Prev.Y - edge.Y);
                edge = edge.Next;
            }
            while (!edge.Equals(edge2));
            // Negated so that counter-clockwise input gives a positive area and clockwise input a
            // negative one.
            return -num * 0.5;
        }

        /// <summary>
        /// Returns the node with the smallest Y, breaking ties by the smallest X; among equal nodes
        /// the first one met, starting at startOp, wins.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Edge MinPoint(Edge startOp)
        {
            Edge edge = startOp.Next;
            Edge edge2 = startOp;
            while (!edge.Equals(startOp))
            {
                if (edge.Y < edge2.Y || (edge.Y == edge2.Y && edge.X < edge2.X))
                {
                    edge2 = edge;
                }
                edge = edge.Next;
            }
            return edge2;
        }

        /// <summary>
        /// Reduces the % product of two vectors to its sign: 1, -1 or 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static int Contains(Vector2d v, Vector2d v2)
        {
            double num = v % v2;
            if (num > 0.0)
            {
                return 1;
            }
            if (num < 0.0)
            {
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// Tests whether f lies inside the corner at e formed with its Prev and Next. The direction
        /// e→f must fall strictly between the two side directions, with neither collinear. The
        /// chord test against Prev→Next must then be zero or agree with num, so a point on the
        /// chord still counts.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool Contains(Edge e, Edge f)
        {
            Vector2d v = f.Point - e.Point;
            int num = Contains(e.Prev.Point - e.Point, v);
            int num2 = Contains(e.Next.Point - e.Point, v);
            if (num == num2 || num == 0 || num2 == 0)
            {
                return false;
            }
            int num3 = Contains(e.Next.Point - e.Prev.Point, f.Point - e.Prev.Point);
            return num3 == 0 || num3 == num;
        }

        /// <summary>
        /// Returns the vertex nearest to e by squared distance among those Contains accepts. The
        /// scan runs from e.Next.Next up to but not including e.Prev, so the neighbours are never
        /// candidates. It returns null when none qualifies, and on equal distances it keeps the
        /// first one found.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Edge ContainsPoint(Edge e)
        {
            bool flag = false;
            Edge result = null;
            double num = 0.0;
            Edge edge = e.Next.Next;
            Edge edge2 = e.Prev;
            while (!edge2.Equals(edge))
            {
                if (Contains(e, edge))
                {
                    double num2 = (edge.Point - e.Point).LengthSqrd();
                    if (flag)
                    {
                        if (num2 < num)
                        {
                            result = edge;
                            num = num2;
                        }
                    }
                    else
                    {
                        flag = true;
                        result = edge;
                        num = num2;
                    }
                }
                edge = edge.Next;
            }
            return result;
        }

        /// <summary>
        /// Appends the triangles of the ring through e to fas, each as Prev, vertex, Next. Every
        /// branch undoes its relinking after recursing, because callers save and restore neighbour
        /// links around their own calls and rely on finding the ring unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void FG(Edge e, List<Point2d[]> fas)
        {
            // Three nodes left: the ring itself is the last triangle.
            if (e.Next.Next.Equals(e.Prev))
            {
                fas.Add(new Point2d[] { e.Prev.Point, e.Point, e.Next.Point });
                return;
            }
            // The lowest vertex of a simple polygon is convex, so it is the corner to cut.
            e = MinPoint(e);
            Edge edge = ContainsPoint(e);
            // No vertex lies in the corner, so it is an ear: emit it, unlink e, and triangulate
            // the smaller ring from e.Prev.
            if (edge == null)
            {
                fas.Add(new Point2d[] { e.Prev.Point, e.Point, e.Next.Point });
                e.Prev.Next = e.Next;
                e.Next.Prev = e.Prev;
                FG(e.Prev, fas);
                // Relinks e so the ring is as the caller left it.
                e.Prev.Next = e;
                e.Next.Prev = e;
                return;
            }
            // A vertex lies inside the corner, so the ring is split along the diagonal e–edge.
            // Pointing e.Next at edge gives the ring e→edge→…→e.Prev→e.
            Edge next = e.Next;
            Edge prev = edge.Prev;
            e.Next = edge;
            edge.Prev = e;
            FG(e, fas);
            e.Next = next;
            edge.Prev = prev;
            // Links are read again after the restore, so the second half, e→original
            // e.Next→…→edge→e, is built from the unsplit ring.
            next = edge.Next;
            prev = e.Prev;
            edge.Next = e;
            e.Prev = edge;
            FG(e, fas);
            edge.Next = next;
            e.Prev = prev;
        }

        /// <summary>
        /// Appends one point triple per triangle to fas without clearing it.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void FF(List<Point2d[]> fas)
        {
            FG(Edges[0], fas);
        }
    }
}
