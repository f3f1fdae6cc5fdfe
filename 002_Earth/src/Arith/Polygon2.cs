/*
 * Simple polygon whose point list is cleaned on construction. Points within the static Deviation
 * of a neighbour or of the start are dropped, and a result with fewer than three points stores no
 * list, so Count is 0. Area and PointInPolygon read the vertices through the indexer and treat the
 * last point as joined back to the first.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace Earth.Arith
{
    public class Polygon2<T>
    {
        /// <summary>
        /// Static per closed type T, so a change affects every later construction and every Compare
        /// call for that T.
        /// </summary>
        public static double Deviation = 1.0;
        List<Point2<T>> mPoints;

        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public Polygon2(IList<Point2<T>> pts)
        {
            // Trims the tail first: it drops end points within Deviation of the start, then end
            // points within Deviation of their predecessor. With Deviation 1, the list (0,0),
            // (10,0), (10,10), (0,0.5) loses its last point and keeps three.
            int last = pts.Count - 1;
            while (last > 0 && Compare(pts[last], pts[0]))
            {
                last--;
            }
            while (last > 0 && Compare(pts[last], pts[last - 1]))
            {
                last--;
            }
            // Needs at least three input slots (indices 0 to 2) after trimming the tail. An empty
            // list gives last = -1 and stops here.
            if (last < 2) return;
            int first = 0;
            while (first < last && Compare(pts[first], pts[first + 1]))
            {
                first++;
            }
            if (last - first < 2) return;
            //get rid of unnecessary points, and add unique ones to points
            mPoints = new List<Point2<T>>();
            mPoints.Add(pts[first]);
            Point2<T> last_point = pts[first++];
            while (first <= last)
            {
                //skip points that too close to prevent possible creation of horizontals
                if (!Compare(last_point, pts[first]))
                {
                    last_point = pts[first];
                    mPoints.Add(pts[first]);
                }
                first++;
            }
            // Skipping near points can still leave fewer than three.
            if (mPoints.Count < 3)
                mPoints = null;
        }

                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
private bool Compare(Point2<T> a, Point2<T> b)
        {
            // The difference is taken in double coordinates.
            double Dox = a.Dx - b.Dx;
            double Doy = a.Dy - b.Dy;
            if (Math.Abs(Dox) <= Deviation && Math.Abs(Dox) <= Deviation)
            {
                return (Dox * Dox + Doy * Doy <= Deviation * Deviation);
            }
            return (false);
        }

        /// <summary>
        /// With no stored list, as after a rejected input, both accessors throw
        /// NullReferenceException, so check Count first.
        /// </summary>
        public Point2<T> this[int i]
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return mPoints[i]; }
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
set { mPoints[i] = value; }
        }

        public int Count
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get
            {
                if (mPoints == null)
                    return 0;
                return (mPoints.Count);
            }
        }

                            /// <summary>
                            /// Signed shoelace area. The counterclockwise square (0,0), (1,0),
                            /// (1,1), (0,1) gives +1, and the same points in reverse order give -1.
                            /// </summary>
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public double Area()
        {
            int cnt = Count;
            if (cnt < 3) return 0.0;
            double a = 0.0;
            for (int i = 0, j = cnt - 1; i < cnt; ++i)
            {
                a += (this[j].Dx + this[i].Dx) * (this[j].Dy - this[i].Dy);
                j = i;
            }
            return -a * 0.5;
        }

                            /// <summary>
                            /// Converts the point and each vertex to double and walks every edge
                            /// from ip to pt2; the final pass closes the ring back to vertex 0.
                            /// </summary>
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public int PointInPolygon(Point2<T> point)
        {
            Point2<double> pt = (Point2<double>)point;
            //returns 0 if false, +1 if true, -1 if pt ON polygon boundary
            int result = 0;
            int cnt = Count;
            if (cnt < 3) return 0;
            Point2<double> ip = (Point2<double>)this[0];
            for (int i = 1; i <= cnt; ++i)
            {
                Point2<double> pt2 = i == cnt ? (Point2<double>)this[0] : (Point2<double>)this[i];
                // On the boundary when pt equals a vertex or lies on a horizontal edge between
                // that edge's end x values.
                if (pt2.Y == pt.Y && (pt2.X == pt.X || (ip.Y == pt.Y &&
                  ((pt2.X > pt.X) == (ip.X < pt.X))))) return -1;
                // The edge crosses the horizontal line through pt. The strict < lets a vertex on
                // that line count for only one of its two edges.
                if ((ip.Y < pt.Y) != (pt2.Y < pt.Y))
                {
                    if (ip.X >= pt.X)
                    {
                        if (pt2.X > pt.X) result = 1 - result;
                        else
                        {
                            // d is the cross product of the edge ends taken relative to pt. Zero
                            // puts pt on the edge; otherwise its sign against the edge direction
                            // decides whether the crossing lies right of pt. For the triangle
                            // (0,0), (4,0), (0,4) and pt (1,1), edge (4,0)-(0,4) gives d = 9 - 1 =
                            // 8 > 0 on a rising edge, so result becomes 1.
                            double d = (ip.X - pt.X) * (pt2.Y - pt.Y) -
                              (pt2.X - pt.X) * (ip.Y - pt.Y);
                            if (d == 0) return -1;
                            else if ((d > 0) == (pt2.Y > ip.Y)) result = 1 - result;
                        }
                    }
                    else
                    {
                        if (pt2.X > pt.X)
                        {
                            double d = (ip.X - pt.X) * (pt2.Y - pt.Y) -
                              (pt2.X - pt.X) * (ip.Y - pt.Y);
                            if (d == 0) return -1;
                            else if ((d > 0) == (pt2.Y > ip.Y)) result = 1 - result;
                        }
                    }
                }
                ip = pt2;
            }
            return result;
        }
    }
}
