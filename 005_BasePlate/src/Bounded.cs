/*
 * Builds a cleaned outline of 3D points together with a unit normal. GetNormal picks three
 * well-separated, non-collinear points to get the normal, and Creator then removes closing and
 * repeated vertices. Both steps use the one-unit closeness test Pike, and a null from either step
 * makes the whole result null.
 */
using Grand;
using System.Linq;
using System.Collections.Generic;
namespace BasePlate
{
    class Bounded
    {
        private Point3d[] Points;
        private Vector3d N;
        /// <summary>
        /// Fills a new instance and never reads the receiver's fields. It returns null when no
        /// normal exists or when the trimmed range leaves n below 2.
        /// </summary>
        internal Bounded Creator(IList<Point3d> pts)
        {
            var nr = GetNormal(pts);
            if (nr == null)
            {
                return null;
            }
            var pt0 = pts[0];
            // First drops trailing points within one unit of pts[0], such as a repeated closing
            // vertex. It then drops trailing points within one unit of their predecessor, so
            // [A,B,C,A'] with A' next to A gives n = 2.
            int n = pts.Count - 1;
            while (n > 0 && Pike(pts[n], pt0))
            {
                n--;
            }
            while (n > 0 && Pike(pts[n], pts[n - 1]))
            {
                n--;
            }
            if (n < 2)
            {
                return null;
            }
            var ls = new List<Point3d>();
            var pt1 = pts[0];
            ls.Add(pt1);
            // A point is kept only if it is more than one unit from the last kept point, so a run
            // of near-duplicates collapses to its first member.
            for (int i = 1; i <= n; i++)
            {
                if (Pike(pt1, pts[i]))
                {
                    continue;
                }
                pt1 = pts[i];
                ls.Add(pt1);
            }
            if (ls.Count < 2)
            {
                return null;
            }
            return new Bounded() { Points = ls.ToArray(), N = nr.Value };
        }
        /// <summary>
        /// True when the points are at most one unit apart. The per-axis test rejects clearly
        /// distant pairs before the squared length is computed.
        /// </summary>
        private bool Pike(Point3d p1, Point3d p2)
        {
            if (System.Math.Abs(p1.X - p2.X) > 1 || System.Math.Abs(p1.Y - p2.Y) > 1 || System.Math.Abs(p1.Z - p2.Z) > 1)
            {
                return false;
            }
            return (p1 - p2).LengthSqrd() <= 1;
        }
        private Vector3d? GetNormal(IList<Point3d> pts)
        {
            if (pts == null || pts.Count < 3)
            {
                return null;
            }
            // Slot 0 stays pts[0]. Slot 1 becomes the first point more than one unit from it, and
            // slot 2 the first later point lying more than one unit off the line through slots 0
            // and 1. The counter p reaches 2 only when all three slots are found.
            var pts2 = new Point3d[] { pts[0], pts[0], pts[0] };
            int p = 0;
            for (int i = 0; i < pts.Count && p != 2; i++)
            {
                if (i == 0)
                {
                    continue;
                }
                else if (p == 0)
                {
                    if (!Pike(pts2[0], pts[i]))
                    {
                        pts2[1] = pts[i];
                        p = 1;
                    }
                }
                else
                {
                    if (!Pike(pts2[1], pts[i]))
                    {
                        pts2[2] = pts[i];
                        var d = (pts2[1] - pts2[0]).Normal();
                        var len = d * (pts2[2] - pts2[0]);
                        var pt = pts2[0] + d * len;
                        if ((pt - pts2[2]).Length() > 1)
                        {
                            p = 2;
                        }
                    }
                }


            }
            if (p != 2)
            {
                return null;
            }
            // The normal is the % product of the two edges that meet at slot 1, normalized.
            var n = (pts2[0] - pts2[1]) % (pts2[2] - pts2[1]);
            return n.Normal();
        }

    }
}
