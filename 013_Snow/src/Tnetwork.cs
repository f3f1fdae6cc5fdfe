using Grand;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Snow
{
    /// <summary>
    /// Triangle mesh held as a shared point list plus triangles that refer to points by index.
    /// Points are merged within a distance of 1, so several nearby positions collapse to one index.
    /// </summary>
    public class Tnetwork
    {
        /// <summary>
        /// Plane-side tolerance: a point within 1e-10 of a triangle's plane counts as lying on it.
        /// </summary>
        static double WC = 1e-10;

        private List<Point3d> Points;
        private LinkedList<Triangle> Triangles;
        /// <summary>
        /// Stays Infinity until Cube sets it, so the bound test in Splitter then passes for every
        /// triangle.
        /// </summary>
        private Bound3d Bound = Bound3d.Infinity;

        #region "数组"
        /// <summary>
        /// Triangles are rebuilt against the copy so their indices resolve in the copy's Points
        /// list, not this one.
        /// </summary>
        private Tnetwork Copy()
        {
            Tnetwork tn = new Tnetwork();
            tn.Points = Points.ToList();
            tn.Triangles = new LinkedList<Triangle>();
            for (LinkedListNode<Triangle> t = Triangles.First; t != null; t = t.Next)
            {
                tn.Triangles.AddLast(new Triangle(tn, t.Value.Pt0, t.Value.Pt1, t.Value.Pt2, t.Value.N));
            }
            tn.Bound = Bound;
            return tn;
        }
        /// <summary>
        /// Points count as equal when they are within distance 1. The per-axis check rejects far
        /// points cheaply before squaring. Example: offset (0.6,0.6,0.6) passes every axis test,
        /// but its squared length is 1.08, so the points differ.
        /// </summary>
        private bool Equals(Point3d p1, Point3d p2)
        {
            Vector3d v = p1 - p2;
            if (Math.Abs(v.X) > 1 || Math.Abs(v.Y) > 1 || Math.Abs(v.Z) > 1)
                return false;
            if (v.LengthSqrd() > 1)
                return false;
            return true;
        }
        /// <summary>
        /// Linear search returns the index of the first stored point within distance 1 of pt. A
        /// split point near an existing vertex therefore reuses that vertex instead of adding a new
        /// one.
        /// </summary>
        private int AddPoint(Point3d pt)
        {
            for (int i = 0; i < Points.Count; i++)
            {
                if (Equals(Points[i], pt))
                    return i;
            }
            Points.Add(pt);
            return Points.Count - 1;
        }
        #endregion

        #region 立方体
        /// <summary>
        /// Box with one corner at pt and sides x, y, z, rotated about the common perpendicular of n
        /// and Z by the angle between them. acos gives that angle only if n has unit length.
        /// </summary>
        public static Tnetwork Cube(Point3d pt, Vector3d n, double x, double y, double z)
        {
            Vector3d ax = n % Vector3d.ZAxis;
            ax = ax.LengthSqrd() == 0 ? Vector3d.XAxis : ax.Normal();
            double angle = Math.Acos(n * Vector3d.ZAxis);
            Matrax3d m = Matrax3d.CreateRotate(ax, angle);
            m.Move(pt.X, pt.Y, pt.Z);

            Tnetwork tn = new Tnetwork();
            // Corners 0-3 are the z=0 face in order (0,0), (x,0), (x,y), (0,y). Corners 4-7 repeat
            // that order at height z.
            tn.Points = new List<Point3d>(8)
            {
                m * new Point3d(0, 0, 0),
                m * new Point3d(x, 0, 0),
                m * new Point3d(x,y, 0),
                m * new Point3d(0,y, 0),
                m * new Point3d(0,0,z),
                m * new Point3d(x,0,z),
                m * new Point3d(x,y,z),
                m * new Point3d(0,y,z)
            };
            tn.Triangles = new LinkedList<Triangle>();
            // Each face is two triangles wound to match the rotated axis given as its normal.
            // Bottom uses -Z and top the reversed vector.
            ax = m * -Vector3d.ZAxis; tn.Triangles.AddLast(new Triangle(tn, 0, 2, 1, ax));
                                      tn.Triangles.AddLast(new Triangle(tn, 0, 3, 2, ax));

            ax = -ax; tn.Triangles.AddLast(new Triangle(tn, 4, 5, 6, ax));
                      tn.Triangles.AddLast(new Triangle(tn, 4, 6, 7, ax));

            ax = m * -Vector3d.YAxis; tn.Triangles.AddLast(new Triangle(tn, 0, 5, 4, ax));
                                      tn.Triangles.AddLast(new Triangle(tn, 0, 1, 5, ax));

            ax = m * Vector3d.XAxis; tn.Triangles.AddLast(new Triangle(tn, 1, 6, 5, ax));
                                     tn.Triangles.AddLast(new Triangle(tn, 1, 2, 6, ax));

            ax = m * Vector3d.YAxis; tn.Triangles.AddLast(new Triangle(tn, 2, 7, 6, ax));
                                     tn.Triangles.AddLast(new Triangle(tn, 2, 3, 7, ax));

            ax = m * -Vector3d.XAxis; tn.Triangles.AddLast(new Triangle(tn, 3, 4, 7, ax));
                                      tn.Triangles.AddLast(new Triangle(tn, 3, 0, 4, ax));
            // Bound must be set here so Splitter can skip far triangles of the other mesh.
            tn.Bound = new Bound3d(tn.Points);
            return tn;
        }

        #endregion

        #region 表面  曲面
        public void GetSurface()
        {
            for (LinkedListNode<Triangle> t1 = Triangles.First; t1 != null; t1 = t1.Next)
            {
            }
        }

        private class Surface
        {
            private List<Point3d> Points;
            private LinkedList<int> Ts;
            private Vector3d N;

            /// <summary>
            /// Loop starts as the triangle's three vertex indices in winding order.
            /// </summary>
            public Surface(Triangle t)
            {
                N = t.N;
                Ts = new LinkedList<int>();
                Ts.AddLast(t.Pt0);
                Ts.AddLast(t.Pt1);
                Ts.AddLast(t.Pt2);
            }
            /// <summary>
            /// Grows the loop when t has the same normal and shares an edge, in either direction,
            /// with two consecutive loop points. Its third vertex is inserted between them.
            /// </summary>
            public bool Add(Triangle t)
            {
                if (N != t.N)
                    return false;

                for (LinkedListNode<int> n1 = Ts.First; n1 != null; n1 = n1.Next)
                {
                    // Previous of the first node is null, so it wraps to the last node and the
                    // closing edge from last to first is also tested.
                    int pt1 = (n1.Previous == null) ? Ts.Last.Value : n1.Previous.Value;
                    int pt2 = n1.Value;
                    if ((t.Pt0 == pt1 && t.Pt1 == pt2) || (t.Pt1 == pt1 && t.Pt0 == pt2))
                    {
                        Ts.AddBefore(n1, t.Pt2);
                        return true;
                    }
                    if ((t.Pt1 == pt1 && t.Pt2 == pt2) || (t.Pt2 == pt1 && t.Pt1 == pt2))
                    {
                        Ts.AddBefore(n1, t.Pt0);
                        return true;
                    }
                    if ((t.Pt2 == pt1 && t.Pt0 == pt2) || (t.Pt0 == pt1 && t.Pt2 == pt2))
                    {
                        Ts.AddBefore(n1, t.Pt1);
                        return true;
                    }
                }
                return false;
            }

        }

        #endregion

        /// <summary>
        /// Every triangle draws all three edges, so an edge shared by two triangles is drawn twice.
        /// </summary>
        public void Draw(Geometry g)
        {
            for (LinkedListNode<Triangle> t = Triangles.First; t != null; t = t.Next)
            {
                g.SetColor(System.Drawing.Color.White);
                g.DrawLine(t.Value[0], t.Value[1]);
                g.DrawLine(t.Value[1], t.Value[2]);
                g.DrawLine(t.Value[2], t.Value[0]);
            }
        }
        private void Arrange()
        {
        }
        #region 布尔交集运算

        /// <summary>
        /// Only t1 is changed. It is first cut along t2's faces, then loses the triangles lying on
        /// or inside t2. t2 is read, not modified.
        /// </summary>
        public static void Union(ref Tnetwork t1, ref Tnetwork t2)
        {
            t1.Splitter(t2);

            t1.DeleteTriangle(t2);
        }
        /// <summary>
        /// Removes each triangle whose centroid, projected along the nearest containing face of t,
        /// has signed distance below 1 from that face.
        /// </summary>
        private void DeleteTriangle(Tnetwork t)
        {
            LinkedListNode<Triangle> n = Triangles.First;
            while (n != null)
            {
                Point3d p1 = n.Value.CorePoint;
                double newDist = double.MaxValue;
                for (LinkedListNode<Triangle> t1 = t.Triangles.First; t1 != null; t1 = t1.Next)
                {
                    // Signed along t1's normal. Example: face at z=0 with normal +Z and centroid
                    // at z=-2 gives -2, so the triangle is removed. A centroid at z=3 gives 3.
                    double dist = t1.Value.N * (p1 - t1.Value[0]);
                    if (Math.Abs(dist) < Math.Abs(newDist))
                    {
                        // Foot of the perpendicular. It must fall inside t1, or this face is not
                        // the one above or below the centroid.
                        Point3d cp = p1 - t1.Value.N * dist;
                        if (t1.Value.InPoint(cp))
                            newDist = dist;
                    }
                }
                // Negative distances also pass, so triangles on the side opposite the normal are
                // dropped. With no qualifying face, newDist stays MaxValue and the triangle is
                // kept.
                if (newDist < 1)
                {
                    LinkedListNode<Triangle> n1 = n;
                    // Advance before Remove so the loop keeps a live next node.
                    n = n.Next;
                    Triangles.Remove(n1);
                }
                else
                    n = n.Next;
            }
        }
        /// <summary>
        /// 分割交面
        /// </summary>
        private void Splitter(Tnetwork t2)
        {
            for (LinkedListNode<Triangle> n = t2.Triangles.First; n != null; n = n.Next)
            {
                if (n.Value.Bound.IsUnion(Bound))
                    Splitter(n.Value);
            }
        }
        /// <summary>
        /// Splits every triangle of this mesh that crosses tf and replaces it in place with its
        /// pieces.
        /// </summary>
        private void Splitter(Triangle tf)
        {
            for (LinkedListNode<Triangle> n = Triangles.First; n != null; n = n.Next)
            {
                Triangle tb = n.Value;
                XLine la, lb;
                // la strength 2 means tb's cut runs through its face, not just along an edge or at
                // a vertex. lb strength 0 would mean tf touches at a single vertex only.
                if (tb.Intersect(tf, out la, out lb) && la.GetStrong() >= 2 && lb.GetStrong() != 0)
                {
                    Triangle[] t = GetTriangle(tb, la, lb);
                    if (t != null)
                    {
                        // Pieces go in the same list position. n ends on the last inserted piece,
                        // so the new pieces are not retested against tf in this pass.
                        n.Value = t[0];
                        for (int i = 1; i < t.Length; i++)
                            n = Triangles.AddAfter(n, t[i]);
                    }
                }
            }
        }
        /// <summary>
        /// Uses the overlap of the two cut segments along their common line: the later start and
        /// the earlier end. An end taken from Lb lies inside tb, so its type is FACE.
        /// </summary>
        private Triangle[] GetTriangle(Triangle tb, XLine La, XLine Lb)
        {
            Point3d startPos, endPos;
            PtType startType, endType;
            if (Lb.StartDist > La.StartDist)
            {
                startType = PtType.FACE;
                startPos = Lb.StartPos;
            }
            else
            {
                startType = La.StartType;
                startPos = La.StartPos;
            }
            if (Lb.EndDist < La.EndDist)
            {
                endType = PtType.FACE;
                endPos = Lb.EndPos;
            }
            else
            {
                endType = La.EndType;
                endPos = La.EndPos;
            }

            // Both ends at vertices means the cut follows an edge, so nothing is split.
            if (startType == PtType.POINT && endType == PtType.POINT)
                return null;
            if (startType == PtType.POINT && endType == PtType.EDGE)
                return breakFaceInTwo(tb, endPos, La.EndPoint);
            if (startType == PtType.EDGE && endType == PtType.POINT)
                return breakFaceInTwo(tb, startPos, La.StartPoint);
            if (startType == PtType.POINT && endType == PtType.FACE)
                return breakFaceInThree(tb, endPos, La.StartPoint);
            if (startType == PtType.FACE && endType == PtType.POINT)
                return breakFaceInThree(tb, startPos, La.EndPoint);
            if (startType == PtType.EDGE && endType == PtType.EDGE)
                return breakFaceInThree(tb, startPos, endPos, La.StartPoint, La.EndPoint);
            if (startType == PtType.EDGE && endType == PtType.FACE)
                return breakFaceInFour(tb, startPos, endPos, La.StartPoint);
            if (startType == PtType.FACE && endType == PtType.EDGE)
                return breakFaceInFour(tb, endPos, startPos, La.EndPoint);
            if (startType == PtType.FACE && endType == PtType.FACE)
            {
                // Picks the vertex whose direction to endPos is most parallel to the cut.
                // linedPoint is 1-based, so 1 means Pt0.
                Vector3d dir = (startPos - endPos).Normal();
                double d0 = Math.Abs(dir * (endPos - tb[0]).Normal());
                double d1 = Math.Abs(dir * (endPos - tb[1]).Normal());
                double d2 = Math.Abs(dir * (endPos - tb[2]).Normal());
                int linedPoint;
                Point3d linedPos;
                if (d0 > d1 && d0 > d2)
                {
                    linedPoint = 1;
                    linedPos = tb[0];
                }
                else if (d1 > d2 && d1 > d0)
                {
                    linedPoint = 2;
                    linedPos = tb[1];
                }
                else
                {
                    linedPoint = 3;
                    linedPos = tb[2];
                }
                // The cut point farther from that vertex is passed first as newPoint1.
                if ((linedPos - startPos).Length() > (linedPos - endPos).Length())
                    return breakFaceInFive(tb, startPos, endPos, linedPoint);
                return breakFaceInFive(tb, endPos, startPos, linedPoint);
            }
            return null;
        }
        /// <summary>
        /// Replaces face with two triangles around the new edge point. Both keep face.N.
        /// </summary>
        private Triangle[] breakFaceInTwo(Triangle face, Point3d newPoint, int endPoint)
        {
            int np = AddPoint(newPoint);
            Triangle[] t = new Triangle[2];
            if (endPoint == face.Pt0)
            {
                t[0] = new Triangle(this, face.Pt0, np, face.Pt2, face.N);
                t[1] = new Triangle(this, face.Pt1, face.Pt2, np, face.N);
            }
            else if (endPoint == face.Pt1)
            {
                t[0] = new Triangle(this, face.Pt1, np, face.Pt0, face.N);
                t[1] = new Triangle(this, face.Pt2, face.Pt0, np, face.N);
            }
            else
            {
                t[0] = new Triangle(this, face.Pt2, np, face.Pt1, face.N);
                t[1] = new Triangle(this, face.Pt0, face.Pt1, np, face.N);
            }
            return t;
        }
        /// <summary>
        /// Fans the interior point to the three edges. endPoint only changes the order of the
        /// pieces, not the set.
        /// </summary>
        private Triangle[] breakFaceInThree(Triangle face, Point3d newPoint, int endPoint)
        {
            int np = AddPoint(newPoint);
            Triangle[] t = new Triangle[3];
            if (endPoint == face.Pt0)
            {
                t[0] = new Triangle(this, face.Pt0, face.Pt1, np, face.N);
                t[1] = new Triangle(this, face.Pt1, face.Pt2, np, face.N);
                t[2] = new Triangle(this, face.Pt2, face.Pt0, np, face.N);
            }
            else if (endPoint == face.Pt1)
            {
                t[0] = new Triangle(this, face.Pt1, face.Pt2, np, face.N);
                t[1] = new Triangle(this, face.Pt2, face.Pt0, np, face.N);
                t[2] = new Triangle(this, face.Pt0, face.Pt1, np, face.N);
            }
            else
            {
                t[0] = new Triangle(this, face.Pt2, face.Pt0, np, face.N);
                t[1] = new Triangle(this, face.Pt0, face.Pt1, np, face.N);
                t[2] = new Triangle(this, face.Pt1, face.Pt2, np, face.N);
            }
            return t;
        }
        private Triangle[] breakFaceInThree(Triangle face, Point3d newPoint1, Point3d newPoint2, int startPoint, int endPoint)
        {
            Triangle[] t = new Triangle[3];
            int np1 = AddPoint(newPoint1);
            int np2 = AddPoint(newPoint2);
            if (startPoint == face.Pt0 && endPoint == face.Pt1)
            {
                t[0] = new Triangle(this, face.Pt0, np1, np2, face.N);
                t[1] = new Triangle(this, face.Pt0, np2, face.Pt2, face.N);
                t[2] = new Triangle(this, np1, face.Pt1, np2, face.N);
            }
            else if (startPoint == face.Pt1 && endPoint == face.Pt0)
            {
                t[0] = new Triangle(this, face.Pt0, np2, np1, face.N);
                t[1] = new Triangle(this, face.Pt0, np1, face.Pt2, face.N);
                t[2] = new Triangle(this, np2, face.Pt1, np1, face.N);
            }
            else if (startPoint == face.Pt1 && endPoint == face.Pt2)
            {
                t[0] = new Triangle(this, face.Pt1, np1, np2, face.N);
                t[1] = new Triangle(this, face.Pt1, np2, face.Pt0, face.N);
                t[2] = new Triangle(this, np1, face.Pt2, np2, face.N);
            }
            else if (startPoint == face.Pt2 && endPoint == face.Pt1)
            {
                t[0] = new Triangle(this, face.Pt1, np2, np1, face.N);
                t[1] = new Triangle(this, face.Pt1, np1, face.Pt0, face.N);
                t[2] = new Triangle(this, np2, face.Pt2, np1, face.N);
            }
            else if (startPoint == face.Pt2 && endPoint == face.Pt0)
            {
                t[0] = new Triangle(this, face.Pt2, np1, np2, face.N);
                t[1] = new Triangle(this, face.Pt2, np2, face.Pt1, face.N);
                t[2] = new Triangle(this, np1, face.Pt0, np2, face.N);
            }
            else
            {
                t[0] = new Triangle(this, face.Pt2, np2, np1, face.N);
                t[1] = new Triangle(this, face.Pt2, np1, face.Pt1, face.N);
                t[2] = new Triangle(this, np2, face.Pt0, np1, face.N);
            }
            return t;
        }
        /// <summary>
        /// np1 is the edge point and np2 the interior point. Four pieces, all fanned around np2.
        /// </summary>
        private Triangle[] breakFaceInFour(Triangle face, Point3d newPoint1, Point3d newPoint2, int endPoint)
        {
            Triangle[] t = new Triangle[4];
            int np1 = AddPoint(newPoint1);
            int np2 = AddPoint(newPoint2);
            if (endPoint == face.Pt0)
            {
                t[0] = new Triangle(this, face.Pt0, np1, np2, face.N);
                t[1] = new Triangle(this, np1, face.Pt1, np2, face.N);
                t[2] = new Triangle(this, face.Pt1, face.Pt2, np2, face.N);
                t[3] = new Triangle(this, face.Pt2, face.Pt0, np2, face.N);
            }
            else if (endPoint == face.Pt1)
            {
                t[0] = new Triangle(this, face.Pt1, np1, np2, face.N);
                t[1] = new Triangle(this, np1, face.Pt2, np2, face.N);
                t[2] = new Triangle(this, face.Pt2, face.Pt0, np2, face.N);
                t[3] = new Triangle(this, face.Pt0, face.Pt1, np2, face.N);
            }
            else
            {
                t[0] = new Triangle(this, face.Pt2, np1, np2, face.N);
                t[1] = new Triangle(this, np1, face.Pt0, np2, face.N);
                t[2] = new Triangle(this, face.Pt0, face.Pt1, np2, face.N);
                t[3] = new Triangle(this, face.Pt1, face.Pt2, np2, face.N);
            }
            return t;
        }
        /// <summary>
        /// Both new points lie inside the face. Five pieces cover it, all keeping face.N.
        /// </summary>
        private Triangle[] breakFaceInFive(Triangle face, Point3d newPoint1, Point3d newPoint2, int linedPoint)
        {
            int np1 = AddPoint(newPoint1);
            int np2 = AddPoint(newPoint2);
            Triangle[] t = new Triangle[5];
            if (linedPoint == 1)
            {
                t[0] = new Triangle(this, face.Pt1, face.Pt2, np1, face.N);
                t[1] = new Triangle(this, face.Pt1, np1, np2, face.N);
                t[2] = new Triangle(this, face.Pt2, np2, np1, face.N);
                t[3] = new Triangle(this, face.Pt1, np2, face.Pt0, face.N);
                t[4] = new Triangle(this, face.Pt2, face.Pt0, np2, face.N);
            }
            else if (linedPoint == 2)
            {
                t[0] = new Triangle(this, face.Pt2, face.Pt0, np1, face.N);
                t[1] = new Triangle(this, face.Pt2, np1, np2, face.N);
                t[2] = new Triangle(this, face.Pt0, np2, np1, face.N);
                t[3] = new Triangle(this, face.Pt2, np2, face.Pt1, face.N);
                t[4] = new Triangle(this, face.Pt0, face.Pt1, np2, face.N);
            }
            else
            {
                t[0] = new Triangle(this, face.Pt0, face.Pt1, np1, face.N);
                t[1] = new Triangle(this, face.Pt0, np1, np2, face.N);
                t[2] = new Triangle(this, face.Pt1, np2, np1, face.N);
                t[3] = new Triangle(this, face.Pt0, np2, face.Pt2, face.N);
                t[4] = new Triangle(this, face.Pt1, face.Pt2, np2, face.N);
            }
            return t;
        }
        private enum PtType
        {
            UNKNOWN,
            POINT,
            FACE,
            EDGE
        };
        private class XLine
        {
            /// <summary>
            /// Segments whose ranges along the line overlap by no more than this count as disjoint.
            /// </summary>
            public static double TOL = 1.000000013351432e-10;
            public Line3d Line;
            public Point3d StartPos;
            public Point3d EndPos;
            public double StartDist;
            public double EndDist;
            /// <summary>
            /// 线交点在三角的类型
            /// </summary>
            public PtType StartType;
            public PtType EndType;
            public int StartPoint;
            public int EndPoint;
            /// <summary>
            /// sign holds each face vertex's side of the other plane: -1, 0 or 1.
            /// </summary>
            public XLine(Line3d line, Triangle face, int[] sign)
            {
                Line = line;
                int index = 0;

                // A vertex on the plane becomes an end. If the other two vertices lie on the same
                // side, it is the only contact and fills both ends.
                if (sign[0] == 0)
                {
                    SetPoint(face, 0, ref index);
                    if (sign[1] == sign[2])
                        SetPoint(face, 0, ref index);
                }
                if (sign[1] == 0)
                {
                    SetPoint(face, 1, ref index);
                    if (sign[0] == sign[2])
                        SetPoint(face, 1, ref index);
                }
                if (sign[2] == 0)
                {
                    SetPoint(face, 2, ref index);
                    if (sign[0] == sign[1])
                        SetPoint(face, 2, ref index);
                }

                // Edges whose vertices lie strictly on opposite sides supply the remaining ends.
                // The set calls stop adding after two ends.
                if (index != 2)
                {
                    if ((sign[0] == 1 && sign[1] == -1) || (sign[0] == -1 && sign[1] == 1))
                    {
                        SetEdge(face, 0, 1, ref index);
                    }
                    if ((sign[1] == 1 && sign[2] == -1) || (sign[1] == -1 && sign[2] == 1))
                    {
                        SetEdge(face, 1, 2, ref index);
                    }
                    if ((sign[2] == 1 && sign[0] == -1) || (sign[2] == -1 && sign[0] == 1))
                    {
                        SetEdge(face, 2, 0, ref index);
                    }
                }

            }
            public bool Intersect(XLine segment)
            {
                // Requires overlap greater than TOL. Ranges that only touch are treated as not
                // intersecting.
                if (this.EndDist < segment.StartDist + XLine.TOL || segment.EndDist < this.StartDist + XLine.TOL)
                {
                    return false;   // 线段与其全面不相交
                }
                return true;
            }
            /// <summary>
            /// Returns 0 when both ends are the same vertex and 1 when the ends are two vertices.
            /// Any end on an edge or face gives 2.
            /// </summary>
            public int GetStrong()
            {
                if (StartType == PtType.POINT && EndType == PtType.POINT)
                {
                    if (StartPoint == EndPoint)
                        return 0;
                    return 1;
                }
                return 2;
            }
            private bool SetPoint(Triangle face, int id, ref int index)
            {
                if (index == 0)
                {
                    StartPoint = face.GetID(id);
                    StartType = PtType.POINT;
                    StartDist = Line.Distance(face[id]);
                    StartPos = face[id];
                    index += 1;
                    return true;
                }
                else if (index == 1)
                {
                    EndPoint = face.GetID(id);
                    EndType = PtType.POINT;
                    EndDist = Line.Distance(face[id]);
                    EndPos = face[id];
                    index += 1;
                    // Keeps StartDist <= EndDist, which Intersect and GetTriangle depend on.
                    if (StartDist > EndDist)
                    {
                        swapEnds();
                    }
                    return true;
                }
                return false;

            }
            private bool SetEdge(Triangle face, int sp, int ep, ref int index)
            {
                if (index == 0)
                {
                    // For an edge end, the point index recorded is the edge's first vertex sp.
                    StartPoint = face.GetID(sp);
                    StartType = PtType.EDGE;
                    StartPos = Line.Intersection(new Line3d(face[sp], face[ep] - face[sp]));
                    StartDist = Line.Distance(StartPos);
                    index += 1;
                    return true;
                }
                else if (index == 1)
                {
                    EndPoint = face.GetID(sp);
                    EndType = PtType.EDGE;
                    EndPos = Line.Intersection(new Line3d(face[sp], face[ep] - face[sp]));
                    EndDist = Line.Distance(EndPos);
                    index += 1;
                    if (StartDist > EndDist)
                    {
                        swapEnds();
                    }
                    return true;
                }
                return false;
            }

            /// <summary>
            /// 交换两个集合值
            /// </summary>
            private void swapEnds()
            {
                double tDist = StartDist;
                StartDist = EndDist;
                EndDist = tDist;
                PtType td = StartType;
                StartType = EndType;
                EndType = td;
                int ti = StartPoint;
                StartPoint = EndPoint;
                EndPoint = ti;
                Point3d tp = StartPos;
                StartPos = EndPos;
                EndPos = tp;
            }
        }
        private class Triangle
        {
            public Tnetwork Work;
            public int Pt0, Pt1, Pt2;
            public Vector3d N;

            /// <summary>
            /// Indices refer to w.Points, so w must be the mesh that owns them.
            /// </summary>
            public Triangle(Tnetwork w, int p1, int p2, int p3, Vector3d n)
            {
                Work = w;
                Pt0 = p1;
                Pt1 = p2;
                Pt2 = p3;
                N = n;
            }
            public Point3d this[int i]
            {
                get
                {
                    switch (i)
                    {
                        case 0: return Work.Points[Pt0];
                        case 1: return Work.Points[Pt1];
                        case 2: return Work.Points[Pt2];
                        default: throw new ArgumentException("数组个数错误");
                    }
                }
            }
            public int GetID(int i)
            {
                switch (i)
                {
                    case 0: return Pt0;
                    case 1: return Pt1;
                    case 2: return Pt2;
                    default: throw new ArgumentException("数组个数错误");
                }
            }
            public Bound3d Bound
            {
                get { return new Bound3d(this[0], this[1], this[2]); }
            }
            /// <summary>
            /// True for repeated indices or when the cross product's squared length is below 1e-20.
            /// That cross product is twice the area.
            /// </summary>
            public bool IsEmpty()
            {
                if (Pt0 == Pt1 || Pt1 == Pt2 || Pt0 == Pt2)
                    return true;
                Vector3d v1 = (this[1] - this[0]) % (this[2] - this[0]);
                return (v1.LengthSqrd() < 0.00000000000000000001);
            }
            /// <summary>
            /// Same vertex cycle in any rotation. Reversed order has the opposite winding and is
            /// not alike.
            /// </summary>
            public bool Alike(Triangle t)
            {
                if (Pt0 == t.Pt0 && Pt1 == t.Pt1 && Pt2 == t.Pt2)
                    return true;
                if (Pt0 == t.Pt1 && Pt1 == t.Pt2 && Pt2 == t.Pt0)
                    return true;
                if (Pt0 == t.Pt2 && Pt1 == t.Pt0 && Pt2 == t.Pt1)
                    return true;
                return false;
            }
            private int Direction(Point3d pt)
            {
                double L = N * (pt - this[0]);
                if (L > WC)
                    return 1;
                if (L < -WC)
                    return -1;
                return 0;
            }
            /// <summary>
            /// On success both segments are set. segment1 lies on this triangle and segment2 on f.
            /// </summary>
            internal bool Intersect(Triangle f, out XLine segment1, out XLine segment2)
            {
                segment1 = null; segment2 = null;
                // Cheap rejection when the bounding boxes do not touch.
                if (!Bound.IsUnion(f.Bound))
                    return false;
                int[] a = new int[] { f.Direction(this[0]), f.Direction(this[1]), f.Direction(this[2]) };
                // Equal signs include all zeros, so coplanar triangles are never reported as
                // intersecting.
                if (a[0] == a[1] && a[1] == a[2])       //  三个点为同侧
                    return false;
                int[] b = new int[] { Direction(f[0]), Direction(f[1]), Direction(f[2]) };
                if (b[0] == b[1] && b[1] == b[2])      //  三个点为同侧
                    return false;

                // Common line of the two planes, built from each normal and a vertex.
                Line3d line = new Line3d(new Line3d(N, this[0]), new Line3d(f.N, f[0]));
                XLine s1 = new XLine(line, this, a);
                XLine s2 = new XLine(line, f, b);
                if (!s1.Intersect(s2))
                    return false;
                segment1 = s1;
                segment2 = s2;
                return true;
            }
            public Point3d CorePoint
            {
                get
                {
                    // Centroid. Example: (0,0,0), (3,0,0), (0,3,0) gives (1,1,0).
                    return new Point3d(this[0].X / 3 + this[1].X / 3 + this[2].X / 3,
                        this[0].Y / 3 + this[1].Y / 3 + this[2].Y / 3,
                        this[0].Z / 3 + this[1].Z / 3 + this[2].Z / 3);
                }
            }
            /// <summary>
            /// Barycentric test that includes the edges. pt is expected in the triangle's plane. u
            /// weights this[2]-this[0] and v weights this[1]-this[0].
            /// </summary>
            public bool InPoint(Point3d pt)
            {
                Vector3d V0 = this[2] - this[0];
                Vector3d V1 = this[1] - this[0];
                Vector3d V2 = pt - this[0];
                double dot00 = V0 * V0;
                double dot01 = V0 * V1;
                double dot02 = V0 * V2;
                double dot11 = V1 * V1;
                double dot12 = V1 * V2;
                double inverDeno = 1 / (dot00 * dot11 - dot01 * dot01);
                double u = (dot11 * dot02 - dot01 * dot12) * inverDeno;
                if (u < 0 || u > 1) // if u out of range, return directly
                {
                    return false;
                }
                double v = (dot00 * dot12 - dot01 * dot02) * inverDeno;
                if (v < 0 || v > 1) // if v out of range, return directly
                {
                    return false;
                }
                return u + v <= 1;
            }
        }

        #endregion 布尔交集运算
    }
}
