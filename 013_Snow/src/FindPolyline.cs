/*
 * Joins connected lines and arcs into one DbPolyline, starting from a seed entity and pulling
 * matching pieces out of a shared list. The constructor turns a DbLine or DbArc seed into a
 * two-vertex polyline and tracks its free ends in SP and EP. Find then keeps asking Jehe whether
 * some list entry touches either end, and removes each joined entry from the caller's list.
 * Chaining stops when a full pass finds no match. For any other seed type the list is left
 * untouched and GetPolyline returns null.
 */
using System;
using System.Collections.Generic;
using Grand;

namespace Snow
{
    public class FindPolyline
    {
        private DbPolyline m_Poly;
        /// <summary>
        /// Current free ends of the chain: SP is the first vertex and EP the last, and both move
        /// outward as pieces are joined.
        /// </summary>
        private Point2d SP, EP;
        private List<Entity> m_ps;
        public DbPolyline GetPolyline() => m_Poly;
        /// <summary>
        /// Types are compared exactly, so subclasses of DbLine or DbArc are treated like any other
        /// entity. For an arc seed the bulge sits on the first vertex, which matches the arc's
        /// start-to-end direction.
        /// </summary>
        public FindPolyline(Entity e, List<Entity> es)
        {
            m_Poly = null;
            m_ps = es;
            if (e.GetType() == typeof(DbLine))
            {
                var d = (DbLine)e;
                var p2s = new Point2d[2];
                p2s[0] = d.StartPoint().To2d();
                p2s[1] = d.EndPoint().To2d();
                m_Poly = new DbPolyline(p2s, 1, false);
                SP = m_Poly.GetVertex(0).To2d();
                EP = m_Poly.GetVertex(1).To2d();
            }
            else if (e.GetType() == typeof(DbArc))
            {
                var d = (DbArc)e;
                var p1 = d.StartPoint.To2d();
                var v1 = new PolyPoint(p1);
                var p2 = d.EndPoint.To2d();
                var v2 = new PolyPoint(p2);
                v1.C = d.GetBulge();
                m_Poly = new DbPolyline(new PolyPoint[] { v1, v2 }, 1, false);
                SP = m_Poly.GetVertex(0).To2d();
                EP = m_Poly.GetVertex(1).To2d();
            }
            else
            {
                return;
            }
            Find();
        }

        /// <summary>
        /// Ends are tried in a fixed order, and the first match wins: SP against the entity's
        /// start, then its end, then EP against its start and end. A line adds its far endpoint as
        /// a new first or last vertex. For an arc joined at the front, the new first vertex carries
        /// the bulge, negated when the arc's start touches SP. At the back, the bulge goes on the
        /// current last vertex before the far point is appended, negated when the arc's end touches
        /// EP.
        /// </summary>
        bool Jehe(Entity e)
        {
            if (m_ps.Count == 0) return false;
            if (e.GetType() == typeof(DbLine))
            {
                var d = (DbLine)e;
                var p1 = d.StartPoint().To2d();
                if (EPT(SP, p1))
                {
                    var p2 = d.EndPoint().To2d();
                    SP = p2;
                    var v = new PolyPoint(SP);
                    m_Poly.AddVertex(v, 0);
                    return true;
                }
                var p3 = d.EndPoint().To2d();
                if (EPT(SP, p3))
                {
                    var p4 = d.StartPoint().To2d();
                    SP = p4;
                    var v = new PolyPoint(SP);
                    m_Poly.AddVertex(v, 0);
                    return true;
                }

                var p5 = d.StartPoint().To2d();
                if (EPT(EP, p5))
                {
                    var p6 = d.EndPoint().To2d();
                    EP = p6;
                    var v = new PolyPoint(EP);
                    m_Poly.AddPoint(v);
                    return true;
                }
                var p7 = d.EndPoint().To2d();
                if (EPT(EP, p7))
                {
                    var p6 = d.StartPoint().To2d();
                    EP = p6;
                    var v = new PolyPoint(EP);
                    m_Poly.AddPoint(v);
                    return true;
                }
            }
            else if (e.GetType() == typeof(DbArc))
            {
                var d = (DbArc)e;
                var p1 = d.StartPoint.To2d();
                var p2 = d.EndPoint.To2d();
                if (EPT(SP, p1))
                {
                    var v = new PolyPoint(p2);
                    v.C = -d.GetBulge();
                    SP = p2;
                    m_Poly.AddVertex(v, 0);
                    return true;
                }
                if (EPT(SP, p2))
                {
                    var v = new PolyPoint(p1);
                    v.C = d.GetBulge();
                    SP = p1;
                    m_Poly.AddVertex(v, 0);
                    return true;
                }
                if (EPT(EP, p1))
                {
                    EP = p2;
                    m_Poly.SetTudu(m_Poly.PointCount - 1, d.GetBulge());
                    m_Poly.AddPoint(p2);
                    return true;
                }
                if (EPT(EP, p2))
                {
                    EP = p1;
                    m_Poly.SetTudu(m_Poly.PointCount - 1, -d.GetBulge());
                    m_Poly.AddPoint(p1);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Points match when they differ by less than 2 on each axis. For example, (0,0) and (1.9,
        /// −1.5) match, but (0,0) and (2,0) do not.
        /// </summary>
        bool EPT(Point2d p1, Point2d p2)
        {
            return System.Math.Abs(p1.X - p2.X) < 2 && System.Math.Abs(p1.Y - p2.Y) < 2;
        }

        /// <summary>
        /// Scans from the start of the list. On the first entity Jehe joins, it removes that entity
        /// and starts a new scan, because the join moved SP or EP and an earlier entry may now fit.
        /// Each join adds one level of recursion.
        /// </summary>
        private void Find()
        {
            for (int i = 0; i < m_ps.Count; i++)
            {
                var es = m_ps[i];
                if (Jehe(es))
                {
                    m_ps.RemoveAt(i);
                    Find();
                    return;
                }
            }
        }

    }
}
