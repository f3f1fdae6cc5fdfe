/*
 * Holds a triangle mesh as shared point objects that each know the triangles touching them. The
 * mesh is built from a point list plus index triples and written back out in compact form. A
 * Triang registers itself with its three NPoints when constructed, so the per-point lists fill as
 * the constructor reads the index array. GetData then emits only the points some triangle touches
 * and renumbers the triangle indices to match.
 */
using System;
using System.Collections.Generic;
using Grand;

namespace Snow
{
    class Network
    {
        class NPoint
        {
            public Point3d Pt;
            public int ID;
            public List<Triang> Triangs = new List<Triang>();
            public NPoint(Point3d pt) { Pt = pt; }
        }

        class Triang
        {
            private NPoint P0, P1, P2;
            /// <summary>
            /// Registering here is what fills NPoint.Triangs; setting a vertex through the indexer
            /// later does not update either point's list.
            /// </summary>
            public Triang (NPoint p0, NPoint p1, NPoint p2)
            {
                P0 = p0;
                P1 = p1;
                P2 = p2;
                P0.Triangs.Add(this);
                P1.Triangs.Add(this);
                P2.Triangs.Add(this);
            }

            public NPoint this[int i]
            {
                get
                {
                    switch (i)
                    {
                        case 0 : return P0;
                        case 1 : return P1;
                        case 2 : return P2;
                        default : throw new ArgumentException("索引操出界线");
                    }
                }
                set
                {
                    switch (i)
                    {
                        case 0 : P0 = value; break;
                        case 1 : P1 = value; break;
                        case 2 : P2 = value; break;
                        default : throw new ArgumentException("索引操出界线");
                    }
                }
            }
        }

        private List<NPoint> Points = new List<NPoint>();
        private List<Triang> Triangs = new List<Triang>();

        public Network() { }
        public Network(IList<Point3d> pts, IList<int> ts)
        {
            for (int i = 0; i < pts.Count; i++)
                Points.Add(new NPoint(pts[i]));

            // Only whole triples are read: seven indices give two triangles, and the seventh is
            // ignored.
            for (int i = 2; i < ts.Count; i+=3)
            {
                int i0 = ts[i - 2];
                int i1 = ts[i - 1];
                int i2 = ts[i];
                Triang t = new Triang(Points[i0], Points[i1], Points[i2]);
                Triangs.Add(t);
            }
            
        }

        public void GetData(List<Point3d> pts, List<int> ts)
        {
            for (int i = 0; i < Points.Count; i++)
            {
                if (Points[i].Triangs.Count > 0)
                {
                    // ID is the point's position in pts, counting any entries already there. For
                    // example, with pts empty and point 1 unused, points 0, 2 and 3 get IDs 0, 1
                    // and 2.
                    Points[i].ID = pts.Count;
                    pts.Add(Points[i].Pt);

                }
            }

            // Uses the IDs just assigned; every triangle's points received one because they are in
            // use.
            for (int i = 0; i < Triangs.Count; i++)
            {
                ts.Add(Triangs[i][0].ID);
                ts.Add(Triangs[i][1].ID);
                ts.Add(Triangs[i][2].ID);
            }
        }
        
    }
}
