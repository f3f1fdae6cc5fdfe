/*
 * Builds a network of straight edges from line segments and answers point-placement queries
 * against it. Add snaps each segment's ends to existing vertices within a distance of 1. AddEdge
 * then splits the new segment and existing edges wherever they touch, overlap or cross, so the
 * pieces meet at shared vertices. Query first strips dangling chains from the network, then builds
 * a left-to-right chain of vertical lines and slabs, one line at each distinct vertex X, and files
 * every edge as sorted spans. Query.Place walks that chain to the point and, when it falls between
 * two spans, sets bits in the sideFlags of the edges below and above it; those flags are its only
 * output, and they are cleared each time a Query is built.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
namespace Forming
{
    public class Network
    {
        /// <summary>
        /// A snapped point with a symmetric adjacency list; IsNear and IsCoincident treat two
        /// locations within distance 1 as the same.
        /// </summary>
        class Vertex
        {
            /// <summary>
            /// Set to 1 by Prune on vertices of dangling chains; PruneDangling then drops such
            /// vertices and every edge touching them.
            /// </summary>
            public int markedForRemoval;
            private float x;
            private float y;
            /// <summary>
            /// Kept symmetric and duplicate-free by Connect and Disconnect, so its Count is the
            /// vertex degree.
            /// </summary>
            private List<Vertex> neighbors;
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public Vertex(float x, float y)
            {
                neighbors = new List<Vertex>(4);
                SetX(x);
                SetY(y);
                markedForRemoval = 0;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public Vertex(Pointf point)
            {
                neighbors = new List<Vertex>(4);
                SetX(point.X);
                SetY(point.Y);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public float X()
            {
                return x;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void SetX(float value)
            {
                // NaN is stored as 0, so distance and side tests never read a NaN coordinate from
                // a vertex.
                x = (float.IsNaN(value) == true ? 0 : value);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public float Y()
            {
                return y;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void SetY(float value)
            {
                y = (float.IsNaN(value) == true ? 0 : value);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public bool IsNear(Pointf point)
            {
                float dx = Math.Abs(point.X - X());
                float dy = Math.Abs(point.Y - Y());
                // Cheap per-axis reject: a difference of 1 or more on either axis is never near,
                // even along a single axis.
                if (dx >= 1f || dy >= 1f)
                    return false;
                // Otherwise near means squared distance at most 1: dx = dy = 0.6 gives 0.72 and
                // merges, while 0.9 and 0.9 give 1.62 and do not.
                if (dx * dx + dy * dy > 1f)
                    return false;
                else
                    return true;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public bool IsCoincident(Vertex other)
            {
                float dx = Math.Abs(other.X() - X());
                float dy = Math.Abs(other.Y() - Y());
                if (dx >= 1f || dy >= 1f)
                    return false;
                if (dx * dx + dy * dy > 1f)
                    return false;
                else
                    return true;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public static explicit operator Pointf(Vertex vertex)
            {
                return new Pointf(vertex.x, vertex.y);
            }
            /// <summary>
            /// Adds the link on both sides, skipping any side already present, so repeated calls
            /// leave the lists unchanged.
            /// </summary>
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Connect(Vertex other)
            {
                if (neighbors.Contains(other) == false)
                    neighbors.Add(other);
                if (other.neighbors.Contains(this) == false)
                    other.neighbors.Add(this);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Disconnect(Vertex other)
            {
                neighbors.Remove(other);
                other.neighbors.Remove(this);
            }
            /// <summary>
            /// A vertex of degree exactly 1 is marked, cut from its only neighbour, and that
            /// neighbour is tried next, since losing the link may leave it with degree 1 too. The
            /// walk stops at a marked vertex or one of degree 0 or at least 2. The far end of an
            /// isolated edge ends with degree 0 and stays unmarked.
            /// </summary>
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Prune() 
            {
                if (markedForRemoval > 0 || Degree() != 1)
                    return;
                markedForRemoval = 1;
                Vertex neighbor = neighbors[0];
                Disconnect(neighbor);
                neighbor.Prune();
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public int Degree()
            {
                return neighbors.Count;
            }
        }

        /// <summary>
        /// A segment between two vertices with a fixed orientation and a direction from Normal().
        /// The constructor links the two vertices, and SetStart and SetEnd move that link, so
        /// vertex degrees follow the edge list.
        /// </summary>
        class Edge
        {
            /// <summary>
            /// Bits set by Slab.Locate: 2 when a placed point lay just above this edge's span, 1
            /// when just below it. The Query constructor resets it to 0.
            /// </summary>
            public int sideFlags;
            Vertex start;
            Vertex end;
            Vectorf direction;
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public Edge(Vertex first, Vertex second)
            {
                start = first;
                end = second;
                // Start gets the smaller X, or the smaller Y for a vertical segment, so a nonzero
                // direction points right or straight up. For (5,3) to (2,7) the raw direction
                // (-3,4) has X < 0, so the ends swap and it becomes (3,-4). The Insert and YAt
                // code relies on this order.
                Vectorf dir = new Vectorf(second.X() - first.X(), second.Y() - first.Y());
                if (dir.X < 0 || (dir.X == 0 && dir.Y < 0))
                {
                    start = second;
                    end = first;
                    dir = -dir;
                }
                dir = dir.Normal();
                direction = dir;

                start.Connect(end);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public Vertex Start()
            {
                return start;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void SetStart(Vertex vertex)
            {
                start.Disconnect(end);
                start = vertex;
                start.Connect(end);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public Vertex End()
            {
                return end;
            }
            /// <summary>
            /// Moves the link to the new end. The direction is not recomputed, so callers pass a
            /// vertex between start and end, as AddEdge's splits do; this keeps Length and YAt
            /// consistent.
            /// </summary>
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void SetEnd(Vertex vertex)
            {
                start.Disconnect(end);
                end = vertex;
                start.Connect(end);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public Vectorf Normal2()
            {
                return direction;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public float Length()
            {
                // Projection of end minus start on the stored direction. For (0,0) to (3,4) with
                // direction (0.6, 0.8), this gives 5.
                return direction.X * (end.X() - start.X()) + direction.Y * (end.Y() - start.Y());
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public float YAt(float x)
            {
                // Steps from start along direction to the given X. direction.X is 0 only for
                // vertical edges. Every vertex X is a line between slabs, so a vertical edge never
                // lies strictly inside a slab, and Slab.Insert never calls this for one.
                float k = (x - start.X()) / direction.X;
                return start.Y() + direction.Y * k;
            }
        }

        /// <summary>
        /// One edge's part inside a slab or on a vertical line. low and high are its Y at the
        /// slab's left and right X, or the start and end Y of a vertical edge.
        /// </summary>
        class Span
        {
            public float low;
            public float high;
            public Edge edge;
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public Span(float low, float high, Edge edge)
            {
                this.low = low;
                this.high = high;
                this.edge = edge;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public int SideOf(Pointf point)
            {
                // Returns 1 above, -1 below and 0 on the span. Points above or below both ends are
                // settled without the product.
                if (point.Y < low && point.Y < high)
                    return -1;
                if (point.Y > low && point.Y > high)
                    return 1;
                if (low == high && point.Y == low)
                    return 0;
                // Otherwise the sign of the edge direction's R90 product with the offset from the
                // edge start decides, which is the same offset test AddEdge uses.
                float side = edge.Normal2().R90 * (point - (Pointf)edge.Start());
                return Sign(side);
            }
        }

        /// <summary>
        /// Three-way sign that treats values within 1e-9 of zero as 0; AddEdge reads 0 as lying on
        /// an edge's line.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] 
        static int Sign(float value)
        {
            if (value > -1e-9 && value < 1e-9)
                return 0;
            else if (value > 0)
                return 1;
            else
                return -1;
        }

        /// <summary>
        /// AddEdge appends split pieces to edges while scanning it, and PruneDangling removes from
        /// both lists.
        /// </summary>
        List<Vertex> vertices;
        List<Edge> edges;

        /// <summary>
        /// Linear scan that returns the first vertex within distance 1 of the point. A new vertex
        /// is appended only when none is near.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] 
        Vertex GetOrAddVertex(Pointf point)
        {
            foreach (Vertex existing in vertices)
            {
                if (existing.IsNear(point))
                    return existing;
            }

            Vertex created = new Vertex(point);
            vertices.Add(created);
            return created;
        }

        [MethodImpl(MethodImplOptions.NoInlining)] 
        public void Add(Pointf sp, Pointf ep)
        {
            // Snaps nearly axis-aligned segments: a change of at most 1 in X sets both X to the
            // smaller, so (10,5)-(10.8,20) becomes (10,5)-(10,20). Y is handled the same way.
            Vectorf delta = ep - sp;
            if (Math.Abs(delta.X) <= 1f)
                sp.X = ep.X = Math.Min(sp.X, ep.X);

            if (Math.Abs(delta.Y) <= 1f)
                sp.Y = ep.Y = Math.Min(sp.Y, ep.Y);

            Vertex startVertex = GetOrAddVertex(sp);
            Vertex endVertex = GetOrAddVertex(ep);

            AddEdge(startVertex, endVertex, 0);
        }

        /// <summary>
        /// Stores first-second, cutting it and existing edges so that touching, overlapping or
        /// crossing parts share vertices. Recursive calls pass index + 1 for pieces of a segment
        /// that was already tested against earlier edges; such pieces lie along that segment, so
        /// those edges need no retest.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] 
        void AddEdge(Vertex first, Vertex second, int startIndex)
        {
            // Vertex does not override Equals, so this skips only a segment whose two ends snapped
            // to the same vertex.
            if (first.Equals(second))
                return;
            Boundf bound = new Boundf((Pointf)first, (Pointf)second);

            // edges.Count is read on every pass, so pieces appended during this scan are tested
            // too.
            for (int index = startIndex; index < edges.Count; ++index)
            {
                Edge edge = edges[index];
                // An edge matching both ends, in either order, is a duplicate, so nothing is
                // added.
                if ((edge.Start().IsCoincident(first) && edge.End().IsCoincident(second)) ||
                    (edge.Start().IsCoincident(second) && edge.End().IsCoincident(first)))
                {
                    return;
                }
                // Edges whose bounds give an Intersect result of 0 are skipped before any side
                // test.
                if (bound.Intersect(new Boundf((Pointf)edge.Start(), (Pointf)edge.End())) == 0)
                    continue;

                // Signed offsets of the new ends across the edge's line. The crossing branch below
                // reuses them unchanged.
                float projFirst = edge.Normal2().R90 * ((Pointf)first - (Pointf)edge.Start());
                float projSecond = edge.Normal2().R90 * ((Pointf)second - (Pointf)edge.Start());

                int sideFirst = Sign(projFirst);
                int sideSecond = Sign(projSecond);
                // Both ends on the edge's line, so positions along it are compared: posFirst and
                // posSecond are -1 before the start, 0 within and 1 past the end. For edge
                // (0,0)-(10,0) and segment (4,0)-(15,0) they are 0 and 1, so the segment continues
                // as (10,0)-(15,0). A segment wholly before or past the edge moves on unchanged.
                if (sideFirst == 0 && sideSecond == 0)
                {
                    projFirst = edge.Normal2() * ((Pointf)first - (Pointf)edge.Start());
                    projSecond = edge.Normal2() * ((Pointf)second - (Pointf)edge.Start());

                    // Swaps the vertices with the projections, so each projection stays paired
                    // with its own end.
                    if (projFirst > projSecond)
                    {
                        Swap(ref projFirst, ref projSecond);
                        Swap<Vertex>(ref first, ref second);
                    }

                    float length = edge.Length();
                    int posFirst = projFirst < 0 ? -1 : (projFirst > length ? 1 : 0);
                    int posSecond = projSecond < 0 ? -1 : (projSecond > length ? 1 : 0);

                    if (posFirst == 0 && posSecond == 0)
                        return;
                    // The projections are ordered, so second lies past the end. Unless second is
                    // at the edge end, the overlap is dropped by starting the segment at the edge
                    // end.
                    if (posFirst == 0)
                    {
                        if (second.IsCoincident(edge.End()))
                            return;
                        if (posSecond == 1)
                            first = edge.End();
                    }
                    else if (posSecond == 0)
                    {
                        // Mirror case: first lies before the start. Unless it is at the edge
                        // start, the segment is cut back to end there.
                        if (first.IsCoincident(edge.Start()))
                            return;
                        if (posFirst == -1)
                            second = edge.Start();
                    }
                    else if (posFirst == -1 && posSecond == 1)
                    {
                        // The segment covers the edge with extra on both sides, so only the two
                        // outer parts are added.
                        AddEdge(first, edge.Start(), index + 1);
                        AddEdge(edge.End(), second, index + 1);
                        return;
                    }
                }
                else if (sideFirst != sideSecond)
                {
                    // An end that lies on the edge's line, strictly between its ends and at
                    // neither end vertex, splits the existing edge there. The far part is
                    // appended, and the scan goes on with the new segment unchanged.
                    if (sideFirst == 0)
                    {
                        if (first.IsCoincident(edge.Start()) == false && first.IsCoincident(edge.End()) == false)
                        {
                            projFirst = edge.Normal2() * ((Pointf)first - (Pointf)edge.Start());
                            // A projection in (0, Length) puts the touch point between the edge's
                            // ends rather than on the line's extension.
                            if (projFirst > 0 && projFirst < edge.Length())
                            {
                                edges.Add(new Edge(first, edge.End()));
                                edge.SetEnd(first);
                            }
                        }
                    }
                    else if (sideSecond == 0)
                    {
                        if (second.IsCoincident(edge.Start()) == false && second.IsCoincident(edge.End()) == false)
                        {
                            projFirst = edge.Normal2() * ((Pointf)second - (Pointf)edge.Start());
                            if (projFirst > 0 && projFirst < edge.Length())
                            {
                                edges.Add(new Edge(second, edge.End()));
                                edge.SetEnd(second);
                            }
                        }
                    }
                    else
                    {
                        // Both ends lie strictly on opposite sides, so the edge's ends are now
                        // tested against the new segment's line.
                        Vectorf direction = ((Pointf)second - (Pointf)first).Normal();
                        float distStart = direction.R90 * ((Pointf)edge.Start() - (Pointf)first);
                        float distEnd = direction.R90 * ((Pointf)edge.End() - (Pointf)first);
                        sideFirst = Sign(distStart);
                        sideSecond = Sign(distEnd);
                        // An edge end on the segment's line is where the two lines meet, which
                        // lies between first and second. Unless it is one of them, the segment is
                        // split there. Otherwise the scan moves on.
                        if (sideFirst == 0)
                        {
                            if (edge.Start().IsCoincident(first) == false && edge.Start().IsCoincident(second) == false)
                            {
                                AddEdge(first, edge.Start(), index + 1);
                                AddEdge(second, edge.Start(), index + 1);
                                return;
                            }
                        }
                        else if (sideSecond == 0)
                        {
                            if (edge.End().IsCoincident(first) == false && edge.End().IsCoincident(second) == false)
                            {
                                AddEdge(first, edge.End(), index + 1);
                                AddEdge(second, edge.End(), index + 1);
                                return;
                            }
                        }
                        else if (sideFirst != sideSecond)
                        {
                            // Proper crossing: t is the fraction from first to second where the
                            // offset reaches 0. Offsets 2 and -6 give t = 2 / 8 = 0.25.
                            float t = projFirst / (projFirst - projSecond);
                            // GetOrAddVertex may snap the crossing to an existing vertex within
                            // distance 1.
                            Vertex crossing = GetOrAddVertex((Pointf)first + ((Pointf)second - (Pointf)first) * t);
                            AddEdge(first, crossing, index + 1);
                            AddEdge(crossing, second, index + 1);

                            // Unless the crossing coincides with an end, the existing edge is split
                            // at the crossing: its far part is appended
                            // and this edge keeps start to crossing. The crossing lies between
                            // start and end, so the stored direction and orientation still hold.
                            if (crossing.IsCoincident(edge.Start()) == false && crossing.IsCoincident(edge.End()) == false)
                            {
                                edges.Add(new Edge(crossing, edge.End()));
                                edge.SetEnd(crossing);
                            }
                            return;
                        }
                    }
                }
            }
            // No edge ended the scan, so the remaining, possibly trimmed, segment is stored and
            // its vertices are linked.
            edges.Add(new Edge(first, second));
        }

        /// <summary>
        /// Once all vertices are tried, every unmarked vertex has degree 0 or at least 2. Any
        /// vertex whose degree drops to 1 during pruning is pruned at once.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] 
        void PruneDangling()
        {
            foreach (Vertex vertex in vertices)
            {
                vertex.Prune();
            }
            // Edges are removed by their marked ends. A marked vertex has no neighbours left, so
            // dropping it leaves no stale links.
            edges.RemoveAll(edge => edge.Start().markedForRemoval > 0 || edge.End().markedForRemoval > 0);
            vertices.RemoveAll(vertex => vertex.markedForRemoval > 0);
        }

        /// <summary>
        /// A node in a left-to-right chain that alternates VerticalLine and Slab. Calls start at
        /// the leftmost line and are passed along the chain.
        /// </summary>
        interface ISweepNode
        {
            ISweepNode Add(float p0);
            void Insert(Edge p0);
            void Sort();
            void Locate(Pointf p0);
            void Reset();
        }
        /// <summary>
        /// The body is empty, so this call changes no state; placement goes through Query.Place.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] 
        public void Place(Pointf pt)
        {
            ;
        }
        /// <summary>
        /// Holds the spans of vertical edges at exactly x and links to the slabs on either side;
        /// next is null on the last line.
        /// </summary>
        class VerticalLine: ISweepNode
    {
            public Slab previous;
            public Slab next;
            public float x;
            List<Span> spans;
    [MethodImpl(MethodImplOptions.NoInlining)] 
        public VerticalLine(float x)
        {
            spans = new List<Span>();
            this.x = x;
        }
            /// <summary>
            /// Appends a slab and the line after it, then returns the new line, so every slab gets
            /// a right line.
            /// </summary>
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public ISweepNode Add(float nextX)
            {
                Slab slab = new Slab();
                slab.left = this;
                next = slab;
                return slab.Add(nextX);
            }

            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Insert(Edge edge)
            {
                // Only an edge vertical at exactly this x is kept here, and the orientation rule
                // makes low <= high. Every other edge goes on to the next slab.
                if (edge.Start().X() == edge.End().X() && edge.Start().X() == x)
                {
                    spans.Add(new Span(edge.Start().Y(), edge.End().Y(), edge));
                }
                else if (next != null)
                    next.Insert(edge);
            }

            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Sort()
            {
                spans.Sort((first, second) =>
                {
                    return first.low.CompareTo(second.low);
                });
                if (next != null)
                    next.Sort();
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Locate(Pointf point)
            {
                // A point left of this line misses every slab from here on. The root is the
                // leftmost line, so such a point is dropped.
                if (point.X < x)
                    return;
                if (point.X == x)
                {
                    // A point within a vertical span is on an edge and marks nothing. Otherwise it
                    // goes to the slab on the right, which tests it against the left boundary
                    // heights.
                    for (int i = 0; i < spans.Count; ++i)
                    {
                        if (point.Y >= spans[i].low && point.Y <= spans[i].high)
                            return;
                    }
                }
                if (next != null)
                    next.Locate(point);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Reset()
            {
                ;
            }
        }
        /// <summary>
        /// The strip between two neighbouring vertex X values, holding a span for each edge across
        /// it, sorted bottom to top.
        /// </summary>
        class Slab: ISweepNode
    {
            public VerticalLine left;
            public VerticalLine right;
            List<Span> spans;
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public Slab()
            {
                spans = new List<Span>();
            }
                [MethodImpl(MethodImplOptions.NoInlining)] 
            public ISweepNode Add(float nextX)
            {
                var line = new VerticalLine(nextX);
                line.previous = this;
                right = line;
                return line;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public float LeftX()
            {
                return left.x;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public float RightX()
            {
                return right.x;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Insert(Edge edge)
            {
                // Edges run left to right, so one that ends at or before this slab's left X meets
                // no later slab.
                if (edge.End().X() <= LeftX())
                    return;
                // Every vertex X is a boundary, so an edge that reaches into the slab spans all of
                // it, and YAt gives its heights at both sides.
                if (edge.Start().X() < RightX() && edge.End().X() > LeftX())
                {
                    spans.Add(new Span(edge.YAt(LeftX()), edge.YAt(RightX()), edge));
                }
                // Passed on even after adding a span, since a longer edge also crosses later
                // slabs.
                right.Insert(edge);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Sort()
            {
                spans.Sort((first, second) =>
                {
                    return CompareSpans(first, second);
                });
                right.Sort();
            }
            /// <summary>
            /// A span higher at both boundaries compares greater. Spans that share one boundary Y
            /// are ordered by the other, so edges from a shared left vertex at Y 2 to Y 5 and to Y
            /// 3 put the Y 3 one first. Any other pair compares equal.
            /// </summary>
            [MethodImpl(MethodImplOptions.NoInlining)] 
            int CompareSpans(Span first, Span second)
            {
                if (first.low > second.low && first.high > second.high)
                    return 1;
                else if (first.low < second.low && first.high < second.high)
                    return -1;
                if (first.low == second.low)
                    return first.high.CompareTo(second.high);
                if (first.high == second.high)
                    return first.low.CompareTo(second.low);
                return 0;
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Locate(Pointf point)
            {
                // Points left of the right line are in this slab; the rest are handed on.
                if (point.X < RightX())
                {
                    // With fewer than two spans there is no gap between edges to mark.
                    if (spans.Count > 1)
                    {
                        // A point below or on the lowest span is ignored.
                        int side = spans[0].SideOf(point);
                        if (side < 1)
                            return;
                        // Moves upward to the first span the point is below, so the point sits
                        // between spans i - 1 and i. A point on a span, or above them all, changes
                        // no flag.
                        for (int i = 1; i < spans.Count; ++i)
                        {
                            side = spans[i].SideOf(point);
                            if (side == 0)
                                return;
                            if (side == -1)
                            {
                                // A gap already marked from both sides is left as is. Otherwise
                                // the lower edge gets bit 2 and the upper gets bit 1, so for spans
                                // A, B, C and a point between A and B, A gets 2 and B gets 1.
                                if ((spans[i - 1].edge.sideFlags & 2) != 0 &&
                                    (spans[i].edge.sideFlags & 1) != 0)
                                    break;
                                else
                                {
                                    spans[i - 1].edge.sideFlags |= 2;
                                    spans[i].edge.sideFlags |= 1;
                                    return;
                                }
                            }
                        }
                    }
                    return;
                }
                right.Locate(point);
            }
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Reset()
            {
                ;
            }
        }
/// <summary>
/// Query for pointf
/// </summary>
        public class Query
        {
            /// <summary>
            /// Leftmost line; stays null when fewer than two distinct X exist, and then Place does
            /// nothing.
            /// </summary>
            ISweepNode root;
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public Query(Network n)
            {
                // Pruning runs first and changes the network itself, so the chain is built only
                // from what survives.
                n.PruneDangling();
                List<float> ptfF = new List<float>();
                for (int i = 0; i < n.vertices.Count; ++i)
                {
                    ptfF.Add(n.vertices[i].X());
                }
                // Duplicate X values are dropped before sorting: vertices at X 0, 5, 5 and 10 give
                // lines at 0, 5 and 10 with slabs 0-5 and 5-10.
                ptfF = ptfF.Distinct().ToList();
                if (ptfF.Count < 2)
                    return;
                ptfF.Sort();
                root = new VerticalLine(ptfF[0]);

                ISweepNode current = root;
                // Each Add returns the new line, so current is always a VerticalLine.
                for (int i = 1; i < ptfF.Count; i++)
                {
                    current = current.Add(ptfF[i]);
                }
                for (int i = 0; i < n.edges.Count; i++)
                {
                    // Clearing here stops marks from an earlier Query's Place calls from carrying
                    // over.
                    n.edges[i].sideFlags = 0;
                    root.Insert(n.edges[i]);
                }
                // One sort after all inserts puts every line and slab in bottom-to-top order
                // before any Place.
                root.Sort();
            }

            /// <summary>
            /// Walks the chain to the point's line or slab. Its only effect is setting sideFlags on
            /// the edges bordering the point's gap.
            /// </summary>
            [MethodImpl(MethodImplOptions.NoInlining)] 
            public void Place(Pointf pt)
            {
                if (root == null)
                    return;
                root.Locate(pt);
            }
        }

        /// <summary>
        /// Exchanges two values by reference; AddEdge uses it for a float pair and a Vertex pair.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] 
        static void Swap<T>(ref T first, ref T second)
        {
            T temp = first;
            first = second;
            second = temp;
        }

        [MethodImpl(MethodImplOptions.NoInlining)] 
        public Network()
        {
            vertices = new List<Vertex>();
            edges = new List<Edge>();
        }
    }
}
