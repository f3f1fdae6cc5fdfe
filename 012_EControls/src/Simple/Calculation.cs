using System;
using System.Collections.Generic;
using Grand;

namespace EControls.Simple
{
    public static class Calculation
    {
        /// <summary>
        /// Projects the points onto line l: p1 and p2 are the outermost projections (p1 the one
        /// furthest back along l's direction), and the result is their distance, the points'
        /// extent along l.
        /// </summary>
        public static double ProjectionPoint(List<Point2d> pts, Line2d l, ref Point2d p1, ref Point2d p2)
        {
            double min = double.MaxValue, max = double.MinValue;
            foreach (Point2d p in pts)
            {
                double t = l.Vector * (p - l.Point);
                min = Math.Min(min, t);
                max = Math.Max(max, t);
            }
            p1 = l.Point + l.Vector * min;
            p2 = l.Point + l.Vector * max;
            return max - min;
        }
    }
}
