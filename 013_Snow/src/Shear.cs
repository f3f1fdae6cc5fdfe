using System;
using System.Collections.Generic;
using System.Linq;
using Grand;
using CL = ClipperLib;

namespace Snow
{
    /// <summary>
    /// Polygon Boolean operations on Point2d paths, handed on to the Clipper package
    /// (ParagonClipper). Coordinates go to Clipper's integer points scaled by Scale, so results
    /// are exact to 1/Scale of a drawing unit.
    /// </summary>
    internal class Shear
    {
        internal const double Scale = 1000;
        private readonly CL.Clipper clipper;

        internal Shear(int initOptions)
        {
            clipper = new CL.Clipper(initOptions);
        }

        internal static List<CL.IntPoint> ToInt(IEnumerable<Point2d> path)
        {
            return path.Select(p => new CL.IntPoint((long)Math.Round(p.X * Scale), (long)Math.Round(p.Y * Scale))).ToList();
        }

        internal static List<Point2d> ToDouble(List<CL.IntPoint> path)
        {
            return path.Select(p => new Point2d(p.X / Scale, p.Y / Scale)).ToList();
        }

        internal static List<List<Point2d>> ToDouble(List<List<CL.IntPoint>> paths)
        {
            return paths.Select(ToDouble).ToList();
        }

        internal bool AddPath(List<Point2d> path, bool isSubject)
        {
            return clipper.AddPath(ToInt(path), isSubject ? CL.PolyType.ptSubject : CL.PolyType.ptClip, true);
        }

        internal bool AddPaths(List<List<Point2d>> paths, bool isSubject)
        {
            return clipper.AddPaths(paths.Select(ToInt).ToList(), isSubject ? CL.PolyType.ptSubject : CL.PolyType.ptClip, true);
        }

        internal bool Execute(ClipType type, List<List<Point2d>> solution, PolyFillType subjFill, PolyFillType clipFill)
        {
            var result = new List<List<CL.IntPoint>>();
            bool ok = clipper.Execute((CL.ClipType)type, result, (CL.PolyFillType)subjFill, (CL.PolyFillType)clipFill);
            solution.Clear();
            solution.AddRange(ToDouble(result));
            return ok;
        }

        /// <summary>Signed area: positive for a counterclockwise path.</summary>
        internal static double Area(IList<Point2d> path)
        {
            return CL.Clipper.Area(ToInt(path)) / (Scale * Scale);
        }

        /// <summary>0 outside, 1 inside, -1 on the outline.</summary>
        internal static int PointInPolygon(Point2d pt, IList<Point2d> path)
        {
            return CL.Clipper.PointInPolygon(ToInt(new[] { pt })[0], ToInt(path));
        }

        /// <summary>Drops vertices closer than distance to a neighbour or to the line through
        /// their neighbours.</summary>
        internal static List<Point2d> CleanPolygon(IList<Point2d> path, double distance)
        {
            return ToDouble(CL.Clipper.CleanPolygon(ToInt(path), distance * Scale));
        }

        internal static List<List<Point2d>> SimplifyPolygon(List<Point2d> path, PolyFillType fill)
        {
            return ToDouble(CL.Clipper.SimplifyPolygon(ToInt(path), (CL.PolyFillType)fill));
        }
    }

    /// <summary>
    /// Offsetting of Point2d paths, handed on to the Clipper package's ClipperOffset, in the
    /// same scaled coordinates as Shear.
    /// </summary>
    internal class ShearOffset
    {
        private readonly CL.ClipperOffset offset;

        internal ShearOffset(double miterLimit, double arcTolerance)
        {
            offset = new CL.ClipperOffset(miterLimit, arcTolerance * Shear.Scale);
        }

        internal void AddPath(List<Point2d> path, JoinType join, EndType end)
        {
            offset.AddPath(Shear.ToInt(path), (CL.JoinType)join, (CL.EndType)end);
        }

        internal void Execute(ref List<List<Point2d>> solution, double delta)
        {
            var result = new List<List<CL.IntPoint>>();
            offset.Execute(ref result, delta * Shear.Scale);
            solution = Shear.ToDouble(result);
        }
    }
}
