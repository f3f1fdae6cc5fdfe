/*
 * Traces a boundary around a 2D point through a set of segments. It first casts a ray in +X from
 * the point and takes the nearest segment hit. From there it walks the chain: each step picks a
 * crossing segment, turns onto it at the crossing point, and records that point. Every segment
 * used is removed from the pool, so the walk ends after at most as many steps as there are
 * segments. The recorded points form the result.
 */
using Grand;
using System.Collections.Generic;
namespace BasePlate.Reg
{
    /// <summary>
    /// A directed segment with unit direction V and normal N. Jao writes the crossing data JP,
    /// Stat, Fang and Len onto the segment it tests.
    /// </summary>
    class Line
    {
        public Point2d SP, EP;
        public Vector2d V;
        private double TOL;
        public double Len;
        public int Stat;
        public bool Fang;
        public Point2d JP;
        public Line(Point2d sp, Point2d ep)
        {
            TOL = 0.0000000001;
            SP = sp;
            EP = ep;
            V = (ep - sp).Normal();
        }
        public Vector2d N
        {
            get
            {
                return V.Rotate90();
            }
        }
        public double Length
        {
            get
            {
                return V * (EP - SP);
            }
        }
        /// <summary>
        /// The segments must properly cross or touch. Collinear pairs, and pairs with both
        /// endpoints of either segment on one side of the other, are rejected.
        /// </summary>
        public bool Jao(Line lx)
        {
            double ds, de;
            ds = N * (lx.SP - SP);
            de = N * (lx.EP - SP);
            if (ds > -TOL && ds < TOL && de > -TOL && de < TOL)
            {
                return false;
            }
            if ((ds > TOL && de > TOL) || (ds < -TOL && de < -TOL))
            {
                return false;
            }
            double ds1 = lx.N * (SP - lx.SP);
            double de1 = lx.N * (EP - lx.SP);
            if ((ds1 > TOL && de1 > TOL) || (ds1 < -TOL && de1 < -TOL))
            {
                return false;
            }
            // The crossing parameter along lx. Its endpoint distances from this line are ds and
            // de, so ds = 2 and de = -2 give 0.5, the midpoint.
            double jao = ds / (ds - de);
            lx.JP = lx.SP + (lx.EP - lx.SP) * jao;
            // Stat is 1 for a crossing at lx.SP, 2 for a crossing at lx.EP, and 0 otherwise. Fang
            // is true when the far part of lx lies on the side N points to.
            if (jao > -TOL && jao < TOL)
            {
                lx.Stat = 1;
                lx.Fang = de > 0;
            }
            else if (jao > 1 - TOL)
            {
                lx.Stat = 2;
                lx.Fang = ds > 0;
            }
            else
            {
                lx.Stat = 0;
                lx.Fang = de > 0;
            }
            // The distance along this line from SP to the crossing. Crossings at or behind SP are
            // refused, so the walk only moves forward.
            lx.Len = V * (lx.JP - SP);
            if (lx.Len < TOL)
            {
                return false;
            }
            return true;
        }
    }
    class FindRegion
    {
        List<Line> Lines;
        Point2d Point;
        private double TOL;
        private List<Point2d> Points;
        public FindRegion(Point2d pt, IList<SegmentLine2d> ls)
        {
            Lines = new List<Line>();
            TOL = 0.0000000001;
            Points = new List<Point2d>();
            Point = pt;
            foreach (var s in ls)
            {
                Lines.Add(new Line(s.StartPoint, s.EndPoint));
            }
            Jishuan();
        }
        private void Add(Point2d pt)
        {
            Points.Add(pt);
        }
        /// <summary>
        /// Among segments spanning Point's Y that are not horizontal, keeps the nearest crossing at
        /// or to the right of Point. That segment is removed and cut to start at the hit, pointing
        /// toward +Y.
        /// </summary>
        private Line Find_X()
        {
            Line line = null;
            double minLen = 0;
            Point2d jp =default( Point2d);
            foreach (var l in Lines)
            {
                if (l.SP.Y >= Point.Y + TOL && l.EP.Y >= Point.Y + TOL)
                {
                    continue;
                }
                if (l.SP.Y < Point.Y - TOL && l.EP.Y < Point.Y - TOL)
                {
                    continue;
                }
                double ds = l.SP.Y - Point.Y;
                double de = l.EP.Y - Point.Y;
                if (System.Math.Abs(ds - de) < TOL)
                {
                    continue;
                }
                double jao = ds / (ds - de);
                Point2d p = l.SP + (l.EP - l.SP) * jao;
                ds = Vector2d.XAxis * (p - Point);
                if (ds < -TOL)
                {
                    continue;
                }
                if (line == null || ds < minLen)
                {
                    line = l;
                    minLen = ds;
                    jp = p;
                }
            }
            if (line != null)
            {
                Lines.Remove(line);
                if (line.V * Vector2d.YAxis < 0)
                {
                    line.EP = line.SP;
                    line.SP = jp;
                    line.V = line.V.R();
                }
                else
                {
                    line.SP = jp;
                }
            }
            return line;
        }
        /// <summary>
        /// Candidates are the remaining segments crossing lx ahead of its start, ordered by
        /// distance. The nearest one turning to the N side is taken, or else the farthest. It is
        /// reoriented to start at the crossing and lead toward its N-side part, or toward its old
        /// start when it was hit at its end.
        /// </summary>
        private Line FindLast(Line lx)
        {
            if (Lines.Count == 0)
            {
                return null;
            }
            var ls = new List<Line>();
            foreach (var v in Lines)
            {
                if (lx.Jao(v))
                {
                    ls.Add(v);
                }
            }
            if (ls.Count == 0)
            {
                return null;
            }
            ls.Sort((a, b) => a.Len.CompareTo(b.Len));
            Line lz = null;
            
            foreach (var v in ls)
            {
                if (v.Fang)
                {
                    lz = v;
                    break;
                }
            }
            if (lz == null)
            {
                 lz = ls[ls.Count - 1];
            }
            Lines.Remove(lz);
            if (lz.Stat == 0)
            {
                if (lz.Fang)
                {
                    lz.SP = lz.JP;
                }
                else
                {
                    lz.EP = lz.SP;
                    lz.SP = lz.JP;
                    lz.V = lz.V.R();
                }
            }
            else if (lz.Stat == 2)
            {
                lz.EP = lz.SP;
                lz.SP = lz.JP;
                lz.V = lz.V.R();
            }
            Add(lz.JP);
            return lz;
        }
        /// <summary>
        /// Records the ray hit first and then each crossing point until FindLast finds no
        /// candidate.
        /// </summary>
        private void Jishuan()
        {
            var ln =Find_X();
            if (ln == null)
            {
                return;
            }
            Add(ln.SP);
            do
            {
                ln = FindLast(ln);
            } while (ln != null);
        }
        /// <summary>
        /// Fewer than two traced points give null.
        /// </summary>
        public Point2d[] GetPoints()
        {
            return Points.Count < 2 ? null : Points.ToArray();
        }
    }
}
