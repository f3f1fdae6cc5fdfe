using System.Collections.Generic;
using Grand;

namespace EControls.Simple
{
    /// <summary>Plane helpers the drawing tools share.</summary>
    public static class Calculation
    {
        /// <summary>
        /// Projects the points onto the line: p1 and p2 become the first and the last projection
        /// along the line's direction, and the result is the distance between them.
        /// </summary>
        public static double ProjectionPoint(List<Point2d> pts, Line2d line, ref Point2d p1, ref Point2d p2)
        {
            var v = line.Vector.Normal();
            double min = double.MaxValue, max = double.MinValue;
            foreach (var p in pts)
            {
                double t = v * (p - line.Point);
                if (t < min) min = t;
                if (t > max) max = t;
            }
            p1 = line.Point + v * min;
            p2 = line.Point + v * max;
            return max - min;
        }
    }
}
