/*
 * Supplies the pieces for splitting triangulated planar regions. RegionSolid is a drawable entity
 * holding a point array and a flat triangle index array, and Operation passes both solids to
 * Region to split faces. rPoint names a vertex by its index in a shared point list, and rTriangle
 * groups three of them. rLine clips a line against one triangle, recording where it enters and
 * leaves and whether each end is a vertex, an edge crossing or the line's own end.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Grand;

namespace BasePlate
{
    class rTriangle
    {
        private rPoint[] Ps;
        public bool Inside;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public rTriangle(rPoint p1, rPoint p2, rPoint p3)
        {
            Ps = new rPoint[3];
            Ps[0] = p1;
            Ps[1] = p2;
            Ps[2] = p3;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public rPoint Point(int i)
        {
            return Ps[i];
        }

        public Bound2d Bound
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return new Bound2d(Ps[0].Point, Ps[1].Point, Ps[2].Point);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Contains(Point2d pt)
        {
            // Returns true only when each of the three % products is non-negative. The result
            // therefore depends on vertex order, and a point on an edge or vertex counts as
            // inside.
            if ((Point(1).Point - Point(0).Point) % (pt - Point(0).Point) < 0.0)
            {
                return false;
            }
            if ((Point(2).Point - Point(1).Point) % (pt - Point(1).Point) < 0.0)
            {
                return false;
            }
            if ((Point(0).Point - Point(2).Point) % (pt - Point(2).Point) < 0.0)
            {
                return false;
            }
            return true;
        }

        public Point2d CorePoint
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Centroid: each coordinate is divided by 3 before summing.
                return new Point2d(Point(0).Point.X / 3.0 + Point(1).Point.X / 3.0 + Point(2).Point.X / 3.0, Point(0).Point.Y / 3.0 + Point(1).Point.Y / 3.0 + Point(2).Point.Y / 3.0);
            }
        }
    }
    class RegionSolid : Snow.Entity
    {
        private Point2d[] Points;
        /// <summary>
        /// Vertex indices into Points in groups of three, one group per triangle.
        /// </summary>
        private int[] Faces;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public RegionSolid()
        {
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private RegionSolid(Point2d[] ps, int[] fs)
        {
            Points = ps;
            Faces = fs;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RegionSolid CreatorRectangle(Point2d pt, double w, double h)
        {
            Point2d[] ps = new Point2d[]
			{
				pt,
				new Point2d(pt.X + w, pt.Y),
				new Point2d(pt.X + w, pt.Y + h),
				new Point2d(pt.X, pt.Y + h)
			};
            // Two triangles sharing the diagonal 0–2. For pt (0,0), w 2 and h 1 they are
            // (0,0),(2,0),(2,1) and (0,0),(2,1),(0,1).
            int[] fs = new int[]
			{
				0,
				1,
				2,
				0,
				2,
				3
			};
            return new RegionSolid(ps, fs);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Draw(Snow.Geometry g)
        {
            // A solid made with the parameterless constructor has no arrays and draws nothing.
            if (Faces == null || Points == null)
            {
                return;
            }
            if (Faces.Length < 3 || Points.Length < 3)
            {
                return;
            }
            // i marks the last index of each triple, so a trailing group of one or two indices is
            // skipped.
            int i = 2;
            while (i < Faces.Length)
            {
                g.DrawLine(Points[Faces[i - 2]], Points[Faces[i - 1]]);
                g.DrawLine(Points[Faces[i - 1]], Points[Faces[i]]);
                g.DrawLine(Points[Faces[i]], Points[Faces[i - 2]]);
                i += 3;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Operation(RegionSolid s)
        {
            // Both solids are wrapped in Regions, and this solid's arrays are then replaced by the
            // split result.
            Region region = new Region(Points, Faces);
            Region region2 = new Region(s.Points, s.Faces);
            region.SplitFaces(region2);
            Points = region.GetPoints();
            Faces = region.GetFaces();
        }
    }
    class rPoint
    {
        /// <summary>
        /// Shared by every rPoint built on the same list; Pi is this point's index in it.
        /// </summary>
        private List<Point2d> myPs;
        private int Pi;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public rPoint(List<Point2d> ps, Point2d pt)
        {
            myPs = ps;
            int i = 0;
            // Linear search for an equal point, so duplicates share one index; a new point is
            // appended and takes the old Count as its index.
            while (i < myPs.Count)
            {
                if (myPs[i] == pt)
                {
                    break;
                }
                i++;
            }
            if (i == myPs.Count)
            {
                myPs.Add(pt);
            }
            Pi = i;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public rPoint(List<Point2d> ps, int pt)
        {
            // The index is taken as given and only checked when Point reads the list.
            myPs = ps;
            Pi = pt;
        }

        public int Index
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Pi;
            }
        }

        public Point2d Point
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return myPs[Pi];
            }
        }
    }
    class rEdge
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public rEdge()
        {
        }
    }
    class rLine
    {
        public Grand.Line2d Line;
        public Point2d StartPos;
        public Point2d EndPos;
        /// <summary>
        /// Positions along Line, computed as Line.Vector * (p - Line.Point); StartDist ≤ EndDist
        /// once both ends are set.
        /// </summary>
        public double StartDist;
        public double EndDist;
        /// <summary>
        /// 0 means none or rejected, 1 a face vertex, 2 a crossing of a face edge, and 3 the line's
        /// own start or end after clamping.
        /// </summary>
        public int StartType;
        public int EndType;
        public rPoint StartPoint;
        public rPoint EndPoint;
        /// <summary>
        /// Ends found so far, 0 to 2; setPoint and setEdge ignore calls once it reaches 2.
        /// </summary>
        private int index;

        /// <summary>
        /// The clipped span counts as empty when it is shorter than this margin.
        /// </summary>
        public static double TOL = 1.000000013351432E-10;

        /// <summary>
        /// sign1 to sign3 classify face vertices 0 to 2, and a 0 makes that vertex an end. len
        /// bounds the line in the same units as the Dist fields.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public rLine(Grand.Line2d line, double len, rTriangle face, int sign1, int sign2, int sign3)
        {
            Line = line;
            index = 0;
            if (sign1 == 0)
            {
                setPoint(face.Point(0));
            }
            if (sign2 == 0)
            {
                setPoint(face.Point(1));
            }
            if (sign3 == 0)
            {
                setPoint(face.Point(2));
            }
            // Edge crossings are used only if vertices did not already give two ends; an edge
            // counts when its vertex signs are 1 and -1 in either order. For example, signs (0, 1,
            // -1) take vertex 0 as the start and the crossing of edge 1–2 as the end.
            if (index != 2)
            {
                if (sign1 == 1 && sign2 == -1)
                {
                    setEdge(face.Point(0), face.Point(1));
                }
                if (sign1 == -1 && sign2 == 1)
                {
                    setEdge(face.Point(0), face.Point(1));
                }
                if (sign2 == 1 && sign3 == -1)
                {
                    setEdge(face.Point(1), face.Point(2));
                }
                if (sign2 == -1 && sign3 == 1)
                {
                    setEdge(face.Point(1), face.Point(2));
                }
                if (sign3 == 1 && sign1 == -1)
                {
                    setEdge(face.Point(2), face.Point(0));
                }
                if (sign3 == -1 && sign1 == 1)
                {
                    setEdge(face.Point(2), face.Point(0));
                }
            }
            if (index == 2)
            {
                // Overlap of [StartDist, EndDist] with [0, len]. Ends at 3 and 7 with len 5 give 3
                // to 5; ends at 6 and 9 give 6 > 5, which marks both ends type 0.
                double num = Math.Max(0.0, StartDist);
                double num2 = Math.Min(len, EndDist);
                if (num > num2 - TOL)
                {
                    StartType = 0;
                    EndType = 0;
                }
                // Only edge-crossing ends are clamped. An end before 0 moves to Line.Point and one
                // beyond len to Line.Point + Vector·len, both becoming type 3; vertex ends keep
                // their positions.
                if (StartType == 2 && StartDist < 0.0)
                {
                    StartType = 3;
                    StartPos = line.Point;
                    StartDist = 0.0;
                }
                if (EndType == 2 && EndDist > len)
                {
                    EndType = 3;
                    EndPos = line.Point + line.Vector * len;
                    EndDist = len;
                }
            }
        }

        public bool isErr
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // True when fewer than two ends were found, when either end was rejected, or when
                // both ends are face vertices, as when the line runs along a triangle edge.
                return index != 2 || StartType == 0 || EndType == 0 || (StartType == 1 && EndType == 1);
            }
        }

        /// <summary>
        /// Records a face vertex as the next end; the second call orders the ends by distance.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void setPoint(rPoint pt)
        {
            if (index == 0)
            {
                StartPoint = pt;
                StartType = 1;
                StartDist = Line.Vector * (pt.Point - Line.Point);
                StartPos = StartPoint.Point;
                index++;
                return;
            }
            if (index == 1)
            {
                EndPoint = pt;
                EndType = 1;
                EndDist = Line.Vector * (pt.Point - Line.Point);
                EndPos = EndPoint.Point;
                index++;
                if (StartDist > EndDist)
                {
                    swapEnds();
                }
            }
        }

        /// <summary>
        /// Records the line's crossing with edge sp→ep as the next end. StartPoint or EndPoint is
        /// set to sp, the edge's first vertex, while the crossing itself goes to StartPos or
        /// EndPos.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void setEdge(rPoint sp, rPoint ep)
        {
            Line2d a = new Line2d(sp.Point, ep.Point - sp.Point);
            if (index == 0)
            {
                StartPoint = sp;
                StartType = 2;
                StartPos = Line.IntersectPoint(a);
                StartDist = Line.Vector * (StartPos - Line.Point);
                index++;
                return;
            }
            if (index == 1)
            {
                EndPoint = sp;
                EndType = 2;
                EndPos = Line.IntersectPoint(a);
                EndDist = Line.Vector * (EndPos - Line.Point);
                index++;
                if (StartDist > EndDist)
                {
                    swapEnds();
                }
            }
        }

        /// <summary>
        /// Swaps every paired end field so that Start stays the nearer end; Line and index are left
        /// alone.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void swapEnds()
        {
            double startDist = StartDist;
            StartDist = EndDist;
            EndDist = startDist;
            int startType = StartType;
            StartType = EndType;
            EndType = startType;
            rPoint startPoint = StartPoint;
            StartPoint = EndPoint;
            EndPoint = startPoint;
            Point2d startPos = StartPos;
            StartPos = EndPos;
            EndPos = startPos;
        }
    }
}
