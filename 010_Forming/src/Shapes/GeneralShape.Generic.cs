/*
 * Builds a vector path as two parallel growable arrays, one of verbs and one of points, where each
 * verb owns a fixed number of consecutive points given by PointCounts, and converts it to a
 * System.Drawing GraphicsPath. Building methods such as MoveTo, LineTo, QuadTo and CubicTo all go
 * through EnsureCapacity, which grows the arrays and refuses any change once the shape is fixed.
 * Quadratic verbs store two points but become three cubic Bezier points on conversion, so
 * quadCount is kept alongside pointCount to size the output. PathEnumerator reads a shape verb by
 * verb to copy or append it, and SplitFigures cuts it into fixed shapes at each move.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;
using Forming;

namespace Shapes
{
    partial class GeneralShape
    {

        #region Private Fields .....................................


        /// <summary>
        /// Number of points stored per verb, indexed by the verb's byte value; it must agree with
        /// the building methods, which append one point for a move or line, two for a quadratic,
        /// three for a cubic and none for a close. AppendPath, SplitFigures and PathEnumerator all
        /// rely on it to find where each verb's points start.
        /// </summary>
        internal static readonly int[] PointCounts;

        /// <summary>
        /// Control-arm length for a quarter circle of radius 1 drawn as one cubic Bezier, 4(√2 −
        /// 1)/3 ≈ 0.5523; AddCircle scales it by the radius.
        /// </summary>
        static readonly float bezierCircleFactor;

        #endregion


        #region Private Properties .................................

        /// <summary>
        /// Backing store for points; its length is capacity and may exceed pointCount, so readers
        /// must stop at pointCount.
        /// </summary>
        Pointf[] pathPoints;

        int pointCount;

        /// <summary>
        /// Backing store for verbs, valid up to verbCount; the i-th verb's points start at the sum
        /// of PointCounts over verbs 0 to i−1.
        /// </summary>
        PathVerb[] pathVerbs;

        int verbCount;

        FillMode currentFillMode;

        /// <summary>
        /// Once true, EnsureCapacity throws on every edit, and PathEnumerator shares the arrays
        /// instead of copying them.
        /// </summary>
        bool isFixed;

        /// <summary>
        /// Number of quadratic verbs stored; each one adds one extra point when converted, so
        /// pointCount + quadCount is the GraphicsPath size.
        /// </summary>
        int quadCount;

        #endregion


        #region Class Methods ......................................

        static GeneralShape ()
        {
            PointCounts = new int[] { 1, 1, 2, 3, 0 };
            bezierCircleFactor = (float) (4.0 * (Math.Sqrt (2.0) - 1.0) / 3.0);
        }

        #endregion


        #region Private Methods ....................................
        internal int VerbCount(){ return verbCount; }
        internal int PointCount(){ return pointCount; }
        /// <summary>
        /// Throws when empty rather than reading an unused slot of the oversized array.
        /// </summary>
        internal Pointf LastPoint()
        {
            if (pointCount == 0)
                throw new IndexOutOfRangeException();
            return pathPoints[pointCount - 1];
        }
        internal Pointf FirstPoint()
        {
            if (pointCount == 0)
                throw new IndexOutOfRangeException();
            return pathPoints[0];
        }
        internal bool IsFixed(){ return isFixed; }
        /// <summary>
        /// Returns the live backing array, not a copy, and it can be longer than PointCount();
        /// writes through it change this shape.
        /// </summary>
        internal Pointf[] Points() //Points
        {
            return pathPoints;
        }
        internal PathVerb[] Verbs()
        {
            return pathVerbs;
        }
        internal FillMode FillMode() //FillMode
        {
            return currentFillMode;
        }
        internal void SetFillMode(FillMode a) 
        { 
            currentFillMode = a;
        }
        internal bool HasVerbs(){ return verbCount > 0; }
        /// <summary>
        /// Builds a fixed shape from the verb range [verbStart, verbEnd) and point range
        /// [pointStart, pointEnd) of source, copying both into arrays sized exactly to the range.
        /// Used by SplitFigures; the point bounds must match the verb bounds.
        /// </summary>
        GeneralShape (GeneralShape source, int verbStart, int verbEnd, int pointStart, int pointEnd)
        {
           
            this.pointCount = pointEnd - pointStart;
            this.pathPoints = new Pointf[pointCount];
            Array.Copy (source.pathPoints, pointStart, pathPoints, 0, pointCount);
            this.verbCount = verbEnd - verbStart;
            this.pathVerbs = new PathVerb[verbCount];
            Array.Copy (source.pathVerbs, verbStart, pathVerbs, 0, verbCount);
            isFixed = true;
            // quadCount starts at zero here and is recounted from the copied verbs; the scan is
            // skipped when the source had no quadratics, since none can be in the range.
            if (source.quadCount <= 0)
                return;
            foreach (var i in pathVerbs)
            {
                if (i == PathVerb.OffsetBezierTo)
                    quadCount++;
            }
        }
        #endregion
        #region Public Methods .....................................
        internal GeneralShape () : this (16, 16, System.Drawing.Drawing2D.FillMode.Alternate)
        {
            
        }

        internal GeneralShape (FillMode fillMode) : this (16, 16, fillMode)
        {
            
        }

        internal GeneralShape (int segments, int points) 
            : this (segments, points, System.Drawing.Drawing2D.FillMode.Alternate)
        {
        }

        /// <summary>
        /// Non-positive sizes fall back to 16; these are only initial capacities, as EnsureCapacity
        /// grows the arrays on demand.
        /// </summary>
        internal GeneralShape (int segments, int points, FillMode fillMode)
        {
            if (segments <= 0)
                segments = 16;
            if (points <= 0)
                points = 16;

            pathPoints	= new Pointf[points];
            pathVerbs	= new PathVerb[segments];
            this.currentFillMode	= fillMode;
        }

        /// <summary>
        /// Sizes the arrays to the enumerator's totals (16 when zero) so appending its whole path
        /// needs no growth, then copies it without joining.
        /// </summary>
        internal GeneralShape (PathEnumerator gship)
        {
            var initPoints = gship.PointTotal ();
            pathPoints = new Pointf[initPoints > 0 ? initPoints : 16];
            var initSegments = gship.VerbTotal();
            pathVerbs = new PathVerb[initSegments > 0? initSegments:16];
            AppendPath (gship, false);
        }

        /// <summary>
        /// Fixing only sets the flag, without TrimExcess, so the arrays keep the sizes chosen from
        /// the enumerator.
        /// </summary>
        internal GeneralShape (PathEnumerator gship, bool makeFixed)
            :  this (gship)
        {
            if (makeFixed)
                SetFixed ();
        }
        #endregion


        #region Object Casting Methods .............................

        /// <summary>
        /// Emits GDI+ path point types: 0 starts a figure, 1 is a line point, 3 a cubic Bezier
        /// point, and a close ORs 0xA0 (close-subpath 0x80 plus path marker 0x20) into the last
        /// emitted type. num2 indexes the output arrays and num3 the stored points; they drift
        /// apart by one for each quadratic.
        /// </summary>
        internal GraphicsPath ToGraphicsPath () 
        {
            // Example: MoveTo then QuadTo stores 3 points with quadCount 1, giving 4 output
            // points: the start, two cubic controls and the end.
            int num = pointCount + quadCount;

            if (num == 0)
                return new GraphicsPath ();

            byte[] openDataForRead = new byte [num];
            PointF[] fs = new PointF [num];

            PathVerb[] verbs = this.pathVerbs;
            Pointf[] points = this.pathPoints;
            int num2 = 0;
            int num3 = 0;
            for (int i = 0; i < verbCount; i++)
            {
                switch (verbs[i])
                {
                case PathVerb.OffsetMoveTo:
                    openDataForRead[num2] = 0;
                    fs[num2] = (PointF) points[num3];
                    num2++;
                    num3++;
                    continue;
                case PathVerb.OffsetLineTo:
                    openDataForRead[num2] = 1;
                    fs[num2] = (PointF) points[num3];
                    num2++;
                    num3++;
                    continue;
                case PathVerb.OffsetBezierTo:
                {
                    /* Convert the quadratic curve to a bezier. The General
                       shape designates a quadratic curve with two points; 
                       the first of which is a control point off of the 
                       curve to one side and the second of which is the end
                       of the curve. The curve being a quadratic is just a
                       region of a parabolic arc of which the off-curve 
                       point is actually the intersection of the two tangent
                       lines at each end of the parabola.
                       Using the two ends of the curve (p0 and pn) and the
                       intersection point (pt) we can calculate the two
                       off-curve points for the bezier (pa and pb)
                          pa = p0 + 2/3 * (pt - p0)
                          pb = pn + 2/3 * (pt - pn)
                       This gives us a bezier that models the exact curve
                       of our given quadratic. */

                    // Previous point is first end of parabola.
                    PointF p = fs[num2 - 1];
                    // Get the parabola intersection point and second end.
                    PointF pt = (PointF) points[num3++];
                    PointF pn = (PointF) points[num3++];

                    int num5;
                    // Precondition: a quadratic must follow some emitted point; as the first verb
                    // it would read fs[-1] and throw. For p = (0,0), pt = (3,3), pn = (6,0) the
                    // controls come out as (2,2) and (4,2).
                    openDataForRead[num2] = 3;
                    fs[num2] = new PointF ((float) ((pt.X * 2.0 + p.X) / 3.0), 
                        (float) ((pt.Y * 2.0 + p.Y) / 3.0));
                    openDataForRead[num5 = num2 + 1] = 3;
                    fs[num5] = new PointF ((float) ((pt.X * 2.0 + pn.X) / 3.0), 
                        (float) ((pt.Y * 2.0 + pn.Y) / 3.0));
                    openDataForRead[num5 = num5 + 1] = 3;
                    fs[num5] = pn;
                    // Three output slots were used for two stored points; this extra slot is what
                    // quadCount reserves.
                    num2 = num5 + 1;
                    continue;
                }
                // Cubic points are copied unchanged: two controls then the end point, three slots
                // in and three out.
                case PathVerb.OffsetBezier:
                {
                    openDataForRead[num2] = 3;
                    fs[num2] = (PointF) points[num3];
                    int num5;
                    int num6;
                    openDataForRead[num5 = num2 + 1] = 3;
                    fs[num5] = (PointF) points[num6 = num3 + 1];
                    openDataForRead[num5 = num5 + 1] = 3;
                    fs[num5] = (PointF) points[num6 = num6 + 1];
                    num2 = num5 + 1;
                    num3 = num6 + 1;
                    continue;
                }

                // Close breaks out of the switch to reach the flag line below, while every other
                // case continues; a close before any point would index -1 and throw.
                case PathVerb.OffsetClose:
                    break;
                default:
                    continue;
                }
                // Marks the previous point as ending a closed subpath; no point is added, so a
                // close takes no output slot.
                openDataForRead[num2 - 1] = (byte) (openDataForRead[num2 - 1] | 0xa0);
            }

            // Only Alternate and Winding are mapped; any other value stored through SetFillMode
            // makes conversion throw.
            FillMode fillMode;
            switch (currentFillMode)
            {
            case System.Drawing.Drawing2D.FillMode.Alternate:
                fillMode = System.Drawing.Drawing2D.FillMode.Alternate;
                break;
            case System.Drawing.Drawing2D.FillMode.Winding:
                fillMode = System.Drawing.Drawing2D.FillMode.Winding;
                break;
            default:
                throw new Exception ("不支持填充模式 " + currentFillMode);
            }

            return new GraphicsPath (fs, openDataForRead, fillMode);
        }
        #endregion


        #region Shape Building Methods .............................

        /// <summary>
        /// Appends every verb of the enumerator with its points. When connectFirstHead is true the
        /// first appended verb is turned into a line, joining the new path to the current figure
        /// instead of starting a new one.
        /// </summary>
        internal void AppendPath (PathEnumerator readonlyShape, 
            bool connectFirstHead)
        {
            // A dangling move at the end would start an empty figure, so it is dropped before
            // appending.
            RemoveTrailingMoveTo ();
            while (readonlyShape.MoveNext ())
            {
                var type = readonlyShape.Current ();
                if (connectFirstHead)
                {
                    connectFirstHead = false;
                    type = PathVerb.OffsetLineTo;
                }

                // Counted after the possible rewrite to a line, so a rewritten first verb never
                // adds to quadCount.
                if (type == PathVerb.OffsetBezierTo)
                    quadCount++;

                // Point count for the verb as stored here, used both to grow the array and to
                // advance pointCount.
                int num2 = PointCounts[(byte) type];
                EnsureCapacity (num2);
                // Copies the current verb's points straight into the backing array at pointCount,
                // before the counters move.
                readonlyShape.CopyPoints (pathPoints, pointCount);
                pathVerbs[verbCount++] = type;
                pointCount += num2;
            }
        }

        /// <summary>
        /// Goes through an enumerator, which snapshots a non-fixed shape, so appending a shape to
        /// itself reads a stable copy while this one grows.
        /// </summary>
        internal void AppendShape (GeneralShape a, bool connectFirstHead)
        {
            AppendPath (a.CreateEnumerator (), connectFirstHead);
        }

        /// <summary>
        /// Consecutive moves collapse: MoveTo(0,0) then MoveTo(5,5) leaves one move to (5,5), since
        /// the first is removed before the second is added.
        /// </summary>
        internal void MoveTo (float x, float y)
        {
            RemoveTrailingMoveTo ();
            EnsureCapacity (1);
            pathVerbs [verbCount++] = PathVerb.OffsetMoveTo;
            pathPoints [pointCount++] = new Pointf (x, y);
        }

        internal void MoveTo (Pointf moveTo)
        {
            RemoveTrailingMoveTo ();
            EnsureCapacity (1);
            pathVerbs [verbCount++] = PathVerb.OffsetMoveTo;
            pathPoints [pointCount++] = moveTo;
        }

        internal void LineTo (float x, float y)
        {
            EnsureCapacity (1);
            pathVerbs [verbCount++] = PathVerb.OffsetLineTo;
            pathPoints [pointCount++] = new Pointf (x, y);
        }

        internal void LineTo (Pointf lineTo)
        {
            EnsureCapacity (1);
            pathVerbs [verbCount++] = PathVerb.OffsetLineTo;
            pathPoints [pointCount++] = lineTo;
        }

        /// <summary>
        /// Stores a quadratic as two points, the off-curve tangent intersection first and then the
        /// curve's end; the start is the previous point. quadCount rises so conversion can reserve
        /// the extra cubic control.
        /// </summary>
        internal void QuadTo (float cp1X, float cp1Y, 
            float cp2X, float cp2Y)
        {
            EnsureCapacity (2);
            pathVerbs [verbCount++] = PathVerb.OffsetBezierTo;
            pathPoints [pointCount++] = new Pointf (cp1X, cp1Y);
            pathPoints [pointCount++] = new Pointf (cp2X, cp2Y);
            quadCount++;
        }

        internal void QuadTo (Pointf controlPoint, Pointf intersectionPoint)
        {
            EnsureCapacity (2);
            pathVerbs [verbCount++] = PathVerb.OffsetBezierTo;
            pathPoints [pointCount++] = controlPoint;
            pathPoints [pointCount++] = intersectionPoint;
            quadCount++;
        }

        /// <summary>
        /// Stores two controls and the end point; conversion copies them unchanged.
        /// </summary>
        internal void CubicTo (float cp1X, float cp1Y, float cp2X, 
            float cp2Y, float endX, float endY)
        {
            EnsureCapacity (3);
            pathVerbs [verbCount++] = PathVerb.OffsetBezier;
            pathPoints [pointCount++] = new Pointf (cp1X, cp1Y);
            pathPoints [pointCount++] = new Pointf (cp2X, cp2Y);
            pathPoints [pointCount++] = new Pointf (endX, endY);
        }

        internal void CubicTo (Pointf controlPoint1, Pointf controlPoint2, 
            Pointf end)
        {
            EnsureCapacity (3);
            pathVerbs [verbCount++] = PathVerb.OffsetBezier;
            pathPoints [pointCount++] = controlPoint1;
            pathPoints [pointCount++] = controlPoint2;
            pathPoints [pointCount++] = end;
        }

        internal void CloseFigure ()
        {
            // Zero points are needed, but the verb array may still have to grow, and a fixed shape
            // still throws.
            EnsureCapacity (0);
            pathVerbs [verbCount++] = PathVerb.OffsetClose;
        }

        /// <summary>
        /// A figure of one zero-length line at c, begun with a move so it never joins the previous
        /// figure.
        /// </summary>
        internal void AddDot (Pointf c)
        {
            MoveTo (c);
            LineTo (c);
        }

        /// <summary>
        /// Starts at the point (cx + r, cy) and goes through (cx, cy + r), (cx − r, cy), (cx, cy −
        /// r) back to the start as four cubic arcs, each control set off along the tangent by
        /// bezierCircleFactor × radius. The figure is not closed with CloseFigure. Example: radius
        /// 10 puts each control about 5.52 from its on-curve point.
        /// </summary>
        internal void AddCircle (Pointf center, float radius)
        {
            this.MoveTo (center.X + radius, center.Y);
            float num4 = bezierCircleFactor * radius;

            this.CubicTo (center.X + radius, center.Y + num4, 
                center.X + num4, center.Y + radius, center.X, center.Y + radius);
            this.CubicTo (center.X - num4, center.Y + radius, 
                center.X - radius, center.Y + num4, center.X - radius, center.Y);
            this.CubicTo (center.X - radius, center.Y - num4, 
                center.X - num4, center.Y - radius, center.X, center.Y - radius);
            this.CubicTo (center.X + num4, center.Y - radius, 
                center.X + radius, center.Y - num4, center.X + radius, center.Y);
        }

        /// <summary>
        /// Adds a closed right triangle with corners (cx+r, cy+r), (cx+r, cy−r) and (cx−r, cy−r),
        /// which is half of the square of side 2r around center.
        /// </summary>
        internal void AddTriangle (Pointf center, float radius)
        {
            MoveTo (center.X + radius, center.Y + radius);
            LineTo (center.X + radius, center.Y - radius);
            LineTo (center.X - radius, center.Y - radius);
            CloseFigure ();
        }
        #endregion


        #region Shape Access Methods ...............................

        /// <summary>
        /// Bounds are checked against verbCount, not the array length, so unused slots past the end
        /// of the path are rejected.
        /// </summary>
        internal PathVerb GetVerb (int index)
        {
            if (index < 0 || index >= verbCount)
                throw new IndexOutOfRangeException ();
            return this.pathVerbs [index];
        }

        internal Pointf GetPoint (int index)
        {
            if (index < 0 || index >= pointCount)
                throw new IndexOutOfRangeException ();
            return pathPoints [index];
        }

        /// <summary>
        /// Shrinks each backing array to its count; afterwards Points() and Verbs() return arrays
        /// of exactly PointCount() and VerbCount() items.
        /// </summary>
        internal void TrimExcess ()
        {
            if (verbCount < this.pathVerbs.Length)
            {
                PathVerb[] destinationArray = 
                    new PathVerb[verbCount];
                Array.Copy (pathVerbs, destinationArray, verbCount);
                pathVerbs = destinationArray;
            }
            if (pointCount >= pathPoints.Length)
                return;
            Pointf[] pointfArray = new Pointf[pointCount];
            Array.Copy (pathPoints, pointfArray, pointCount);
            pathPoints = pointfArray;
        }
        #endregion


        #region State Manipulation Methods .........................
        internal void SetFixed ()
        {
            isFixed = true;
        }

        /// <summary>
        /// Trims then freezes; from here every building method throws, and enumerators share these
        /// arrays rather than copying them.
        /// </summary>
        internal void Fix ()
        {
            TrimExcess ();
            SetFixed ();
        }
        #endregion


        #region Shape Deconstruction Methods .......................

        /// <summary>
        /// Cuts the path into one fixed shape per figure, a figure running from a move to just
        /// before the next move. num2 and num are the current figure's first verb and first point,
        /// num3 the running point index. Example: verbs M L L M L with 5 points give verbs 0–2 with
        /// points 0–2, then verbs 3–4 with points 3–4. Verbs before the first move form their own
        /// first piece.
        /// </summary>
        internal GeneralShape[] SplitFigures ()
        {
            var list = new List<GeneralShape> ();
            int num = 0;
            int num2 = 0;
            int num3 = 0;
            for (int i = 0; i < verbCount; i++)
            {
                switch (pathVerbs [i])
                {
                case PathVerb.OffsetMoveTo:
                    if (i > num2)
                        list.Add (new GeneralShape (this, num2, i, num, num3));
                    num = num3;
                    num2 = i;
                    break;
                }
                // Advanced after the move check, so at a move num3 is still that move's own point
                // index.
                num3 += PointCounts [(byte) pathVerbs [i]];
            }
            // Emits the last figure, which no later move ends; an empty path gives an empty array.
            if (verbCount > num2)
                list.Add (new GeneralShape (this, num2, verbCount, num, num3));
            return list.ToArray ();
        }

        #endregion

        #region Shape Conversion Methods ...........................

        internal PathEnumerator CreateEnumerator ()
        {
            return new PathEnumerator (this);
        }

        /// <summary>
        /// Same output layout as ToGraphicsPath, but every stored point is multiplied by matrix
        /// first. For quadratics the previous output point is already transformed, and the 2/3
        /// blend is taken between transformed points.
        /// </summary>
        internal GraphicsPath ToTransformedGraphicsPath (MatrixF matrix)
        {
            int num = pointCount + quadCount;
            if (num == 0)
                return new GraphicsPath ();

            var types   = new byte [num];
            var points  = new PointF [num];
            int num2    = verbCount;
            int num3    = 0;
            int num4    = 0;

            for (int i = 0; i < num2; i++)
            {
                switch (pathVerbs [i])
                {
                case PathVerb.OffsetMoveTo:
                    types [num3]    = 0;
                    points [num3]   = (PointF) (matrix * pathPoints [num4]);
                    ++num3;
                    ++num4;
                    continue;

                case PathVerb.OffsetLineTo:
                    types [num3]    = 1;
                    points [num3]   = (PointF) (matrix * pathPoints [num4]);
                    ++num3;
                    ++num4;
                    continue;

                case PathVerb.OffsetBezierTo:
                {
                    // As in ToGraphicsPath, a quadratic first in the path would read index -1 and
                    // throw.
                    var prvPoint = (Pointf) points [num3 - 1];

                    int offIdx  = num4;
                    int offJdx  = (1) + offIdx;
                    var pCtrl   = matrix * pathPoints [offIdx];

                    int offKdx  = offJdx;
                    int offLdx  = 1 + offKdx;
                    var pxNext  = matrix * pathPoints[offKdx];

                    // The stored index moves by two while the output index moves by three below.
                    num4        = offLdx;
                    types[num3]     = 3;
                    points[num3]    = new PointF ((float) ((pCtrl.X * 2.0 + prvPoint.X) / 3.0), 
                        (float) ((pCtrl.Y * 2.0 + prvPoint.Y) / 3.0));

                    int offIter0 = num3 + 1;
                    types[offIter0] = 3;
                    points[offIter0]   = new PointF ((float) ((pCtrl.X * 2.0 + pxNext.X) / 3.0), 
                        (float) ((pCtrl.Y * 2.0 + pxNext.Y) / 3.0));

                    int offIter1 = offIter0 + 1;
                    types[offIter1] = 3;
                    points[offIter1]   = (PointF) pxNext;

                    num3 = offIter1 + 1;

                    continue;
                }
                case PathVerb.OffsetBezier:
                {
                    types[num3] = 3;
                    points[num3]   = (PointF) (matrix * pathPoints[num4]);

                    int iter0 = num3 + 1;
                    int num5 = num4 + 1;

                    types[iter0] = 3;
                    points[iter0]   = (PointF) (matrix * pathPoints[num5]);

                    int iter1 = iter0 + 1;
                    int num6 = num5 + 1;

                    types[iter1] = 3;
                    points[iter1]   = (PointF) (matrix * pathPoints[num6]);

                    num3 = iter1 + 1;
                    num4 = num6 + 1;

                    continue;
                }
                case PathVerb.OffsetClose:
                    break;
                default:
                    continue;
                }
                types [num3 - 1] = 
                    (byte) (types [num3 - 1] | 0xa0);
            }

            FillMode fillMode;
            switch (currentFillMode)
            {
            case System.Drawing.Drawing2D.FillMode.Alternate:
                fillMode = System.Drawing.Drawing2D.FillMode.Alternate;
                break;
            case System.Drawing.Drawing2D.FillMode.Winding:
                fillMode = System.Drawing.Drawing2D.FillMode.Winding;
                break;
            default:
                throw new Exception ("Unsupported fill mode " + currentFillMode + ".");
            }

            return new GraphicsPath(points, types, fillMode);
        }

        #endregion


        #region Shape Detection Methods ............................

        /// <summary>
        /// Tallies how each segment relates to a, using the index 0, 1 or 2 that a.Intersect
        /// returns; any other value would overflow the three-slot array. Points go through b then
        /// c. Curves are not followed: each quadratic or cubic is replaced by the straight chord
        /// from the previous point to its end point, and moves and closes add no segment. Returns 0
        /// when no segments or only category 0 were seen, 1 when all were category 1, and 2
        /// otherwise.
        /// </summary>
        internal int CountBoundaryCrossings(Boundf a, MatrixF b, MatrixF c)
        {
            int[] array = new int[3];
            int num = pointCount + quadCount;
            if (num == 0)
                return 0;

            int num2 = 0;
            int num3 = 0;
            Pointf pointf = Pointf.Zero;
            Pointf a2 = Pointf.Zero;
            for (int i = 0; i < verbCount; i++)
            {
                switch (pathVerbs [i])
                {
                case PathVerb.OffsetClose:
                    continue;

                // Moves only reset the current point; no segment is tested.
                case PathVerb.OffsetMoveTo:
                    pointf = b * pathPoints [num3];
                    pointf = c * pointf;
                    num2++;
                    num3++;
                    continue;

                case PathVerb.OffsetLineTo:
                    a2 = pointf;
                    pointf = b * pathPoints [num3];
                    pointf = c * pointf;
                    array [a.Intersect (new Segment (a2, pointf))]++;
                    num2++;
                    num3++;
                    continue;

                // Skips the control point and takes the end point at num3 + 1.
                case PathVerb.OffsetBezierTo:
                    a2 = pointf;
                    pointf = b * pathPoints [num3 + 1];
                    pointf = c * pointf;
                    array [a.Intersect (new Segment (a2, pointf))]++;
                    num3 += 2;
                    continue;

                case PathVerb.OffsetBezier:
                    break;
                default:
                    continue;
                }
                // Cubic case: the chord ends at the third of its three points.
                a2 = pointf;
                pointf = b * pathPoints [num3 + 2];
                pointf = c * pointf;
                array [a.Intersect (new Segment (a2, pointf))]++;
                num3 += 3; 
            }

            if (array [0] == 0 && array [1] == 0 && array [2] == 0)
                return 0;

            if (array [1] == 0 && array [2] == 0)
                return 0;

            if (array [0] == 0 && array [2] == 0)
                return 1;

            return 2;
        }
        #endregion


        #region Class Helper Methods ...............................

        /// <summary>
        /// Drops the last verb if it is a move, together with its single point, which is the last
        /// stored point.
        /// </summary>
        private void RemoveTrailingMoveTo ()
        {
            if (verbCount <= 0 || 
                pathVerbs [verbCount - 1] != PathVerb.OffsetMoveTo)
                return;

            verbCount--;
            pointCount--;
        }

        /// <summary>
        /// Central guard for every building method: throws when fixed, otherwise grows the verb
        /// array for one more verb and the point array for c more points. Each grows to exactly the
        /// needed length, so appends past capacity reallocate on every call. Example: with
        /// verbCount 16 and array length 16, the next append resizes to 17.
        /// </summary>
        private void EnsureCapacity (int c)
        {
            if (isFixed)
                throw new InvalidOperationException (
                    "No more changes allowed for GeneralShape in fixed state!");

            int num = verbCount + 1;
            if (num > pathVerbs.Length)
                Array.Resize (ref pathVerbs, num);

            if (c <= 0)
                return;

            int num2 = pointCount + c;
            if (num2 > pathPoints.Length)
                Array.Resize (ref pathPoints, num2);
        }

        #endregion

    }

}
